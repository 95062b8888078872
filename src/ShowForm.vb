Imports System.Windows.Forms
Public Class ShowForm
    Public Shared Sub ShowDialog(ByRef Conn As Devart.Data.PostgreSql.PgSqlConnection, _CodigoUsuario As Integer)
        Dim Form As Object = Nothing
        ' Passes Nothing as the form argument to the full overload.
        ShowDialog(Form, Conn, _CodigoUsuario)
    End Sub

    ''' <summary>
    ''' Opens eSocial_Form modally and disposes it on close. Exceptions from creating or showing it
    ''' appear in an error box and are not passed on.
    ''' </summary>
    Public Shared Sub ShowDialog(ByRef Form As Object, ByRef Conn As Devart.Data.PostgreSql.PgSqlConnection, _CodigoUsuario As Integer)
        Try
            Using Frm As New eSocial_Form(Form, Conn, _CodigoUsuario)
                Frm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Quavetix eSocial", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
