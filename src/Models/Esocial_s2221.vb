' Maps rows of the esocial.esocial_s2221 table to objects and reads, inserts, updates and deletes
' them one row at a time through the shared Database.Conn connection. Each method builds a
' parameterized PgSqlCommand, binds the object's backing fields by name and runs it. GetItemAsync
' loads by id. InsertAsync fills in Id from the database. UpdateAsync and DeleteAsync then find
' the row by that Id, so an object should come from GetItemAsync or a finished InsertAsync before
' being updated or deleted. Insert and update turn a unique-key violation into a short "already
' exists" message.
Imports Devart.Data.PostgreSql

Namespace Models
Public Class Esocial_s2221

    ''' <summary>
    ''' Key of the row; it is not sent on insert, because the database generates it and RETURNING
    ''' hands it back.
    ''' </summary>
    Public Property Id As Integer
    Public Property Funcionario_id As Integer
    Public Property Nrrecibo As String
    Public Property Dtexame As DateTime
    Public Property Cnpjlab As String
    Public Property Codseqexame As String
    Public Property Nmmed As String
    Public Property Nrcrm As String
    Public Property Ufcrm As String

    ''' <summary>
    ''' Returns Nothing when no row has this id, since item is only assigned inside the read loop.
    ''' </summary>
    Public Shared Async Function GetItemAsync(id As Integer) As Task(Of Esocial_s2221)
        Dim item As Esocial_s2221

        Try
            Using cmd As New PgSqlCommand(
                "SELECT " & vbNewLine &
                "  id," & vbNewLine &
                "  funcionario_id," & vbNewLine &
                "  nrrecibo," & vbNewLine &
                "  dtexame," & vbNewLine &
                "  cnpjlab," & vbNewLine &
                "  codseqexame," & vbNewLine &
                "  nmmed," & vbNewLine &
                "  nrcrm," & vbNewLine &
                "  ufcrm" & vbNewLine &
                "FROM " & vbNewLine &
                "  esocial.esocial_s2221" & vbNewLine &
                "WHERE" & vbNewLine &
                "  id = :id" & vbNewLine &
                ";", Database.Conn)

                ' The name ":id" matches the placeholder in the SQL text, and the value is sent as
                ' data rather than spliced into the query.
                cmd.Parameters.Add(":id", PgSqlType.Int).Value = id

                Using dr = Await cmd.ExecuteReaderAsync
                    ' The loop stops after the first row, so at most one object is built even if
                    ' several rows matched.
                    While dr.Read
                        ' Only nrrecibo, nrcrm and ufcrm go through DBNullToNothing. A NULL in any
                        ' other column is assigned directly and would fail the conversion, so
                        ' those columns are expected to be filled.
                        item = New Esocial_s2221 With {
                          ._id = dr.Item("id"),
                          ._funcionario_id = dr.Item("funcionario_id"),
                          ._nrrecibo = DBNullToNothing(dr.Item("nrrecibo")),
                          ._dtexame = dr.Item("dtexame"),
                          ._cnpjlab = dr.Item("cnpjlab"),
                          ._codseqexame = dr.Item("codseqexame"),
                          ._nmmed = dr.Item("nmmed"),
                          ._nrcrm = DBNullToNothing(dr.Item("nrcrm")),
                          ._ufcrm = DBNullToNothing(dr.Item("ufcrm"))
                          }
                        Exit While
                    End While
                End Using
            End Using
        Catch
            ' Rethrows with the original stack trace, so callers see the provider's exception
            ' unchanged.
            Throw
        End Try

        Return item

    End Function

    ''' <summary>
    ''' Writes every field except Id as a new row, then stores the generated key in Id so that
    ''' UpdateAsync and DeleteAsync can target the row afterwards.
    ''' </summary>
    Public Async Function InsertAsync() As Task
        Try
            Using cmd As New PgSqlCommand("INSERT INTO " & vbNewLine &
                                      "  esocial.esocial_s2221" & vbNewLine &
                                      "(" & vbNewLine &
                                      "  funcionario_id," & vbNewLine &
                                      "  nrrecibo," & vbNewLine &
                                      "  dtexame," & vbNewLine &
                                      "  cnpjlab," & vbNewLine &
                                      "  codseqexame," & vbNewLine &
                                      "  nmmed," & vbNewLine &
                                      "  nrcrm," & vbNewLine &
                                      "  ufcrm" & vbNewLine &
                                      ")" & vbNewLine &
                                      "VALUES (" & vbNewLine &
                                      "  :funcionario_id," & vbNewLine &
                                      "  :nrrecibo," & vbNewLine &
                                      "  :dtexame," & vbNewLine &
                                      "  :cnpjlab," & vbNewLine &
                                      "  :codseqexame," & vbNewLine &
                                      "  :nmmed," & vbNewLine &
                                      "  :nrcrm," & vbNewLine &
                                      "  :ufcrm" & vbNewLine &
                                      ") RETURNING id;", Database.Conn)

                cmd.Parameters.Add(":funcionario_id", PgSqlType.Int).Value = Me._funcionario_id
                cmd.Parameters.Add(":nrrecibo", PgSqlType.VarChar, 23).Value = Me._nrrecibo
                cmd.Parameters.Add(":dtexame", PgSqlType.Date).Value = Me._dtexame
                cmd.Parameters.Add(":cnpjlab", PgSqlType.VarChar, 14).Value = Me._cnpjlab
                cmd.Parameters.Add(":codseqexame", PgSqlType.VarChar, 11).Value = Me._codseqexame
                cmd.Parameters.Add(":nmmed", PgSqlType.VarChar, 70).Value = Me._nmmed
                cmd.Parameters.Add(":nrcrm", PgSqlType.VarChar, 10).Value = Me._nrcrm
                cmd.Parameters.Add(":ufcrm", PgSqlType.VarChar, 2).Value = Me._ufcrm

                ' RETURNING id makes the INSERT yield a one-cell result, which ExecuteScalarAsync
                ' reads; the value is converted on assignment to the Integer property.
                Me._Id = Await cmd.ExecuteScalarAsync
            End Using
        Catch ex As PgSqlException
            ' 23505 is the PostgreSQL code for a unique-constraint violation. Only this case is
            ' replaced by a plain Exception whose message means "already exists", and the
            ' provider's details are dropped.
            If ex.ErrorCode = "23505" Then
                Throw New Exception($"Já existe.")
            Else
                Throw
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row whose id equals Id and returns the number of rows
    ''' changed. For example, it returns 0 when Id is still 0 on an object that was never inserted
    ''' or loaded.
    ''' </summary>
    Public Async Function UpdateAsync() As Task(Of Integer)
        Dim retorno

        Try
            Using cmd As New PgSqlCommand("UPDATE " & vbNewLine &
                                      "  esocial.esocial_s2221" & vbNewLine &
                                      "SET " & vbNewLine &
                                      "  funcionario_id = :funcionario_id," & vbNewLine &
                                      "  nrrecibo = :nrrecibo," & vbNewLine &
                                      "  dtexame = :dtexame," & vbNewLine &
                                      "  cnpjlab = :cnpjlab," & vbNewLine &
                                      "  codseqexame = :codseqexame," & vbNewLine &
                                      "  nmmed = :nmmed," & vbNewLine &
                                      "  nrcrm = :nrcrm," & vbNewLine &
                                      "  ufcrm = :ufcrm" & vbNewLine &
                                      "WHERE" & vbNewLine &
                                      "  id = :id" & vbNewLine &
                                      ";", Database.Conn)

                ' Id is bound only for the WHERE clause, so it is never changed by an update.
                cmd.Parameters.Add(":id", PgSqlType.Int).Value = Me._Id
                cmd.Parameters.Add(":funcionario_id", PgSqlType.Int).Value = Me._funcionario_id
                cmd.Parameters.Add(":nrrecibo", PgSqlType.VarChar, 23).Value = Me._nrrecibo
                cmd.Parameters.Add(":dtexame", PgSqlType.Date).Value = Me._dtexame
                cmd.Parameters.Add(":cnpjlab", PgSqlType.VarChar, 14).Value = Me._cnpjlab
                cmd.Parameters.Add(":codseqexame", PgSqlType.VarChar, 11).Value = Me._codseqexame
                cmd.Parameters.Add(":nmmed", PgSqlType.VarChar, 70).Value = Me._nmmed
                cmd.Parameters.Add(":nrcrm", PgSqlType.VarChar, 10).Value = Me._nrcrm
                cmd.Parameters.Add(":ufcrm", PgSqlType.VarChar, 2).Value = Me._ufcrm

                ' retorno is declared without a type, so it holds the boxed row count until it is
                ' converted to Integer on return.
                retorno = Await cmd.ExecuteNonQueryAsync
            End Using
        Catch ex As PgSqlException
            ' Changing the row to values that clash with a unique constraint raises the same
            ' "already exists" message as an insert.
            If ex.ErrorCode = "23505" Then
                Throw New Exception($"Já existe.")
            Else
                Throw
            End If
        Catch
            Throw
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Removes the row with this Id and returns how many rows were deleted: 1 on success and 0 if
    ''' none matched. Database errors other than the delete itself propagate unchanged, because
    ''' there is no special handling here.
    ''' </summary>
    Public Async Function DeleteAsync() As Task(Of Integer)
        Dim retorno
        Try
            Using cmd As New PgSqlCommand("DELETE FROM esocial.esocial_s2221 WHERE id = :id;", Database.Conn)
                cmd.Parameters.Add(":id", PgSqlType.Int).Value = Me._id

                retorno = Await cmd.ExecuteNonQueryAsync
            End Using
        Catch
            Throw
        End Try

        Return retorno
    End Function

End Class
End Namespace
