Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions

Module Biblioteca
    ''' <summary>
    ''' Last mouse position in screen coordinates, shared by every form that calls
    ''' MoveForm_MouseMove.
    ''' </summary>
    Dim Pos As Point
    Property FileNameLogo As String = "LOGO.tif"
    ''' <summary>
    ''' Meant for each MouseMove event. While the left button is held, the form moves by the
    ''' cursor's change since the previous event. Pos is then updated on every call, pressed or not,
    ''' so each step is measured only from the last event.
    ''' </summary>
    Public Sub MoveForm_MouseMove(ByRef FormMover As Form, ByVal eventPanel As MouseEventArgs)
        If eventPanel.Button = Windows.Forms.MouseButtons.Left Then
            FormMover.Location += Control.MousePosition - Pos
        End If
        Pos = Control.MousePosition
    End Sub
    Function SoNro(ByVal Value As String) As String
        ' Splits on each non-digit character and joins the pieces, so only digits remain:
        ' "12.345-6" gives "123456", and input without digits gives "".
        Return String.Join("", Regex.Split(Value, "[^\d]"))
    End Function
    Function RemoverAcentos(ByVal Valor As String) As String
        ' FormD splits accented letters into a base letter followed by combining marks. The Case
        ' Else branch drops those marks, so "ação" becomes "acao".
        Dim Texto As String = Valor.Normalize(NormalizationForm.FormD)
        Dim Saida As New StringBuilder
        For i As Integer = 0 To Texto.Length - 1
            Select Case Texto(i)
                    Case "°"
                        Saida.Append("o")
                    Case "´"
                        Saida.Append(" ")
                    Case "²"
                        Saida.Append("2")
                    Case "'"
                        Saida.Append(" ")
                    ' Chr(160) is the non-breaking space, turned into an ordinary space like the
                    ' apostrophe and acute accent above.
                    Case Chr(160)
                        Saida.Append(" ")
                    Case Else
                        If CharUnicodeInfo.GetUnicodeCategory(Texto(i)) <> UnicodeCategory.NonSpacingMark Then
                            Saida.Append(Texto(i))
                        End If

                End Select
        Next
        Return Saida.ToString()
    End Function
    Function SerializeToXmlDocument(ByVal input As Object, ByVal oNameSpace As String) As XmlDocument
        Dim xsSubmit As New XmlSerializer(input.GetType, oNameSpace)
        Dim ns As New XmlSerializerNamespaces
        ' Giving the namespace an empty prefix makes the root element carry it as a default xmlns
        ' rather than a generated prefix.
        ns.Add("", oNameSpace)
        Dim xml As XmlDocument = Nothing
        Using sww As New MemoryStream()
            xsSubmit.Serialize(sww, input, ns)
            sww.Position = 0 'certifique-se de resetar o buffer da posição antes de ler ele, ou mais nada pode ser lido
            ' IgnoreWhitespace keeps indentation from the serializer out of the loaded document as
            ' whitespace nodes.
            Dim streamReaderSetting = New XmlReaderSettings With {.IgnoreWhitespace = True}
            Using rd As XmlReader = XmlReader.Create(sww, streamReaderSetting)
                xml = New XmlDocument()
                xml.Load(rd)
            End Using
        End Using
        Return xml
    End Function
    Sub DescricaoBox(Descricao As String, Titulo As String)
        Using Descr As New Descricao_Form
            ' The title is appended to the form's existing caption, not put in its place.
            Descr.Text += Titulo
            Descr.DescricaoTextBox.Text = Descricao
            ' Places the caret after the last character with nothing selected.
            Descr.DescricaoTextBox.Select(Descricao.Length, 0)
            Descr.ShowDialog()
        End Using
    End Sub
    Function VerificaEmailValido(ByVal email As String) As Boolean
        ' Create the Regular Expressions to validate the emailaddress.
        Dim EmailRegex As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        ' is the email valid? Do the test and store the result.
        Return Regex.Match(email, EmailRegex).Success
    End Function
    Public Function RemovePuloLinhaFim(Value As String) As String
        ' VB Trim strips only spaces, so each pass removes one final LF plus the spaces around it:
        ' "abc \n \n" becomes "abc \n " and then "abc".
        Dim aOut As String = Trim(Value)
        While aOut.EndsWith(vbLf)
            aOut = aOut.Remove(aOut.LastIndexOf(vbLf))
            aOut = Trim(aOut)
        End While
        Return aOut
    End Function
    Public Function ImageToBase64(ByVal path As String) As String
        Dim bytes = IO.File.ReadAllBytes(path)
        Return Convert.ToBase64String(bytes)
    End Function
    ''' <summary>
    ''' The parameter is untyped. Any value IsDate accepts is shown as a short date in the current
    ''' culture, and anything else gives "".
    ''' </summary>
    Function FDT(ByVal aData) As String
        If IsDate(aData) Then
            Return CDate(aData).ToShortDateString
        Else
            Return ""
        End If
    End Function
    Function VNNull(ByVal Numero As Object) As Double
        ' Values IsNumeric rejects give 0. Numeric strings go through VB's implicit conversion to
        ' Double.
        If Not IsNumeric(Numero) Then
            Return 0
        Else
            Return Numero
        End If
    End Function
    ''' <summary>
    ''' Builds "ID" + type digit + 14-digit number + 14-digit timestamp + 5-digit sequence, 36
    ''' characters. nrInsc is ByRef, so the caller gets back the digits-only value, cut to 8 digits
    ''' for type 1. Example: type 1 with "12.345.678/0001-90" gives "ID1" + "12345678000000" + the
    ''' timestamp + "00003" when it is the third ID this hour.
    ''' </summary>
    Public Function IDeSocial(tpInsc As Short, ByRef nrInsc As String) As String
        Try
            If tpInsc <> 1 AndAlso tpInsc <> 2 Then _
                Throw New Exception(String.Format("Tipo de inscrição '{0}' inválido. Entre com o Tipo 1 - CNPJ ou 2 - CPF.", tpInsc))
            nrInsc = SoNro(nrInsc.Trim())
            If tpInsc = 1 Then
                If nrInsc.Length <> 8 AndAlso nrInsc.Length <> 14 Then _
                    Throw New Exception(String.Format("Tamanho do CNPJ '{0}' inválido. Deve conter 8 ou 14 dígitos.", nrInsc.Length))
            Else
                If nrInsc.Length <> 11 Then _
                    Throw New Exception(String.Format("Tamanho do CPF '{0}' inválido. Deve conter 11 dígitos.", nrInsc.Length))
            End If
            ' The sequence counter lives in the parametros table and is tied to the hour in
            ' eSocialH. A matching hour increments it; a new hour stores that hour and restarts at
            ' 1. The counter is written back every call.
            Dim sequenciaAtual As Integer = Parametro("eSocialS")
            Dim hh As String = Format(Now, "yyyyMMddHH")
            Dim DataHora As String = Format(Now, "yyyyMMddHHmmss")
            If Parametro("eSocialH") = hh Then
                sequenciaAtual += 1
            Else
                Executa("update parametros set valor=" & hh & " where parametro='eSocialH'")
                sequenciaAtual = 1
            End If
            Executa("update parametros set valor=" & sequenciaAtual & " where parametro='eSocialS'")
            ' Type 1 keeps only the first 8 digits before zero-padding to 14. An 11-digit type 2
            ' number gets three trailing zeros.
            If tpInsc = 1 Then nrInsc = nrInsc.Substring(0, 8)
            Dim cNrInsc As String = nrInsc.PadRight(14, "0")
            Dim cSequencia As String = sequenciaAtual.ToString.PadLeft(5, "0")
            Return String.Format("ID{0}{1}{2}{3}", tpInsc, cNrInsc, DataHora, cSequencia)
        Catch ex As Exception
            ' Rethrows unchanged, so validation messages reach the caller.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stops at the first character outside the allowed set and names it in a message box. Nothing
    ''' is returned, and accented letters fail because the set has none.
    ''' </summary>
    Sub VerificaCaracteres(t As String)
        Dim Str As New Text.StringBuilder
        Str.Append("abcdefghijklmnopqrstuvxwyz")
        Str.Append("ABCDEFGHIJKLMNOPQRSTUVXWYZ")
        Str.Append("1234567890{}<>,.-?="":/_ ")
        Str.Append(Chr(13))
        Str.Append(Chr(10))
        Dim Caracteres As String = Str.ToString
        For Each Letra As Char In t
            If Not Caracteres.Contains(Letra) Then
                MsgBox(String.Format("Caracter '{0}' invalido", Letra))
                Exit Sub
            End If
        Next
    End Sub
End Module
