' Records eSocial event envelopes in PostgreSQL tables and later stores the government's reply for
' them. A caller fills the properties and calls InsertEvento, which uses tipo_evento and the
' Avulso flag to pick one per-event insert that writes a row into that event's envelope table.
' UpdateEvento later runs every per-event update against its own table, matching rows by id. When
' a receipt number is present, each matching update copies it into the source record tables, and
' some of them call EnviaEmail.Completo. All SQL runs on the shared Conn from the imported
' modules.
Imports RalvaNia.Database
Imports RalvaNia.Globais

''' <summary>
''' Holds one event being sent in an envelope, plus the reply fields later written back. Each insert
''' or update reads the instance properties directly, so they must be set before the call.
''' </summary>
Public Class envelopeEvento

    ''' <summary>
    ''' eSocial event number, such as 2210 or 3000, which InsertEvento uses to choose the target
    ''' table. UpdateEvento does not read it.
    ''' </summary>
    Private _tipo_evento As Short
    Property tipo_evento() As Short
        Get
            Return _tipo_evento
        End Get
        Set(ByVal value As Short)
            _tipo_evento = value
        End Set
    End Property

    ''' <summary>
    ''' Key of the inserted envelope row. It is filled by the RETURNING clause or by FazSeqESocial,
    ''' and only InsertEvento3000 reads it back, to create the S-3000 link row.
    ''' </summary>
    Private _codigo_evento As Integer
    Private Property codigo_evento() As Integer
        Get
            Return _codigo_evento
        End Get
        Set(ByVal value As Integer)
            _codigo_evento = value
        End Set
    End Property

    ''' <summary>
    ''' Key of the envelope that the event row belongs to, written to the codigo_envelope column of
    ''' every insert.
    ''' </summary>
    Private _codigo_envelope As Integer
    Property codigo_envelope() As Integer
        Get
            Return _codigo_envelope
        End Get
        Set(ByVal value As Integer)
            _codigo_envelope = value
        End Set
    End Property

    ''' <summary>
    ''' Key of the source record, stored in a different column per table: s2210_id, codaso,
    ''' s2221_id, codigo_esocial_s2240, cods2210, cods2220, cods2240, or codigo_s3000 in the S-3000
    ''' link table.
    ''' </summary>
    Private _codigo As Integer
    Property codigo() As Integer
        Get
            Return _codigo
        End Get
        Set(ByVal value As Integer)
            _codigo = value
        End Set
    End Property

    ''' <summary>
    ''' String key that ties the insert to the later update, because every update and every
    ''' propagation query filters on id = this value.
    ''' </summary>
    Private _id As String
    Property id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property

    ''' <summary>
    ''' Status code from the reply. Some updates bind it as a parameter; the 2220, 2240, 3000 and
    ''' avulso 2220/2240 updates put it into the SQL text as a number.
    ''' </summary>
    Private _codstatus As Short
    Property codstatus() As Short
        Get
            Return _codstatus
        End Get
        Set(ByVal value As Short)
            _codstatus = value
        End Set
    End Property

    Private _dscstatus As String
    Property dscstatus() As String
        Get
            Return _dscstatus
        End Get
        Set(ByVal value As String)
            _dscstatus = value
        End Set
    End Property

    Private _ocorrencias As String
    Property ocorrencias() As String
        Get
            Return _ocorrencias
        End Get
        Set(ByVal value As String)
            _ocorrencias = value
        End Set
    End Property

    ''' <summary>
    ''' Receipt number from the reply. A blank or whitespace value stores the reply only and skips
    ''' propagation to the source tables.
    ''' </summary>
    Private _nrrecibo As String
    Property nrrecibo() As String
        Get
            Return _nrrecibo
        End Get
        Set(ByVal value As String)
            _nrrecibo = value
        End Set
    End Property

    Private _EventoXML As String
    Public Property EventoXML() As String
        Get
            Return _EventoXML
        End Get
        Set(ByVal value As String)
            _EventoXML = value
        End Set
    End Property

    ''' <summary>
    ''' Reply XML. Several updates read its Length to size the parameter, so it must not be Nothing
    ''' when UpdateEvento runs.
    ''' </summary>
    Private _RetornoEventoXml As String
    Property RetornoEventoXml() As String
        Get
            Return _RetornoEventoXml
        End Get
        Set(ByVal value As String)
            _RetornoEventoXml = value
        End Set
    End Property

    ''' <summary>
    ''' Avulso routes to the *_avulso tables, which exist only for 2210, 2220 and 2240. For example,
    ''' tipo_evento 2221 with Avulso True throws "Inclusao de Evento inexistente.2221", while with
    ''' Avulso False it calls InsertEvento2221.
    ''' </summary>
    Sub InsertEvento(Avulso As Boolean)
        If Avulso Then
            Select Case tipo_evento
                Case 2210 : InsertEvento2210Avulso()
                Case 2220 : InsertEvento2220Avulso()
                Case 2240 : InsertEvento2240Avulso()
                ' The event number is appended with no separator, so the message reads like
                ' "...inexistente.2221".
                Case Else : Throw New Exception("Inclusao de Evento inexistente." & tipo_evento)
            End Select
        Else
            Select Case tipo_evento
                Case 2210 : InsertEvento2210()
                Case 2220 : InsertEvento2220()
                Case 2221 : InsertEvento2221()
                Case 2240 : InsertEvento2240()
                ' 3000 is the only event that writes to the shared esocial_envelope_eventos table
                ' plus a link table, not to a table of its own.
                Case 3000 : InsertEvento3000()
                Case Else : Throw New Exception("Inclusao de Evento inexistente." & tipo_evento)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Tries every event table instead of switching on tipo_evento. Each update returns early when
    ''' no row has this id, so only the table that holds it changes. The order matters:
    ''' UpdateEvento2220 reads RetornoEventoXml.Length before its query, and any exception stops the
    ''' updates that follow.
    ''' </summary>
    Sub UpdateEvento()
        UpdateEvento2210()
        UpdateEvento2220()
        UpdateEvento2221()
        UpdateEvento2240()
        UpdateEvento3000()
        UpdateEvento2210Avulso()
        UpdateEvento2220Avulso()
        UpdateEvento2240Avulso()
    End Sub
#Region " Função EVENTO 2210 "
    ''' <summary>
    ''' Lets the database generate the key and returns it through RETURNING, unlike the 2220 and
    ''' 2240 inserts, which supply it from FazSeqESocial.
    ''' </summary>
    Private Sub InsertEvento2210()
        Dim sql As String = "INSERT INTO 
  esocial.esocial_envelope_s2210
(
  codigo_envelope,
  s2210_id,
  id,
  evento_xml
)
VALUES (
  :codigo_envelope,
  :s2210_id,
  :id,
  :evento_xml
) RETURNING codigo;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add(":codigo_envelope", Devart.Data.PostgreSql.PgSqlType.Integer).Value = codigo_envelope
            comm.Parameters.Add(":s2210_id", Devart.Data.PostgreSql.PgSqlType.Integer).Value = codigo
            comm.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add(":evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = EventoXML
            ' ExecuteScalar returns the RETURNING value as an Object, which is converted to
            ' Integer on assignment.
            codigo_evento = comm.ExecuteScalar
        End Using
    End Sub

    ''' <summary>
    ''' Stores the reply on the s2210 envelope row, then copies the receipt into esocial_s2210 and
    ''' calls EnviaEmail.Completo.
    ''' </summary>
    Private Sub UpdateEvento2210()
        Dim sql As String = "UPDATE 
  esocial.esocial_envelope_s2210 
SET 
  codstatus = :codstatus,
  dscstatus = :dscstatus,
  ocorrencias = :ocorrencias,
  nrrecibo = :nrrecibo,
  retornoevento_xml = :retornoevento_xml
WHERE 
  id = :id
;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add(":codstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = codstatus
            comm.Parameters.Add(":dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add(":ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add(":nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add(":retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = RetornoEventoXml
            comm.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            ' Zero rows means this id belongs to another event's table. Returning here keeps the
            ' receipt propagation and Completo call from running for the wrong event.
            If comm.ExecuteNonQuery() = 0 Then Return
        End Using

        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            ' UPDATE ... FROM reads nrrecibo from the envelope row just updated, not from the
            ' property, so it must run after the first statement. It joins on s2210_id = e.id to
            ' reach the source row.
            Dim sql2210 As String = "UPDATE esocial.esocial_s2210 e SET nrrecibo = env.nrrecibo
FROM esocial.esocial_envelope_s2210 env WHERE env.s2210_id = e.id AND env.id = :id;"
            Using comm2210 As New Devart.Data.PostgreSql.PgSqlCommand(sql2210, Conn)
                comm2210.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                comm2210.ExecuteNonQuery()
            End Using

            ' Runs only after a receipt was stored, and receives the envelope id along with the
            ' event number.
            EnviaEmail.Completo(id, 2210)
        End If
    End Sub
#End Region
#Region " Função EVENTO 2220 "
    ''' <summary>
    ''' Takes the key from FazSeqESocial and writes it into codigo explicitly, so codigo_evento is
    ''' set before the row exists.
    ''' </summary>
    Private Sub InsertEvento2220()
        codigo_evento = FazSeqESocial("esocial_envelope_s2220")

        Dim sql As String =
            "INSERT INTO 
  esocial.esocial_envelope_s2220
(
  codigo,
  codigo_envelope,
  codaso,
  id,
  evento_xml
)
VALUES (
  " & codigo_evento & ",
  " & codigo_envelope & ",
  " & codigo & ",
  @id,
  @evento_xml
);"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            ' The declared size comes from EventoXML.Length, so EventoXML must be set. An empty
            ' string gives size 0.
            comm.Parameters.Add("@evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, EventoXML.Length).Value = EventoXML
            comm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Stores the reply on the s2220 envelope row. When a receipt exists, it writes that receipt
    ''' into public.asos.
    ''' </summary>
    Private Sub UpdateEvento2220()
        Dim sql As String =
            "UPDATE esocial.esocial_envelope_s2220 SET 
  codstatus = " & codstatus & ",
  dscstatus = @dscstatus,
  ocorrencias = @ocorrencias,
  nrrecibo = @nrrecibo,
  retornoevento_xml = @retornoevento_xml
WHERE id = @id;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add("@ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add("@nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add("@retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, RetornoEventoXml.Length).Value = RetornoEventoXml
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery() = 0 Then Return
        End Using

        ' Writes the receipt into asos.esocial and sets alterado to FALSE for the ASO linked by
        ' codaso. For example, an envelope with codaso 15 and receipt R updates only the asos row
        ' with codaso 15.
        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            Dim sqlAso As String =
                "UPDATE public.asos a SET esocial = e.nrrecibo, alterado = FALSE
FROM esocial.esocial_envelope_s2220 e
WHERE a.codaso = e.codaso AND e.id = :id;"
            Using commAso As New Devart.Data.PostgreSql.PgSqlCommand(sqlAso, Conn)
                commAso.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                commAso.ExecuteNonQuery()
            End Using

            EnviaEmail.Completo(id, 2220)
        End If
    End Sub
#End Region
#Region " Função EVENTO 2221 "
    ''' <summary>
    ''' Same pattern as InsertEvento2210, with the source key stored in s2221_id.
    ''' </summary>
    Private Sub InsertEvento2221()
        Dim sql As String = "INSERT INTO 
  esocial.esocial_envelope_s2221
(
  codigo_envelope,
  s2221_id,
  id,
  evento_xml
)
VALUES (
  :codigo_envelope,
  :s2221_id,
  :id,
  :evento_xml
) RETURNING codigo;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add(":codigo_envelope", Devart.Data.PostgreSql.PgSqlType.Integer).Value = codigo_envelope
            comm.Parameters.Add(":s2221_id", Devart.Data.PostgreSql.PgSqlType.Integer).Value = codigo
            comm.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add(":evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = EventoXML
            codigo_evento = comm.ExecuteScalar
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors UpdateEvento2210 for esocial_envelope_s2221: it stores the reply, then propagates
    ''' the receipt to esocial_s2221 and calls Completo.
    ''' </summary>
    Private Sub UpdateEvento2221()
        Dim sql As String = "UPDATE 
  esocial.esocial_envelope_s2221 
SET 
  codstatus = :codstatus,
  dscstatus = :dscstatus,
  ocorrencias = :ocorrencias,
  nrrecibo = :nrrecibo,
  retornoevento_xml = :retornoevento_xml
WHERE 
  id = :id
;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add(":codstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = codstatus
            comm.Parameters.Add(":dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add(":ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add(":nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add(":retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = RetornoEventoXml
            comm.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery() = 0 Then Return
        End Using

        ' As in 2210, the receipt is copied from the stored envelope row through s2221_id, so this
        ' must follow the envelope update.
        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            Dim sql2221 As String = "UPDATE esocial.esocial_s2221 e SET nrrecibo = env.nrrecibo
FROM esocial.esocial_envelope_s2221 env WHERE env.s2221_id = e.id AND env.id = :id;"
            Using comm2221 As New Devart.Data.PostgreSql.PgSqlCommand(sql2221, Conn)
                comm2221.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                comm2221.ExecuteNonQuery()
            End Using

            EnviaEmail.Completo(id, 2221)
        End If
    End Sub
#End Region
#Region " Função EVENTO 2240 "
    ''' <summary>
    ''' The key comes from FazSeqESocial. The source record key goes into codigo_esocial_s2240.
    ''' </summary>
    Private Sub InsertEvento2240()
        codigo_evento = FazSeqESocial("esocial_envelope_s2240")

        Dim sql As String =
            "INSERT INTO 
  esocial.esocial_envelope_s2240
(
  codigo,
  codigo_envelope,
  codigo_esocial_s2240,
  id,
  evento_xml
)
VALUES (
  " & codigo_evento & ",
  " & codigo_envelope & ",
  " & codigo & ",
  @id,
  @evento_xml
);"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add("@evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, EventoXML.Length).Value = EventoXML
            comm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Stores the reply on the s2240 envelope row. With a receipt, it updates the matching
    ''' esocial_s2240 row.
    ''' </summary>
    Private Sub UpdateEvento2240()
        Dim sql As String =
            "UPDATE esocial.esocial_envelope_s2240 SET 
  codstatus = " & codstatus & ",
  dscstatus = @dscstatus,
  ocorrencias = @ocorrencias,
  nrrecibo = @nrrecibo,
  retornoevento_xml = @retornoevento_xml
WHERE id = @id;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add("@ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add("@nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add("@retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, RetornoEventoXml.Length).Value = RetornoEventoXml
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery = 0 Then Return
        End Using

        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            ' The receipt goes into ideevento_nrrecibo and alterado is set to FALSE, on the row
            ' whose codigo equals the envelope's codigo_esocial_s2240.
            Dim sqlS2240 As String =
                "UPDATE esocial.esocial_s2240 s2240 SET ideevento_nrrecibo = e.nrrecibo, alterado = FALSE
FROM esocial.esocial_envelope_s2240 e
WHERE s2240.codigo = e.codigo_esocial_s2240 AND e.id = :id;"
            Using commS2240 As New Devart.Data.PostgreSql.PgSqlCommand(sqlS2240, Conn)
                commS2240.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                commS2240.ExecuteNonQuery()
            End Using

            EnviaEmail.Completo(id, 2240)
        End If
    End Sub
#End Region
#Region " Função EVENTO 3000 "
    ''' <summary>
    ''' Takes two steps: it inserts the event into esocial_envelope_eventos to get its key, then
    ''' links that key to the S-3000 record held in codigo.
    ''' </summary>
    Private Sub InsertEvento3000()
        Dim sql As String =
            "INSERT INTO 
  esocial.esocial_envelope_eventos
(
  codigo_envelope,
  id,
  evento_xml
)
VALUES (
  " & codigo_envelope & ",
  @id,
  @evento_xml
) RETURNING codigo;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add("@evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, EventoXML.Length).Value = EventoXML
            ' The returned key must be in codigo_evento before the link insert below, which puts
            ' it into codigo_envelope_eventos.
            codigo_evento = comm.ExecuteScalar
        End Using

        ' The link row runs through Executa, separate from the command above. If the first insert
        ' fails, no link is written.
        Executa(
            "INSERT INTO 
  esocial.esocial_envelope_eventos_s3000
(
  codigo_envelope_eventos,
  codigo_s3000
)
VALUES (
  " & codigo_evento & ",
  " & codigo & "
);")
    End Sub

    ''' <summary>
    ''' Stores the reply on the shared events table. With a receipt, it runs three follow-up
    ''' statements in order.
    ''' </summary>
    Private Sub UpdateEvento3000()
        Dim sql As String =
            "UPDATE 
  esocial.esocial_envelope_eventos 
SET 
  codstatus = " & codstatus & ",
  dscstatus = @dscstatus,
  ocorrencias = @ocorrencias,
  nrrecibo = @nrrecibo,
  retornoevento_xml = @retornoevento_xml
WHERE 
  id = @id
;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add("@ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add("@nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add("@retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, RetornoEventoXml.Length).Value = RetornoEventoXml
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery = 0 Then Return
        End Using

        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            ' Copies the receipt into s3000.nrrecibo_exclusao by going from the event row through
            ' the link table to codigo_s3000. The WHERE clause compares columns from the LEFT
            ' JOIN, so an event with no link row matches nothing.
            Dim sqlS3000 As String =
                "UPDATE esocial.s3000 SET nrrecibo_exclusao = evt.nrrecibo
FROM esocial.esocial_envelope_eventos evt
LEFT JOIN esocial.esocial_envelope_eventos_s3000 e ON e.codigo_envelope_eventos = evt.codigo
WHERE s3000.codigo = e.codigo_s3000 AND evt.id = :id;"
            Using commS3000 As New Devart.Data.PostgreSql.PgSqlCommand(sqlS3000, Conn)
                commS3000.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                commS3000.ExecuteNonQuery()
            End Using
            ' Clears asos.esocial to an empty string for each ASO tied to this S-3000 through
            ' s3000_s2220. This undoes the receipt that UpdateEvento2220 wrote.
            Dim sqlAso As String =
                "UPDATE public.asos a SET esocial = ''
FROM esocial.esocial_envelope_eventos evt
LEFT JOIN esocial.esocial_envelope_eventos_s3000 l ON l.codigo_envelope_eventos = evt.codigo
LEFT JOIN esocial.s3000_s2220 e ON e.codigo_s3000 = l.codigo_s3000
WHERE e.codaso = a.codaso AND evt.id = :id;"
            Using commAso As New Devart.Data.PostgreSql.PgSqlCommand(sqlAso, Conn)
                commAso.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                commAso.ExecuteNonQuery()
            End Using
            ' Likewise clears ideevento_nrrecibo on esocial_s2240 rows tied through s3000_s2240.
            ' Unlike the 2240 update, this leaves alterado unchanged.
            Dim sqlS2240 As String =
                "UPDATE esocial.esocial_s2240 s2240 SET ideevento_nrrecibo = ''
FROM esocial.esocial_envelope_eventos evt
LEFT JOIN esocial.esocial_envelope_eventos_s3000 l ON l.codigo_envelope_eventos = evt.codigo
LEFT JOIN esocial.s3000_s2240 e ON e.codigo_s3000 = l.codigo_s3000
WHERE e.codigo_esocial_s2240 = s2240.codigo AND evt.id = :id;"
            Using commS2240 As New Devart.Data.PostgreSql.PgSqlCommand(sqlS2240, Conn)
                commS2240.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                commS2240.ExecuteNonQuery()
            End Using
        End If
    End Sub
#End Region
#Region " Função EVENTO 2210 AVULSO "
    ''' <summary>
    ''' Same flow as InsertEvento2210, but it targets the avulso table and stores the source key in
    ''' cods2210. The parameter keeps the name :s2210_id.
    ''' </summary>
    Private Sub InsertEvento2210Avulso()
        Dim sql As String = "INSERT INTO 
  esocial.esocial_envelope_s2210_avulso
(
  codigo_envelope,
  cods2210,
  id,
  evento_xml
)
VALUES (
  :codigo_envelope,
  :s2210_id,
  :id,
  :evento_xml
) RETURNING codigo;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add(":codigo_envelope", Devart.Data.PostgreSql.PgSqlType.Integer).Value = codigo_envelope
            comm.Parameters.Add(":s2210_id", Devart.Data.PostgreSql.PgSqlType.Integer).Value = codigo
            comm.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add(":evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = EventoXML
            codigo_evento = comm.ExecuteScalar
        End Using
    End Sub

    ''' <summary>
    ''' Stores the reply on the s2210 avulso envelope row. With a receipt, it updates
    ''' eventos_avulsos.s2210 and calls Completo with event 2210, as the regular path does.
    ''' </summary>
    Private Sub UpdateEvento2210Avulso()
        Dim sql As String = "UPDATE 
  esocial.esocial_envelope_s2210_avulso
SET 
  codstatus = :codstatus,
  dscstatus = :dscstatus,
  ocorrencias = :ocorrencias,
  nrrecibo = :nrrecibo,
  retornoevento_xml = :retornoevento_xml
WHERE 
  id = :id
;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add(":codstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = codstatus
            comm.Parameters.Add(":dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add(":ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add(":nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add(":retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = RetornoEventoXml
            comm.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery() = 0 Then Return
        End Using

        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            ' Joins on a.id = e.cods2210 and takes the receipt from the stored envelope row, so it
            ' has to follow the envelope update.
            Dim sql2210 As String = "UPDATE eventos_avulsos.s2210 a SET nrrecibo = e.nrrecibo
FROM esocial.esocial_envelope_s2210_avulso e
WHERE a.id = e.cods2210 AND e.id = :id;"
            Using comm2210 As New Devart.Data.PostgreSql.PgSqlCommand(sql2210, Conn)
                comm2210.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                comm2210.ExecuteNonQuery()
            End Using

            EnviaEmail.Completo(id, 2210)
        End If
    End Sub
#End Region
#Region " Função EVENTO 2220 AVULSO "
    ''' <summary>
    ''' The key comes from FazSeqESocial with the avulso table name, and the source key is stored in
    ''' cods2220.
    ''' </summary>
    Private Sub InsertEvento2220Avulso()
        codigo_evento = FazSeqESocial("esocial_envelope_s2220_avulso")

        Dim sql As String =
            "INSERT INTO 
  esocial.esocial_envelope_s2220_avulso
(
  codigo,
  codigo_envelope,
  cods2220,
  id,
  evento_xml
)
VALUES (
  " & codigo_evento & ",
  " & codigo_envelope & ",
  " & codigo & ",
  @id,
  @evento_xml
);"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add("@evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, EventoXML.Length).Value = EventoXML
            comm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Stores the reply on the s2220 avulso envelope row. With a receipt, it copies it into
    ''' eventos_avulsos.s2220 only; this path calls neither public.asos nor EnviaEmail.Completo.
    ''' </summary>
    Private Sub UpdateEvento2220Avulso()
        Dim sql As String =
            "UPDATE esocial.esocial_envelope_s2220_avulso SET 
  codstatus = " & codstatus & ",
  dscstatus = @dscstatus,
  ocorrencias = @ocorrencias,
  nrrecibo = @nrrecibo,
  retornoevento_xml = @retornoevento_xml
WHERE id = @id;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add("@ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add("@nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add("@retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, RetornoEventoXml.Length).Value = RetornoEventoXml
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery() = 0 Then Return
        End Using

        ' Matches a.codigo = e.cods2220, so only the avulso record that this envelope carried gets
        ' the receipt.
        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            Dim sql2220 As String =
                "UPDATE eventos_avulsos.s2220 a SET nrrecibo = e.nrrecibo
FROM esocial.esocial_envelope_s2220_avulso e
WHERE a.codigo = e.cods2220 AND e.id = :id;"
            Using comm2220 As New Devart.Data.PostgreSql.PgSqlCommand(sql2220, Conn)
                comm2220.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                comm2220.ExecuteNonQuery()
            End Using
        End If
    End Sub
#End Region
#Region " Função EVENTO 2240 AVULSO "
    ''' <summary>
    ''' Same pattern as InsertEvento2220Avulso, with the source key stored in cods2240.
    ''' </summary>
    Private Sub InsertEvento2240Avulso()
        codigo_evento = FazSeqESocial("esocial_envelope_s2240_avulso")

        Dim sql As String =
            "INSERT INTO 
  esocial.esocial_envelope_s2240_avulso
(
  codigo,
  codigo_envelope,
  cods2240,
  id,
  evento_xml
)
VALUES (
  " & codigo_evento & ",
  " & codigo_envelope & ",
  " & codigo & ",
  @id,
  @evento_xml
);"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            comm.Parameters.Add("@evento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, EventoXML.Length).Value = EventoXML
            comm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Stores the reply on the s2240 avulso envelope row. With a receipt, it copies it into
    ''' eventos_avulsos.s2240 and does not call Completo.
    ''' </summary>
    Private Sub UpdateEvento2240Avulso()
        Dim sql As String =
            "UPDATE esocial.esocial_envelope_s2240_avulso SET 
  codstatus = " & codstatus & ",
  dscstatus = @dscstatus,
  ocorrencias = @ocorrencias,
  nrrecibo = @nrrecibo,
  retornoevento_xml = @retornoevento_xml
WHERE id = @id;"
        Using comm As New Devart.Data.PostgreSql.PgSqlCommand(sql, Conn)
            comm.Parameters.Add("@dscstatus", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = dscstatus
            comm.Parameters.Add("@ocorrencias", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = ocorrencias
            comm.Parameters.Add("@nrrecibo", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = nrrecibo
            comm.Parameters.Add("@retornoevento_xml", Devart.Data.PostgreSql.PgSqlType.VarChar, RetornoEventoXml.Length).Value = RetornoEventoXml
            comm.Parameters.Add("@id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
            If comm.ExecuteNonQuery = 0 Then Return
        End Using

        If Not String.IsNullOrWhiteSpace(nrrecibo) Then
            ' Joins s.codigo = e.cods2240 and reads nrrecibo from the envelope row written just
            ' above.
            Dim sql2240 As String =
                "UPDATE eventos_avulsos.s2240 s SET nrrecibo = e.nrrecibo
FROM esocial.esocial_envelope_s2240_avulso e
WHERE s.codigo = e.cods2240 AND e.id = :id;"
            Using comm2240 As New Devart.Data.PostgreSql.PgSqlCommand(sql2240, Conn)
                comm2240.Parameters.Add(":id", Devart.Data.PostgreSql.PgSqlType.VarChar).Value = id
                comm2240.ExecuteNonQuery()
            End Using
        End If
    End Sub
#End Region
End Class
