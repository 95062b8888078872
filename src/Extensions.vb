Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports System.Xml.Linq
Imports System.Xml
Imports System.IO
Imports System.Text

Module Extensions
    <Extension()>
    Public Function EscapaSql(aStr As String) As String
        ' Doubles single quotes and turns backslashes into slashes: "O'Br\x" becomes "O''Br/x".
        Return Replace(Replace(aStr, "'", "''"), "\", "/")
    End Function
    <Extension()> _
    Public Sub Add(Of T)(ByRef arr As T(), item As T)
        Array.Resize(arr, arr.Length + 1)
        arr(arr.Length - 1) = item
    End Sub
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToXElement(Of T)(obj As T) As XElement
        Using memoryStream As New MemoryStream()
            Using streamWriter As TextWriter = New StreamWriter(memoryStream)
                ' Uses the type T known at compile time, not obj's runtime type.
                Dim xmlSerializer As New XmlSerializer(GetType(T))
                xmlSerializer.Serialize(streamWriter, obj)
                Return XElement.Parse(Encoding.UTF8.GetString(memoryStream.ToArray()))
            End Using
        End Using
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Public Function FromXElement(Of T)(xElement As XElement) As T
        Dim xmlSerializer As New XmlSerializer(GetType(T))
        ' Reads straight from a reader over the element, without going through text.
        Return CType(xmlSerializer.Deserialize(xElement.CreateReader()), T)
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Public Function FromXmlElement(Of T)(XmlElement As XmlElement) As T
        'It must be wrapped with a XmlDocument before creating a XmlNodeReader, otherwise an error can happen while deserializing in a special case.
        Dim xDocument As New XmlDocument()
        ' The element is imported into a fresh document, and that document's text is reparsed as
        ' an XElement for FromXElement.
        xDocument.AppendChild(xDocument.ImportNode(XmlElement, True))
        Return FromXElement(Of T)(XElement.Parse(xDocument.InnerXml))
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Public Function DeserializeObject(Of T)(ByVal objString As String) As T
        Dim returnValue As Object = Nothing
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(T))
        Using memoryStream As MemoryStream = New MemoryStream(StringToUTF8ByteArray(objString))
            Dim xmlTextReader As XmlTextReader = New XmlTextReader(memoryStream)
            ' With DTD processing prohibited, input containing a DTD raises an exception instead
            ' of being read.
            xmlTextReader.DtdProcessing = DtdProcessing.Prohibit
            returnValue = serializer.Deserialize(xmlTextReader)
        End Using

        Return CType(returnValue, T)
    End Function
    Private Function StringToUTF8ByteArray(ByVal xmlString As String) As Byte()
        Dim encoding As UTF8Encoding = New UTF8Encoding()
        Return encoding.GetBytes(xmlString)
    End Function
End Module
