' Reads and writes rows of the public.documentos_sistema table as DocumentoSistemaModel objects,
' running parameterized PgSqlCommand statements on the shared Database.Conn connection. The list
' and single-item reads fill only documento, nome and data_inclusao, so Arquivo stays empty. A
' caller that needs the file bytes calls GetAnexoAsync on the loaded instance, which fetches them
' by Documento. Insert, update and delete use the instance's own properties, with Documento as the
' row key. A unique-key violation on insert or update is raised as a plain exception with the
' message "Já existe.", and other errors are rethrown unchanged.
Imports System.Data.Common
Imports Devart.Data.PostgreSql

Namespace Models
    Public Class DocumentoSistemaModel
#Region "Propriedades"
        Public Property Documento As String
        Public Property Nome As String
        Public Property Arquivo As Byte()
        Public Property DataInclusao As DateTime
#End Region

#Region "Métodos"
        ''' <summary>
        ''' Rows come back sorted by nome, and an empty table gives an empty list rather than
        ''' Nothing. The arquivo column is not selected, so every item's Arquivo is Nothing.
        ''' </summary>
        Public Shared Async Function GetListaAsync() As Task(Of List(Of DocumentoSistemaModel))
            Dim Lista As New List(Of DocumentoSistemaModel)

            Try
                Using Comando As New PgSqlCommand("SELECT 
  documento,
  nome,
  data_inclusao
FROM 
  public.documentos_sistema
ORDER BY nome;", Database.Conn)
                    Using Itens As DbDataReader = Await Comando.ExecuteReaderAsync
                        While Itens.Read
                            Lista.Add(New DocumentoSistemaModel With {
                                .Documento = Itens.Item("documento"),
                                .Nome = Itens.Item("nome"),
                                .DataInclusao = Itens.Item("data_inclusao")
                            })
                        End While
                    End Using
                End Using
            Catch
                Throw

            End Try

            Return Lista
        End Function

        ''' <summary>
        ''' Returns from inside the read loop on the first matching row, so at most one object is
        ''' built. When no row has this documento, the loop never runs and the function returns
        ''' Nothing.
        ''' </summary>
        Public Shared Async Function GetItemAsync(documento As String) As Task(Of DocumentoSistemaModel)
            Try
                Using Comando As New PgSqlCommand("SELECT 
  documento,
  nome,
  data_inclusao
FROM 
  public.documentos_sistema
WHERE
  documento = :documento
;", Database.Conn)
                    Comando.Parameters.Add(":documento", PgSqlType.VarChar).Value = documento

                    Using Itens As DbDataReader = Await Comando.ExecuteReaderAsync
                        While Itens.Read
                            Return New DocumentoSistemaModel With {
                                .Documento = Itens.Item("documento"),
                                .Nome = Itens.Item("nome"),
                                .DataInclusao = Itens.Item("data_inclusao")
                            }
                        End While
                    End Using
                End Using
            Catch
                Throw

            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Documento must be set before the call, because it is the only filter. The scalar result
        ''' is assigned straight to the Byte() property; with no matching row, ExecuteScalarAsync
        ''' yields Nothing and Arquivo becomes Nothing.
        ''' </summary>
        Public Async Function GetAnexoAsync() As Task
            Try
                Using Comando As New PgSqlCommand("SELECT 
  arquivo
FROM 
  public.documentos_sistema
WHERE
  documento = :documento
;", Database.Conn)
                    Comando.Parameters.Add(":documento", PgSqlType.VarChar).Value = Documento

                    Me.Arquivo = Await Comando.ExecuteScalarAsync
                End Using
            Catch
                Throw
            End Try
        End Function

        Public Async Function InsertAsync() As Task
            Try
                Using Comando As New PgSqlCommand("INSERT INTO 
  public.documentos_sistema
(
  documento,
  nome,
  arquivo,
  data_inclusao
)
VALUES (
  :documento,
  :nome,
  :arquivo,
  :data_inclusao
);", Database.Conn)
                    Comando.Parameters.Add(":documento", PgSqlType.VarChar).Value = Me.Documento
                    Comando.Parameters.Add(":nome", PgSqlType.VarChar).Value = Me.Nome
                    Comando.Parameters.Add(":arquivo", PgSqlType.Bytea).Value = Me.Arquivo
                    Comando.Parameters.Add(":data_inclusao", PgSqlType.TimeStamp).Value = Me.DataInclusao

                    Await Comando.ExecuteNonQueryAsync
                End Using
            Catch ex As PgSqlException
                ' SQLSTATE 23505 is PostgreSQL's unique_violation, such as a second row with the
                ' same documento. It is replaced by a generic Exception that carries only this
                ' message.
                If ex.ErrorCode = "23505" Then
                    Throw New Exception(String.Format("Já existe."))
                Else
                    Throw
                End If
            Catch
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the count of changed rows. A result of 0 means no row has this Documento, so
        ''' nothing was updated and no error is raised.
        ''' </summary>
        Public Async Function UpdateAsync() As Task(Of Integer)
            Dim RowsAffected As Integer

            Try
                Using Comando As New PgSqlCommand("UPDATE 
  public.documentos_sistema 
SET 
  nome = :nome,
  arquivo = COALESCE(:arquivo, arquivo),
  data_inclusao = :data_inclusao
WHERE 
  documento = :documento
;", Database.Conn)
                    Comando.Parameters.Add(":documento", PgSqlType.VarChar).Value = Me.Documento
                    Comando.Parameters.Add(":nome", PgSqlType.VarChar).Value = Me.Nome
                    ' When :arquivo arrives as SQL NULL, the COALESCE in the statement keeps the
                    ' stored file. This lets an object loaded by GetListaAsync or GetItemAsync,
                    ' whose Arquivo is empty, update nome and data_inclusao without erasing the
                    ' bytes.
                    Comando.Parameters.Add(":arquivo", PgSqlType.Bytea).Value = Me.Arquivo
                    Comando.Parameters.Add(":data_inclusao", PgSqlType.TimeStamp).Value = Me.DataInclusao

                    RowsAffected = Await Comando.ExecuteNonQueryAsync
                End Using
            Catch ex As PgSqlException
                If ex.ErrorCode = "23505" Then
                    Throw New Exception(String.Format("Já existe."))
                Else
                    Throw
                End If
            Catch
                Throw
            End Try

            Return RowsAffected
        End Function

        ''' <summary>
        ''' Returns the count of deleted rows. A result of 0 means no row matched Documento.
        ''' </summary>
        Public Async Function DeleteAsync() As Task(Of Integer)
            Dim RowsAffected As Integer

            Try
                Using Comando As New PgSqlCommand("DELETE FROM 
  public.documentos_sistema 
WHERE 
  documento = :documento
;", Database.Conn)
                    Comando.Parameters.Add(":documento", PgSqlType.VarChar).Value = Documento

                    RowsAffected = Await Comando.ExecuteNonQueryAsync
                End Using
            Catch
                Throw

            End Try

            Return RowsAffected
        End Function
#End Region
    End Class
End Namespace
