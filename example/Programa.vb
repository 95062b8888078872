''' <summary>
''' The host's part and no more: opens the connection from App.config and shows the module with an
''' owner form that answers the calls the event grid makes on a double click.
''' </summary>
Module Programa
    Sub Main()
        Dim Conn As New Devart.Data.PostgreSql.PgSqlConnection(ConfigurationManager.AppSettings("Conexao"))
        Conn.Open()
        Using Principal As New Principal
            RalvaNia.ShowForm.ShowDialog(Principal, Conn, CInt(ConfigurationManager.AppSettings("Operador")))
        End Using
    End Sub
End Module

Public Class Principal
    Inherits Form

    Private Sub Abre(Tela As String, Codigo As Integer)
        MessageBox.Show(Tela & " " & Codigo, "Host")
    End Sub

    Public Sub AbreS2210(Codigo As Integer)
        Abre("S-2210", Codigo)
    End Sub

    Public Sub AbreResultado(Codigo As Integer)
        Abre("Resultado do ASO", Codigo)
    End Sub

    Public Sub AbreS2221(Codigo As Integer)
        Abre("S-2221", Codigo)
    End Sub

    Public Sub AbreS2240(Codigo As Integer)
        Abre("S-2240", Codigo)
    End Sub

    Public Sub AbrePaciente(Codigo As Integer)
        Abre("Paciente", Codigo)
    End Sub
End Class
