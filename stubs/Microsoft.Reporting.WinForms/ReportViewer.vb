' Stand-in for Microsoft's ReportViewer for Windows Forms, which no registry serves and which does
' not run under Mono. It is no renderer: it holds only the members RalvaNia uses. RefreshReport
' reads the embedded .rdlc named by LocalReport.ReportEmbeddedResource from the assembly holding
' it, fails as the real viewer does when it is missing or the data sources do not match its data
' sets, and shows the report's database images (Base64 text, when not empty) and one grid per data
' set, named after it, with its fields as columns and the data source's rows.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Microsoft.Reporting.WinForms

    Public Enum DisplayMode
        Normal
        PrintLayout
    End Enum

    Public Enum ZoomMode
        FullPage
        PageWidth
        Percent
    End Enum

    Public Class LocalProcessingException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ReportDataSource
        Public Property Name As String
        Public Property Value As Object

        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    Public Class LocalReport
        Public Property ReportEmbeddedResource As String
        Public Property DisplayName As String
        Public ReadOnly Property DataSources As New Collection(Of ReportDataSource)

        Public Sub Refresh()
        End Sub
    End Class

    Public Class ServerReport
        Public Property BearerToken As String
    End Class

    Public Class ReportViewer
        Inherits UserControl

        Public ReadOnly Property LocalReport As New LocalReport
        Public ReadOnly Property ServerReport As New ServerReport
        Public Property ZoomMode As ZoomMode
        Public Property ZoomPercent As Integer = 100

        Public Sub SetDisplayMode(mode As DisplayMode)
        End Sub

        Public Sub RefreshReport()
            Dim nome = LocalReport.ReportEmbeddedResource
            Dim dono = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) Not a.IsDynamic AndAlso a.GetManifestResourceNames().Contains(nome))
            If dono Is Nothing Then Throw New LocalProcessingException("The report definition for report '" & nome & "' has not been specified.")
            Dim rdl As XDocument
            Using s = dono.GetManifestResourceStream(nome)
                rdl = XDocument.Load(s)
            End Using
            Dim ns = rdl.Root.Name.Namespace
            Dim campos = rdl.Descendants(ns + "DataSet").ToDictionary(Function(d) d.@Name, Function(d) d.Descendants(ns + "DataField").Select(Function(f) f.Value).ToList())
            For Each fonte In LocalReport.DataSources
                If Not campos.ContainsKey(fonte.Name) Then Throw New LocalProcessingException("The data source '" & fonte.Name & "' is not a data set of report '" & nome & "'.")
            Next
            Dim linhas As New Dictionary(Of String, List(Of Object()))
            For Each ds In campos
                Dim fonte = LocalReport.DataSources.FirstOrDefault(Function(f) f.Name = ds.Key)
                If fonte Is Nothing Then Throw New LocalProcessingException("A data source instance has not been supplied for the data source '" & ds.Key & "'.")
                linhas(ds.Key) = CType(fonte.Value, IEnumerable).Cast(Of Object)().Select(Function(o) ds.Value.Select(Function(c) o.GetType().GetProperty(c).GetValue(o)).ToArray()).ToList()
            Next

            Controls.Clear()
            Dim pagina As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
            ' An image's value such as =Convert.FromBase64String(First(Fields!Logo.Value, "DataSetCorpo")).
            For Each img In rdl.Descendants(ns + "Image").Where(Function(i) i.Element(ns + "Source").Value = "Database")
                Dim m = Regex.Match(img.Element(ns + "Value").Value, "Fields!(\w+)\.Value,\s*""(\w+)""")
                Dim base64 = linhas(m.Groups(2).Value).Select(Function(l) CStr(l(campos(m.Groups(2).Value).IndexOf(m.Groups(1).Value)))).FirstOrDefault()
                If Not String.IsNullOrEmpty(base64) Then pagina.Controls.Add(New PictureBox With {.Image = Image.FromStream(New MemoryStream(Convert.FromBase64String(base64))), .SizeMode = PictureBoxSizeMode.AutoSize})
            Next
            For Each ds In campos
                Dim grade As New DataGridView With {.Name = ds.Key, .AllowUserToAddRows = False, .ReadOnly = True, .Width = 900}
                For Each c In ds.Value
                    grade.Columns.Add(c, c)
                Next
                For Each l In linhas(ds.Key)
                    grade.Rows.Add(l)
                Next
                pagina.Controls.Add(grade)
            Next
            Controls.Add(pagina)
        End Sub
    End Class

End Namespace
