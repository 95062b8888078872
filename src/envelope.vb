' Stores an eSocial envelope and its events in PostgreSQL in two stages. insertEnvio first writes
' the send result under a new code and then inserts each event under that code.
' updateProcessamento later writes the processing result to the row matched by protocolo and
' updates each event. Each stage opens a transaction on the shared Database.Conn, commits after
' all event writes, and on any exception rolls back and rethrows. Eventos must be assigned before
' either call, since both loop over it.
Imports Devart.Data.PostgreSql
Public Class envelope
    ''' <summary>
    ''' Only insertEnvio sets this key. updateProcessamento finds the row by protocolo instead.
    ''' </summary>
    Private Property codigo As Integer
    Public Property protocolo As String
    Public Property envio_datahora As Date
    Public Property envio_codstatus As Short
    Public Property envio_dscstatus As String
    Public Property envio_ocorrencias As String
    Public Property envio_xml As String
    Public Property processamento_datahora As Date
    Public Property processamento_codstatus As Short
    Public Property processamento_dscstatus As String
    Public Property processamento_tempo_estimado_conclusao As Integer
    Public Property processamento_ocorrencias As String
    Public Property processamento_xml As String
    Public Eventos As List(Of envelopeEvento)
    Public Sub insertEnvio(Avulso As Boolean)
        Dim transacao As PgSqlTransaction = Database.Conn.BeginTransaction
        Dim cmdText As String
        Try
            ' The key is obtained before the insert so the same value can be written into the
            ' envelope row and stamped on every event.
            codigo = Database.FazSeqESocial("esocial_envelope")
            cmdText = "INSERT INTO 
  esocial.esocial_envelope
(
  codigo,
  protocolo,
  envio_datahora,
  envio_codstatus,
  envio_dscstatus,
  envio_ocorrencias,
  envio_xml
)
VALUES (
  " & codigo & ",
  '" & protocolo.EscapaSql & "',
  '" & envio_datahora.ToString("yyyy-MM-dd HH:mm:ss") & "',
  " & envio_codstatus & ",
  '" & envio_dscstatus.EscapaSql & "',
  '" & envio_ocorrencias.EscapaSql & "',
  @envio_xml
);"
            Using cmd As New PgSqlCommand(cmdText, Database.Conn)
                ' The XML is bound as a parameter sized to its own length rather than
                ' concatenated. A Nothing value fails here on Length, before anything is executed.
                cmd.Parameters.Add("@envio_xml", PgSqlType.VarChar, envio_xml.Length).Value = envio_xml
                cmd.ExecuteNonQuery()
            End Using
            For Each evento As envelopeEvento In Eventos
                ' Each event must carry the envelope key before its own insert runs.
                evento.codigo_envelope = codigo
                evento.InsertEvento(Avulso)
            Next
            transacao.Commit()
        Catch PgSql As PgSqlException
            transacao.Rollback()
            ' The same exception is rethrown after the rollback, so callers still see the failure.
            Throw PgSql
        Catch ex As Exception
            transacao.Rollback()
            Throw ex
        End Try
    End Sub
    Public Sub updateProcessamento()
        Dim transacao As PgSqlTransaction = Database.Conn.BeginTransaction
        Dim cmdText As String
        Try
            ' The row is matched by protocolo. If no row matches, zero rows are updated and no
            ' error is raised.
            cmdText = "UPDATE esocial.esocial_envelope SET 
  processamento_datahora = '" & processamento_datahora.ToString("yyyy-MM-dd HH:mm:ss") & "',
  processamento_codstatus = " & processamento_codstatus & ",
  processamento_dscstatus = '" & processamento_dscstatus.EscapaSql & "',
  processamento_tempo_estimado_conclusao = " & processamento_tempo_estimado_conclusao & ",
  processamento_ocorrencias = '" & processamento_ocorrencias.EscapaSql & "',
  processamento_xml = @processamento_xml
WHERE protocolo = '" & protocolo.EscapaSql & "';"
            Using cmd As New PgSqlCommand(cmdText, Database.Conn)
                cmd.Parameters.Add("@processamento_xml", PgSqlType.VarChar, processamento_xml.Length).Value = processamento_xml
                cmd.ExecuteNonQuery()
            End Using
            ' Events are updated without reassigning codigo_envelope, so they rely on values
            ' already set on each event.
            For Each evento As envelopeEvento In Eventos
                evento.UpdateEvento()
            Next
            transacao.Commit()
        Catch PgSql As PgSqlException
            transacao.Rollback()
            Throw PgSql
        Catch ex As Exception
            transacao.Rollback()
            Throw ex
        End Try
    End Sub
End Class
