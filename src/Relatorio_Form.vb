' Loads company and user lists into a filter form. It turns the chosen company or user, the status
' and an optional period into one PostgreSQL UNION ALL query over the 2210, 2220, 2221 and 2240
' event tables and their envelope tables, then shows the rows in a ReportViewer dialog.
' CarregaFirmas must run before the form is used: it fills the status combo and both list fields
' that the RadioButtonSemVinculo handler swaps into ComboBoxFirma. On print, Imprimir calls
' MontaSQLSomenteAvulso when RadioButtonSemVinculo is checked and MontaSQL otherwise. MontaSQL may
' return MontaSQLAvulso instead of its own query, or append it. All builders read the same
' controls, so the combo indexes and selected values are the state they share.
Imports Devart.Data.PostgreSql
Imports Microsoft.Reporting.WinForms

Public Class Relatorio_Form

    ''' <summary>
    ''' Company list bound to ComboBoxFirma by default. It holds the sentinel entries -1 and 0
    ''' followed by the active companies, and each item has the same anonymous shape (Cod, Desc,
    ''' AssinaXML, ClienteEnvia) as LstSemVinculo.
    ''' </summary>
    Dim LstEmpresas As List(Of Object)
    ''' <summary>
    ''' Operator list shown in ComboBoxFirma while RadioButtonSemVinculo is checked. It stays
    ''' Nothing when Operador.UsuarioQuavetixApp is true, because CarregaSemVinculo returns before
    ''' creating it.
    ''' </summary>
    Dim LstSemVinculo As List(Of Object)

    ''' <summary>
    ''' Fills the status combo, builds both lists, binds the company list and applies the initial
    ''' selection. FirmaSelecionada is matched against the Cod values and Status is an index into
    ''' the three status items.
    ''' </summary>
    Public Sub CarregaFirmas(FirmaSelecionada As Integer, Status As Int16)

        CarregaStatus()

        Dim VarFirmasSql As String = ""
        Dim vFirmasOperador As Object

        ' firmas permitidas para o Operador
        vFirmasOperador = Database.vDados("empresa",
                                            "public.senha",
                                            "codoperador = " & Operador.CodigoUsuario)

        ' The operator's empresa column is placed verbatim inside IN (...), so it is used as a
        ' comma-separated list of company codes; DBNull or a blank value means no restriction and
        ' lists every active company.
        If vFirmasOperador IsNot DBNull.Value AndAlso
           Not String.IsNullOrWhiteSpace(vFirmasOperador) Then

            VarFirmasSql = " AND codfirma IN (" & vFirmasOperador & ")"

        End If

        ' The sentinels drive MontaSQL: index 0 (Cod -1) takes the "all" branch, and Cod 0 means
        ' either the no-link query (app users) or events whose company is NULL (everyone else).
        LstEmpresas = New List(Of Object) From {
                                            New With {.Cod = -1, .Desc = "T o d a s", .AssinaXML = False, .ClienteEnvia = False},
                                            New With {.Cod = 0, .Desc = If(Operador.UsuarioQuavetixApp, "Sem Vínculo", "Particular"), .AssinaXML = False, .ClienteEnvia = False}
                              }

        ' Joins name, cgc and fantasia with ' - ' only when the part is non-blank; for example
        ' nome ' acme ', cgc '123' and an empty fantasia give 'ACME - 123'. The 'C' flags become
        ' booleans, only active companies are read, and rows sort by the display text.
        Dim strempresas As String = "SELECT codfirma,
TRIM(UPPER(nome)) ||
CASE WHEN TRIM(cgc) = '' OR cgc ISNULL THEN '' ELSE ' - ' || TRIM(cgc) END ||
CASE WHEN TRIM(fantasia) = '' OR fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(fantasia) END AS firma,
CASE WHEN tipoxml = 'C' THEN TRUE ELSE FALSE END AS assinaxml,
CASE WHEN envioxml = 'C' THEN TRUE ELSE FALSE END AS clienteenviaxml
FROM firmas WHERE ativo" & VarFirmasSql & " ORDER BY firma"

        Using cmd As New PgSqlCommand(strempresas, Conn)

            Using oDr As PgSqlDataReader = cmd.ExecuteReader

                While oDr.Read

                    Dim codFirma As Integer = oDr("codfirma")
                    Dim Firma As String = oDr("firma")
                    Dim AssinaXML As Boolean = oDr("assinaxml")
                    Dim ClienteEnviaXML As Boolean = oDr("clienteenviaxml")

                    LstEmpresas.Add(New With {.Cod = codFirma, .Desc = Firma, .AssinaXML = AssinaXML, .ClienteEnvia = ClienteEnviaXML})

                End While

            End Using

        End Using

        ' Runs before binding so LstSemVinculo already exists when the radio button later swaps it
        ' in.
        CarregaSemVinculo()

        ' Firmas combobox
        ComboBoxFirma.ValueMember = "Cod"
        ComboBoxFirma.DisplayMember = "Desc"
        ComboBoxFirma.DataSource = LstEmpresas

        ' Selects the entry whose Cod equals FirmaSelecionada, for example -1 for "all" or 0 for
        ' the no-company entry.
        ComboBoxFirma.SelectedValue = FirmaSelecionada

        ' Must be 0, 1 or 2, the indices added by CarregaStatus; an index outside the item range
        ' makes the ComboBox throw.
        ComboBoxStatus.SelectedIndex = Status

    End Sub

    ''' <summary>
    ''' Users flagged UsuarioQuavetixApp only get Panel1 hidden. For everyone else, a -1 "all" entry
    ''' is followed by the active operators.
    ''' </summary>
    Private Sub CarregaSemVinculo()

        If Operador.UsuarioQuavetixApp Then

            Panel1.Visible = False

            Return

        End If

        LstSemVinculo = New List(Of Object) From {
                                            New With {.Cod = -1, .Desc = "T o d a s", .AssinaXML = False, .ClienteEnvia = False}
                              }

        ' Keeps only operators whose empresa field is non-blank after trimming, that is, operators
        ' with a restricted company list.
        Dim strSemVinculo As String = "SELECT codoperador, nome FROM public.senha WHERE ativo AND TRIM(COALESCE(empresa, '')) <> '' ORDER BY nome;"

        Using oDr As PgSqlDataReader = AbreReader(strSemVinculo, Conn)

            While oDr.Read

                Dim codOperador As Integer = oDr("codoperador")
                Dim nome As String = oDr("nome")
                ' Fixed False values only keep the same anonymous shape as LstEmpresas, so the Cod
                ' and Desc members bind identically.
                Dim AssinaXML As Boolean = False
                Dim ClienteEnviaXML As Boolean = False

                LstSemVinculo.Add(New With {.Cod = codOperador, .Desc = nome, .AssinaXML = AssinaXML, .ClienteEnvia = ClienteEnviaXML})

            End While

        End Using

    End Sub

    ''' <summary>
    ''' The insertion order defines the indices used by every Select Case on ComboBoxStatus: 0
    ''' pending, 1 processing, 2 sent.
    ''' </summary>
    Private Sub CarregaStatus()

        ComboBoxStatus.Items.Add("P e n d e n t e s")
        ComboBoxStatus.Items.Add("E m   P r o c e s s a m e n t o")
        ComboBoxStatus.Items.Add("E n v i a d o s")

    End Sub

    ' Parametros
    Private Function MontaSQL() As String

        ' Every fragment begins with " AND". The 2210 and 2221 WHERE clauses drop the first four
        ' characters with Substring(4), so that text must always start with " AND". The status
        ' step below always appends to it or throws.
        Dim whereEvt2220 As String = ""
        Dim whereEvt2240 As String = ""
        Dim whereEvt2210 As String = ""

        ' SQLEvt2210 and SQLEvt2221 are built after the status step. SQLEvt2220 and SQLEvt2240
        ' start empty because pending mode may first add a "not sent" part and then append to it
        ' with +=.
        Dim SQLEvt2210 As String
        Dim SQLEvt2221 As String
        Dim SQLEvt2220 As String = ""
        Dim SQLEvt2240 As String = ""

        ' Stays empty unless the "all" branch finds a restricted company list; only then are the
        ' operator's no-link events added to the report.
        Dim SQLAvulso As String = ""

        ' Index 0 is the -1 "all" entry; any higher index is a specific company or the Cod 0
        ' entry.
        If ComboBoxFirma.SelectedIndex > 0 Then

            ' App users choosing Cod 0 get only the no-link query. That query applies the status
            ' and period filters itself, so the rest of this method is skipped.
            If Operador.UsuarioQuavetixApp AndAlso ComboBoxFirma.SelectedValue = 0 Then

                Return MontaSQLAvulso()

            ElseIf ComboBoxFirma.SelectedValue = 0 Then

                ' For other users Cod 0 selects events whose employee or ASO has no company, which
                ' the LEFT JOIN leaves as NULL.
                whereEvt2210 += " AND f.codfirma ISNULL"
                whereEvt2220 += " AND a.codfirma ISNULL"
                whereEvt2240 += " AND f.codfirma ISNULL"

            Else

                ' A specific company code goes into all three fragments, each using the alias its
                ' query gives the company column.
                whereEvt2210 &= " AND f.codfirma = " & ComboBoxFirma.SelectedValue
                whereEvt2220 += " AND a.codfirma = " & ComboBoxFirma.SelectedValue
                whereEvt2240 += " AND f.codfirma = " & ComboBoxFirma.SelectedValue

            End If

        Else

            ' With "all" selected, the rows are limited to the operator's permitted companies when
            ' such a list exists; without a list no company filter and no no-link part are added.
            Dim vFirmasOperador As Object

            ' firmas permitidas para o Operador
            vFirmasOperador = Database.vDados("empresa",
                                               "public.senha",
                                               "codoperador = " & Operador.CodigoUsuario)

            If vFirmasOperador IsNot DBNull.Value AndAlso
               Not String.IsNullOrWhiteSpace(vFirmasOperador) Then

                whereEvt2210 &= " AND f.codfirma IN (" & vFirmasOperador & ")"
                whereEvt2220 += " AND a.codfirma IN (" & vFirmasOperador & ")"
                whereEvt2240 += " AND f.codfirma IN (" & vFirmasOperador & ")"

                ' MontaSQLAvulso returns ten columns in the same order as the other SELECTs, as
                ' UNION ALL requires. Its trailing ORDER BY evento then sorts the whole combined
                ' result.
                SQLAvulso = " UNION ALL " & MontaSQLAvulso()

            End If

        End If

        ' Período
        If RadioButtonPeriodo.Checked Then

            ' CDate parses the picker text with the current culture and reformats it as an ISO
            ' timestamp. The range covers whole days, from 00:00:00 of De to 23:59:59 of Ate.
            Dim dtDe As String = CDate(DateTimePickerDe.Text & " 00:00:00").ToString("yyyy-MM-dd HH:mm:ss")
            Dim dtAte As String = CDate(DateTimePickerAte.Text & " 23:59:59").ToString("yyyy-MM-dd HH:mm:ss")

            ' Each event query names its envelope table differently (envelope, env, en), which is
            ' why three fragments are kept.
            whereEvt2210 += " AND envelope.processamento_datahora BETWEEN '" & dtDe & "' AND '" & dtAte & "'"
            whereEvt2220 += " AND env.processamento_datahora BETWEEN '" & dtDe & "' AND '" & dtAte & "'"
            whereEvt2240 += " AND en.processamento_datahora BETWEEN '" & dtDe & "' AND '" & dtAte & "'"

        End If

        ' Status
        Select Case ComboBoxStatus.SelectedIndex

            ' For 2210 and 2221, pending means no envelope or a status above 299. The {0}
            ' placeholder sits inside the inner parenthesis, so the latest-envelope subquery
            ' applies only to the status branch and events without an envelope still pass.
            Case 0 'Pendente

                whereEvt2210 += " AND (env.codigo ISNULL OR (env.codstatus > 299{0}))"

                ' 2220
                If RadioButtonTudo.Checked Then

                    ' Finalized ASOs with no envelope link are shown with the fixed status 'Não
                    ' enviado.' and an empty processing time.
                    SQLEvt2220 = "SELECT a.codaso AS codigo, '2220' AS evento, COALESCE(t.nome || ' - ', '') || p.nome as nome, 'Não enviado.' AS sts, '' AS dsc, 
'' AS dtpro, a.codpaciente, 
a.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
a.data
FROM public.asos a
LEFT JOIN public.tpaso t ON t.codtpaso = a.codtpaso 
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
LEFT JOIN public.firmas ON firmas.codfirma = a.codfirma
WHERE e.codaso ISNULL AND a.finalizado NOTNULL" & whereEvt2220 & "

UNION ALL

"

                    ' 2240 records with no envelope link, given the same fixed status and empty
                    ' processing time.
                    SQLEvt2240 = "SELECT e.codigo, '2240' AS evento, p.nome, 'Não enviado.' AS sts, '' AS dsc, 
'' AS dtpro, f.codpaci AS codpaciente, 
f.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
LEFT JOIN public.firmas ON firmas.codfirma = f.codfirma
WHERE env.codigo_esocial_s2240 ISNULL" & whereEvt2240 & "

UNION ALL

"

                End If

                ' Only the envelope row with the highest codigo per ASO is considered, so an ASO
                ' sent several times shows only its latest result. Pending here means a status
                ' above 299.
                SQLEvt2220 += "SELECT a.codaso AS codigo, '2220' AS evento, COALESCE(t.nome || ' - ', '') || p.nome as nome, e.dscstatus AS sts, 
  CASE WHEN COALESCE(e.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || e.nrrecibo END || COALESCE(e.ocorrencias, '') AS dsc, 
env.processamento_datahora::VARCHAR AS dtpro, a.codpaciente, 
a.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma, 
a.data
FROM public.asos a
LEFT JOIN public.tpaso t ON t.codtpaso = a.codtpaso 
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
LEFT JOIN public.firmas ON firmas.codfirma = a.codfirma
WHERE e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
AND e.codstatus > 299 AND e.codstatus <> 101 AND a.finalizado NOTNULL" & whereEvt2220

                ' The same latest-row rule for 2240, grouped per record through
                ' codigo_esocial_s2240.
                SQLEvt2240 += "SELECT e.codigo, '2240' AS evento, p.nome, env.dscstatus AS sts, 
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || COALESCE(env.ocorrencias, '') AS dsc, 
en.processamento_datahora::VARCHAR AS dtpro, f.codpaci AS codpaciente, 
f.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
LEFT JOIN public.firmas ON firmas.codfirma = f.codfirma
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND env.codstatus > 299 AND env.codstatus <> 101" & whereEvt2240

            ' Processing is status 101 exactly, for all four events.
            Case 1 'Processamento

                whereEvt2210 += " AND env.codstatus = 101{0}"

                ' Uses = rather than +=, so the "not sent" parts never appear outside pending
                ' mode.
                SQLEvt2220 = "SELECT a.codaso AS codigo, '2220' AS evento, COALESCE(t.nome || ' - ', '') || p.nome as nome, e.dscstatus AS sts, 
  CASE WHEN COALESCE(e.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || e.nrrecibo END || 
COALESCE(e.ocorrencias, '') AS dsc, env.processamento_datahora::VARCHAR AS dtpro, a.codpaciente, 
a.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma, 
a.data
FROM public.asos a
LEFT JOIN public.tpaso t ON t.codtpaso = a.codtpaso 
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
LEFT JOIN public.firmas ON firmas.codfirma = a.codfirma
WHERE e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
AND e.codstatus = 101" & whereEvt2220

                SQLEvt2240 = "SELECT e.codigo, '2240' AS evento, p.nome, env.dscstatus AS sts, 
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
COALESCE(env.ocorrencias, '') AS dsc, en.processamento_datahora::VARCHAR AS dtpro, f.codpaci AS codpaciente, 
f.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
LEFT JOIN public.firmas ON firmas.codfirma = f.codfirma
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND env.codstatus = 101" & whereEvt2240

            ' Sent is any status from 200 to 299 inclusive.
            Case 2 'Enviados

                whereEvt2210 += " AND env.codstatus BETWEEN 200 AND 299{0}"

                SQLEvt2220 = "SELECT a.codaso AS codigo, '2220' AS evento, COALESCE(t.nome || ' - ', '') || p.nome as nome, e.dscstatus AS sts, 
  CASE WHEN COALESCE(e.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || e.nrrecibo END || 
COALESCE(e.ocorrencias, '') AS dsc, env.processamento_datahora::VARCHAR AS dtpro, a.codpaciente, 
a.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma, 
a.data
FROM public.asos a
LEFT JOIN public.tpaso t ON t.codtpaso = a.codtpaso 
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
LEFT JOIN public.firmas ON firmas.codfirma = a.codfirma
WHERE e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
AND e.codstatus BETWEEN 200 AND 299" & whereEvt2220

                SQLEvt2240 = "SELECT e.codigo, '2240' AS evento, p.nome, env.dscstatus AS sts, 
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
COALESCE(env.ocorrencias, '') AS dsc, en.processamento_datahora::VARCHAR AS dtpro, f.codpaci AS codpaciente, 
f.codfirma, TRIM(UPPER(firmas.nome)) ||
CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
LEFT JOIN public.firmas ON firmas.codfirma = f.codfirma
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND env.codstatus BETWEEN 200 AND 299" & whereEvt2240

            ' Also reached when nothing is selected (SelectedIndex -1); Imprimir's Catch shows the
            ' message.
            Case Else

                Throw New Exception("Status não existente.")

        End Select

        ' The WHERE clause is whereEvt2210 without its leading " AND", with {0} filled in. For
        ' company 5 and pending this gives "WHERE f.codfirma = 5 AND (env.codigo ISNULL OR
        ' (env.codstatus > 299 AND env.codigo IN (SELECT MAX...)))". COALESCE turns a missing
        ' envelope into 'Não enviado.' and an empty time.
        SQLEvt2210 = "SELECT 
  e.id AS codigo,
  '2210' AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
  COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora::VARCHAR, '') AS dtpro,
  f.codpaci AS codpaciente,
  f.codfirma,
  TRIM(UPPER(firmas.nome)) ||
  CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
  CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
  e.dtacid AS data
FROM esocial.esocial_s2210 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN public.firmas ON firmas.codfirma = f.codfirma
LEFT JOIN esocial.esocial_envelope_s2210 env ON env.s2210_id = e.id
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE" & String.Format(whereEvt2210.Substring(4), " AND env.codigo IN 
(SELECT MAX(codigo) FROM esocial.esocial_envelope_s2210 GROUP BY s2210_id)") & "

UNION ALL

"

        ' Reuses the 2210 fragment because this query uses the same aliases (f, env, envelope);
        ' only the {0} subquery changes to the 2221 envelope table.
        SQLEvt2221 = "SELECT 
  e.id AS codigo,
  '2221' AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
  COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora::VARCHAR, '') AS dtpro,
  f.codpaci AS codpaciente,
  f.codfirma,
  TRIM(UPPER(firmas.nome)) ||
  CASE WHEN TRIM(firmas.cgc) = '' OR firmas.cgc ISNULL THEN '' ELSE ' - ' || TRIM(firmas.cgc) END ||
  CASE WHEN TRIM(firmas.fantasia) = '' OR firmas.fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(firmas.fantasia) END AS firma,
  e.dtexame AS data
FROM esocial.esocial_s2221 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN public.firmas ON firmas.codfirma = f.codfirma
LEFT JOIN esocial.esocial_envelope_s2221 env ON env.s2221_id = e.id
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE" & String.Format(whereEvt2210.Substring(4), " AND env.codigo IN 
(SELECT MAX(codigo) FROM esocial.esocial_envelope_s2221 GROUP BY s2221_id)") & "

UNION ALL

"

        ' SQLEvt2210 and SQLEvt2221 each end in UNION ALL, an explicit UNION ALL links the 2220
        ' part to 2221, and SQLAvulso begins with its own. Every SELECT yields the same ten
        ' columns in the same order.
        Return SQLEvt2210 & SQLEvt2220 & vbNewLine & vbNewLine & "UNION ALL" & vbNewLine & vbNewLine & SQLEvt2221 & SQLEvt2240 & SQLAvulso

    End Function

    ' SQL Relatório para envios sem vínculo
    Private Function MontaSQLAvulso() As String

        ' Lists the no-link 2220 and 2240 events of the current operator only, with codfirma fixed
        ' at 0 and firma fixed at ' Sem Vínculo'. Rows without an envelope are kept through
        ' env.codigo ISNULL; otherwise only the latest envelope row per event is used.
        Dim whereStatus As String = ""

        ' Status
        Select Case ComboBoxStatus.SelectedIndex

            Case 0 'Pendente

                ' Pending includes events never sent, matching the "no envelope" rows the final
                ' condition keeps.
                whereStatus = "(env.codigo ISNULL OR env.codstatus > 299)"

            Case 1 'Processamento

                whereStatus = "env.codstatus = 101"

            Case 2 'Enviados

                whereStatus = "env.codstatus BETWEEN 200 AND 299"

            Case Else

                Throw New Exception("Status não existente.")

        End Select

        ' Rows without an envelope have a NULL processing time, so BETWEEN drops them whenever a
        ' period is chosen.
        If RadioButtonPeriodo.Checked Then

            Dim dtDe As String = CDate(DateTimePickerDe.Text & " 00:00:00").ToString("yyyy-MM-dd HH:mm:ss")
            Dim dtAte As String = CDate(DateTimePickerAte.Text & " 23:59:59").ToString("yyyy-MM-dd HH:mm:ss")

            whereStatus += " AND envelope.processamento_datahora BETWEEN '" & dtDe & "' AND '" & dtAte & "'"

        End If

        ' 2220
        Return "SELECT * FROM (
SELECT 
  e.codigo AS codigo_evento,
  '2220' AS evento,
  COALESCE(t.nome || ' - ', '') || p.nome as nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
  COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora::VARCHAR, '') AS dtpro,
  e.codigo_pessoa,
  0 AS codfirma,
  ' Sem Vínculo' AS firma,
  e.dtaso AS data
FROM eventos_avulsos.s2220 e
LEFT JOIN public.tpaso t ON t.codtpaso = e.tipoaso
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2220_avulso env ON env.cods2220 = e.codigo
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE p.codoperador = " & Operador.CodigoUsuario & " AND " & whereStatus & " AND
(env.codigo ISNULL OR env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220_avulso GROUP BY cods2220))

UNION ALL

SELECT 
  e.codigo AS codigo_evento,
  '2240' AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
  COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora::VARCHAR, '') AS dtpro,
  e.codigo_pessoa,
  0 AS codfirma,
  ' Sem Vínculo' AS firma,
  e.dtinicondicao AS data
FROM eventos_avulsos.s2240 e
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2240_avulso env ON env.cods2240 = e.codigo
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE p.codoperador = " & Operador.CodigoUsuario & " AND " & whereStatus & " AND
(env.codigo ISNULL OR env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240_avulso GROUP BY cods2240))
) tab ORDER BY evento"


    End Function

    ' SQL Relatório apenas para envios sem vínculo
    Private Function MontaSQLSomenteAvulso() As String

        ' Each whereStatus opens a parenthesis that the returned text closes after the
        ' latest-envelope subquery, and the whole condition is wrapped in one more pair. For
        ' processing and user 7 this gives "WHERE p.codoperador = 7 AND ((env.codstatus = 101 AND
        ' env.codigo IN (...)))".
        Dim whereStatus As String

        Dim whereUsuario As String = ""

        ' -1 is the "all users" entry, which adds no user filter; any other value is an operator
        ' code from LstSemVinculo.
        If ComboBoxFirma.SelectedValue > -1 Then

            whereUsuario = " p.codoperador = " & ComboBoxFirma.SelectedValue & " AND"

        End If

        ' Status
        Select Case ComboBoxStatus.SelectedIndex

            Case 0 'Pendente

                ' Pending here means no envelope, or a latest status outside 200–299 that is not
                ' 101.
                whereStatus = "env.codigo ISNULL OR ((env.codstatus < 200 OR env.codstatus > 299) AND env.codstatus <> 101"

            Case 1 'Processamento

                whereStatus = "(env.codstatus = 101"

            Case 2 'Enviados

                whereStatus = "(env.codstatus BETWEEN 200 AND 299"

            Case Else

                Throw New Exception("Status não existente.")

        End Select

        ' The period lands inside the still-open parenthesis, so in pending mode it binds to the
        ' envelope branch only and never-sent events are kept regardless of the dates.
        If RadioButtonPeriodo.Checked Then

            Dim dtDe As String = CDate(DateTimePickerDe.Text & " 00:00:00").ToString("yyyy-MM-dd HH:mm:ss")
            Dim dtAte As String = CDate(DateTimePickerAte.Text & " 23:59:59").ToString("yyyy-MM-dd HH:mm:ss")

            whereStatus += " AND envelope.processamento_datahora BETWEEN '" & dtDe & "' AND '" & dtAte & "'"

        End If

        ' 2220
        Return "SELECT * FROM (
SELECT 
  e.codigo AS codigo_evento,
  '2220' AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
  COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora::VARCHAR, '') AS dtpro,
  e.codigo_pessoa,
  p.codoperador AS codfirma,
  s.nome AS firma,
  e.dtaso AS data
FROM eventos_avulsos.s2220 e
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2220_avulso env ON env.cods2220 = e.codigo
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
LEFT JOIN public.senha s ON s.codoperador = p.codoperador
WHERE" & whereUsuario & " (" & whereStatus & " AND
env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220_avulso GROUP BY cods2220)))

UNION ALL

SELECT 
  e.codigo AS codigo_evento,
  '2240' AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo END || 
  COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora::VARCHAR, '') AS dtpro,
  e.codigo_pessoa,
  p.codoperador AS codfirma,
  s.nome AS firma,
  e.dtinicondicao AS data
FROM eventos_avulsos.s2240 e
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2240_avulso env ON env.cods2240 = e.codigo
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
LEFT JOIN public.senha s ON s.codoperador = p.codoperador
WHERE" & whereUsuario & " (" & whereStatus & " AND
env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240_avulso GROUP BY cods2240)))
) tab ORDER BY evento"

    End Function

    ''' <summary>
    ''' Builds the query for the current mode, maps each row into DadosRelatorio, and shows the
    ''' embedded report with a header row and the detail rows. The wait cursor is reset on every
    ''' exit path: no data, before the modal dialog, or in the Catch.
    ''' </summary>
    Private Sub Imprimir()

        Dim SQL As String

        Cursor.Current = Cursors.WaitCursor

        Try

            If RadioButtonSemVinculo.Checked Then

                SQL = MontaSQLSomenteAvulso()

            Else

                SQL = MontaSQL()

            End If

            Dim lDadosRelatorio As New List(Of DadosRelatorio)

            Using oDr As PgSqlDataReader = AbreReader(SQL, Conn)

                ' A NULL codfirma (events with no company) becomes code 0 and the label
                ' "Particular". The evento text such as '2210' is converted to the Int16 Evento
                ' property.
                While oDr.Read

                    ' Dados
                    lDadosRelatorio.Add(New DadosRelatorio With {.CodigoFirma = If(IsDBNull(oDr("codfirma")), 0, oDr("codfirma")),
                                                                 .Firma = If(IsDBNull(oDr("codfirma")), "Particular", oDr("firma")),
                                                                 .Data = FDT(oDr("dtpro")),
                                                                 .Evento = oDr("evento"),
                                                                 .Funcionario = oDr("nome"),
                                                                 .Status = oDr("sts"),
                                                                 .Observacoes = oDr("dsc"),
                                                                 .DataEvento = oDr("data")
                                                                })

                End While

            End Using

            ' With no rows, a message is shown and the method returns before any report is built.
            If lDadosRelatorio.Count = 0 Then

                Cursor.Current = Cursors.Default

                MessageBox.Show("Sem dados para impressão.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

                Return

            End If

            ' Corpo do relatório
            Dim sLogo As String = IO.Path.Combine("C:\Recursos\Quavetix", FileNameLogo)

            ' The logo goes through ImageToBase64 only when the file exists; otherwise the report
            ' gets an empty string.
            sLogo = If(IO.File.Exists(sLogo), ImageToBase64(sLogo), "")

            ' For example, all companies, pending and a period give "Filtro: Todas as Empresas | P
            ' e n d e n t e s | De … Até …", built from the picker texts.
            Dim sFiltro As String = "Filtro: "

            If ComboBoxFirma.SelectedIndex = 0 Then

                sFiltro += "Todas as Empresas | "

            End If

            sFiltro += ComboBoxStatus.Text

            If RadioButtonPeriodo.Checked Then

                sFiltro += " | " & "De " & DateTimePickerDe.Text & " Até " & DateTimePickerAte.Text

            End If

            ' The report header reads a one-row list.
            Dim lCorpoRelatorio As New List(Of CorpoRelatorio) From {
                    New CorpoRelatorio With {.Logo = sLogo,
                                             .Filtro = sFiltro}
                }

            ' Form
            Using REPORT As New FormReportView

                ' Clearing first leaves exactly the two sources added below. Their names,
                ' DataSetCorpo and DataSetDados, must match the datasets defined in the embedded
                ' report resource.
                REPORT.ReportViewer1.LocalReport.DataSources.Clear()
                REPORT.ReportViewer1.LocalReport.ReportEmbeddedResource = "RalvaNia.Relatorio.rdlc"
                REPORT.ReportViewer1.LocalReport.DisplayName = "Relatório"
                REPORT.Text = "Relatório"

                ' Corpo do relatório
                Dim pDtCorpo As New Microsoft.Reporting.WinForms.ReportDataSource("DataSetCorpo", lCorpoRelatorio)
                REPORT.ReportViewer1.LocalReport.DataSources.Add(pDtCorpo)
                pDtCorpo.Value = lCorpoRelatorio

                ' Detalhe do relatório
                Dim pDtDados As New Microsoft.Reporting.WinForms.ReportDataSource("DataSetDados", lDadosRelatorio)
                REPORT.ReportViewer1.LocalReport.DataSources.Add(pDtDados)
                pDtDados.Value = lDadosRelatorio

                ' Exibição
                REPORT.ReportViewer1.LocalReport.Refresh()
                ' The data is refreshed before the print layout and zoom are applied to the
                ' rendered report.
                REPORT.ReportViewer1.RefreshReport()
                REPORT.ReportViewer1.SetDisplayMode(DisplayMode.PrintLayout)
                REPORT.ReportViewer1.ZoomMode = ZoomMode.Percent
                REPORT.ReportViewer1.ZoomPercent = 100
                REPORT.WindowState = FormWindowState.Maximized

                ' The cursor is reset before ShowDialog, which blocks until the viewer closes;
                ' Using then disposes the form.
                Cursor.Current = Cursors.Default

                REPORT.ShowDialog()

            End Using

        Catch ex As Exception

            ' Catches errors from the query builders (unknown status), the database reader and
            ' date parsing, and shows the message.
            Cursor.Current = Cursors.Default

            MessageBox.Show(ex.Message, "e-Social", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Single-row data source for the report header: logo and filter text.
    ''' </summary>
    Public Class CorpoRelatorio

        Property Logo As String
        Property Filtro As String

    End Class

    ''' <summary>
    ''' One instance per result row; the property names are the fields the report's DataSetDados
    ''' exposes.
    ''' </summary>
    Public Class DadosRelatorio

        Property CodigoFirma As Integer
        Property Firma As String
        Property Data As String
        Property Evento As Int16
        Property Funcionario As String
        Property Status As String
        Property Observacoes As String
        ''' <summary>
        ''' Stays at the Date default unless the row supplies a value.
        ''' </summary>
        Property DataEvento As Date = Nothing

    End Class


    ''' <summary>
    ''' Does nothing; the form is filled by the caller through CarregaFirmas.
    ''' </summary>
    Private Sub Relatorio_Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    ''' <summary>
    ''' The date pickers can only be edited while the period option is checked.
    ''' </summary>
    Private Sub RadioButtonPeriodo_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonPeriodo.CheckedChanged

        GroupBoxPeriodo.Enabled = RadioButtonPeriodo.Checked

    End Sub

    Private Sub ButtonSair_Click(sender As Object, e As EventArgs) Handles ButtonSair.Click

        Close()

    End Sub

    Private Sub ButtonImprimir_Click(sender As Object, e As EventArgs) Handles ButtonImprimir.Click

        Imprimir()

    End Sub

    ''' <summary>
    ''' Swaps the list in place. ValueMember and DisplayMember keep working because both lists share
    ''' the Cod and Desc members. In both lists, index 0 remains the -1 "all" entry that the
    ''' builders test.
    ''' </summary>
    Private Sub RadioButtonSemVinculo_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonSemVinculo.CheckedChanged

        If RadioButtonSemVinculo.Checked Then

            ComboBoxFirma.DataSource = LstSemVinculo

            Label1.Text = "S e l e c i o n e   o   U s u á r i o"

        Else

            ComboBoxFirma.DataSource = LstEmpresas

            Label1.Text = "S e l e c i o n e   a   E m p r e s a"

        End If

    End Sub

End Class
