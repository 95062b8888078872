Imports Devart.Data.PostgreSql

''' <summary>
''' The person of a standalone event, one row of eventos_avulsos.pessoas.
''' </summary>
Public Class ClassPessoa
    Public Property Codigo As Integer
    Public Property Nome As String
    Public Property Cpf As String

    ''' <summary>
    ''' Returns Nothing when no person has this codigo.
    ''' </summary>
    Public Shared Function GetPessoa(_Codigo As Integer) As ClassPessoa
        Dim Result As ClassPessoa = Nothing
        Using Cmd As New PgSqlCommand("SELECT codigo, nome, cpf FROM eventos_avulsos.pessoas WHERE codigo = :codigo", Conn)
            Cmd.Parameters.Add(":codigo", PgSqlType.Int).Value = _Codigo
            Using Rst As PgSqlDataReader = Cmd.ExecuteReader
                If Rst.Read Then
                    Result = New ClassPessoa With {
                        .Codigo = Rst("codigo"),
                        .Nome = Rst("nome"),
                        .Cpf = Biblioteca.SoNro(Rst("cpf").ToString)
                    }
                End If
            End Using
        End Using
        Return Result
    End Function
End Class
