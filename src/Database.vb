Imports Devart.Data.PostgreSql
Module Database
    ''' <summary>
    ''' Shared connection used by Executa, vDados, Parametro and FazSeqESocial.
    ''' </summary>
    Property Conn As PgSqlConnection
    Public Function Executa(Value As String) As Integer
        Using pg As New PgSqlCommand(Value, Conn)
            Return pg.ExecuteNonQuery
        End Using
    End Function
    ''' <summary>
    ''' The command is disposed on return, but the reader goes to the caller, who must close it.
    ''' </summary>
    Function AbreReader(Value As String, ByRef aConn As PgSqlConnection) As PgSqlDataReader
        Using pg As New PgSqlCommand(Value, aConn)
            Return pg.ExecuteReader()
        End Using
    End Function
    Function vDados(campo As String, Optional tabela As String = "", Optional condicao As String = "")
        ' FROM and WHERE are left out when empty, for example vDados("nome","clientes","id=5")
        ' runs "SELECT nome FROM clientes WHERE id=5 LIMIT 1". The first column of the first row
        ' is returned.
        Dim ssql As String = "SELECT " & campo & IIf(tabela = "", "", " FROM " & tabela) & IIf(condicao = "", "", " WHERE " & condicao) & " LIMIT 1"
        Using pg As New PgSqlCommand(ssql, Conn)
            Return pg.ExecuteScalar
        End Using
    End Function
    Function Parametro(Value As String) As String
        Dim aOut As String = ""
        Dim Par As Object
        Using pg As New PgSqlCommand("SELECT valor FROM parametros WHERE parametro = :parametro LIMIT 1;", Conn)
            pg.Parameters.AddWithValue("parametro", Value)
            Par = pg.ExecuteScalar
        End Using
        ' A missing row or a NULL value gives "".
        If Not IsNothing(Par) AndAlso Not IsDBNull(Par) Then aOut = Par
        Return aOut
    End Function
    Function FazSeqESocial(aTabela As String) As Integer
        ' Increments and reads the table's counter in one statement through RETURNING, so the new
        ' value comes back.
        Using pg As New PgSqlCommand("UPDATE esocial.esocial_sequencia SET valor = valor + 1 WHERE tabela = '" & aTabela.EscapaSql & "' RETURNING valor;", Conn)
            Return pg.ExecuteScalar
        End Using
    End Function
    ''' <summary>
    ''' The parameters are late-bound. The grid is cleared, then each record becomes one row holding
    ''' all its columns in reader order.
    ''' </summary>
    Public Sub CarregaGrid(Sql, Dgv, Conn)
        Using pg As PgSqlDataReader = AbreReader(Sql, Conn)
            Dgv.Rows.Clear()
            Dim y As Integer = pg.FieldCount - 1

            While pg.Read
                Dim a(y) As Object
                pg.GetValues(a)
                Dgv.Rows.Add(a)
            End While
            pg.Close()
        End Using
    End Sub
End Module
