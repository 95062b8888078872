''' <summary>
''' Shows the embedded RalvaNia.Report1.rdlc report set in the designer.
''' </summary>
Public Class FormReportView

    Private Sub FormReportView_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

End Class
