' Fills the eSocial form's grid with event rows for the firm picked in cbFirmas, filtered by
' whichever of the pending, processing or sent radio buttons is checked. MontaGrid is the entry
' point: it clears the shared ItensGrid list, builds a SQL firm condition, updates the firm's
' situation and expiry labels, then calls one builder per event type (S-2210, S-2220, S-2221,
' S-2240, S-3000). Each builder runs its own query on conn and appends ItemGrid rows to the list.
' Once all builders have run, the list is sorted by employee name and bound to DGV1. When
' UsuarioQuavetixApp is set and the firm value is 0, MontaGridAvulsos replaces the per-event
' builders and reads eventos_avulsos rows tied to CodigoUsuario instead.
Imports Devart.Data.PostgreSql

Namespace Controller
    Public Class eSocial_FormController
        ''' <summary>
        ''' Form whose controls are both read (firm combo, radio buttons) and written (labels, grid,
        ''' select-all box); every builder reads the radio buttons from it.
        ''' </summary>
        Private ReadOnly form As eSocial_Form

        ''' <summary>
        ''' Shared accumulator: MontaGrid clears it once and each builder appends to it, so the
        ''' builders must run after that Clear and before the grid is bound.
        ''' </summary>
        Private ReadOnly ItensGrid As List(Of ItemGrid)

        ''' <summary>
        ''' Characters stripped from both ends of the observation text. The queries append chr(10)
        ''' after the receipt number, so 'Nr. Recibo: 123' followed by chr(10) and empty ocorrencias
        ''' trims to 'Nr. Recibo: 123'.
        ''' </summary>
        Private ReadOnly trimPulo As Char() = {vbCr, vbLf, vbCr}

        ''' <summary>
        ''' Keeps the form reference and starts with an empty list; no query runs until MontaGrid is
        ''' called.
        ''' </summary>
        Public Sub New(form As eSocial_Form)
            Me.form = form
            ItensGrid = New List(Of ItemGrid)
        End Sub

        ''' <summary>
        ''' Rebuilds the grid from scratch, and returns at once without changing anything when no
        ''' firm is selected.
        ''' </summary>
        Public Sub MontaGrid()
            If IsNothing(form.cbFirmas.SelectedItem) Then Return

            ' Detaches the grid before the list is cleared and refilled, because MontaGridAvulsos
            ' binds ItensGrid directly and the grid may still be showing that same list.
            form.DGV1.DataSource = Nothing
            ' Rows in the pending tab start selected, so the select-all box is checked there and
            ' unchecked in the other tabs.
            form.ckSelecionaTodos.Checked = form.rbPendentes.Checked
            ItensGrid.Clear()

            ' Value 0 with UsuarioQuavetixApp set loads only the user's eventos_avulsos rows. That
            ' method binds the grid itself, hence the early return.
            If UsuarioQuavetixApp AndAlso form.cbFirmas.SelectedValue = 0 Then
                MontaGridAvulsos()
                Return
            End If

            ' Passed to every builder so each row's Selecionado matches the pending tab state.
            Dim selecionado As Boolean = form.rbPendentes.Checked

            ' Holds a SQL fragment, not a code, which each builder appends right after a codfirma
            ' column.
            Dim Codigo_Firma As String

            'Coloca a situação da firma no label
            If form.cbFirmas.SelectedValue = 0 Then
                ' Value 0 without UsuarioQuavetixApp matches rows with no firm, because the
                ' fragment yields 'f.codfirma ISNULL'.
                Codigo_Firma = "ISNULL"
            Else
                ' CLng forces the value to a number before it goes into the SQL text. Value 42
                ' gives '= 42', so builders produce 'f.codfirma = 42' and vDados receives
                ' 'codfirma = 42'.
                Codigo_Firma = "= " & CLng(form.cbFirmas.SelectedValue)
                Dim situacao As Object = vDados("situacao", "firmas", "codfirma " + Codigo_Firma)
                ' A missing or non-numeric situation becomes 0, which the range check below skips.
                If Not IsNumeric(situacao) Then situacao = 0

                ' Indexed by the situacao number; entry 0 is empty and is never shown.
                Dim situacoes() As String = {
                    "",
                    "Terceira",
                    "Credenciada",
                    "Pagamento no Balcão",
                    "Assessoria",
                    "Pontual",
                    "Faturamento"
                }

                ' Only 1 to 6 update the label. For example, 3 shows 'Situação: Pagamento no
                ' Balcão', while 0 or 7 and above leave the label text as it was.
                If situacao > 0 AndAlso situacao < situacoes.Length Then
                    form.lblSituacao.Text = "Situação: " + situacoes(situacao)
                End If

                ' Looks up vencpcmso among active esoc_s1020 rows of this firm, sorted ascending
                ' so the earliest date comes first.
                Dim vencimento As Object = vDados(
                    "vencpcmso",
                    "esoc_s1020",
                    $"ativo AND vencpcmso NOTNULL AND codfirma {Codigo_Firma} ORDER BY vencpcmso"
                )

                ' Nothing means no matching date, so the warning labels are left alone. This
                ' method only makes them visible and never hides them.
                If Not IsNothing(vencimento) Then
                    ' DateValue(Now) drops the time part, so a date equal to today does not
                    ' trigger the warning; only dates strictly before today do.
                    If vencimento < DateValue(Now) Then
                        form.Label2.Visible = True
                        form.Label3.Visible = True
                    End If
                End If

            End If

            ' Call order only sets insertion order: the final OrderBy sorts by Funcionario, and
            ' since OrderBy is stable, rows with equal names keep this event order. A builder adds
            ' nothing if no radio button is checked.
            MontaGridS2210(Codigo_Firma, selecionado)
            MontaGridS2220(Codigo_Firma, selecionado)
            MontaGridS2221(Codigo_Firma, selecionado)
            MontaGridS2240(Codigo_Firma, selecionado)
            MontaGridS3000(Codigo_Firma, selecionado)

            ' Binds a sorted copy made by ToList, not ItensGrid itself, so later changes to
            ' ItensGrid do not reach the grid until MontaGrid runs again.
            form.DGV1.DataSource = ItensGrid.OrderBy(Function(x) x.Funcionario).ToList()
        End Sub

        ''' <summary>
        ''' Appends S-2210 rows for the firm from esocial_s2210, joining employee then patient to
        ''' get the name, with status columns taken from each event's latest envelope row.
        ''' </summary>
        Private Sub MontaGridS2210(Codigo_Firma As String, Selecionado As Boolean)
            Dim str As String

            ' Processing tab: the event's latest envelope row (highest codigo per s2210_id) has
            ' codstatus 101, while its parent envelope's processamento_codstatus is not 301.
            Dim str_processamento As String = "SELECT e.id, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.dtacid AS data
FROM esocial.esocial_s2210 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2210 env ON env.s2210_id = e.id
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2210 GROUP BY s2210_id)
AND env.codstatus = 101 AND en.processamento_codstatus <> 301 AND f.codfirma " & Codigo_Firma

            ' Sent tab: the latest envelope row has codstatus from 200 to 299, regardless of the
            ' parent envelope's processing status.
            Dim str_enviados As String = "SELECT e.id, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.dtacid AS data
FROM esocial.esocial_s2210 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2210 env ON env.s2210_id = e.id
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2210 GROUP BY s2210_id)
AND env.codstatus BETWEEN 200 AND 299 AND f.codfirma " & Codigo_Firma

            ' Select Case True takes the first checked radio button; with none checked, the method
            ' exits and adds no rows.
            Select Case True
                Case form.rbPendentes.Checked
                    Dim joinPronto As String = ""
                    Dim filtroPronto As String = ""
                    ' With UsuarioQuavetixApp set, pending events are kept only if a pronto_envio
                    ' row marks them ready. A missing row counts as FALSE through COALESCE, which
                    ' hides the event.
                    If UsuarioQuavetixApp Then
                        ' The leading vbCrLf puts the join on its own line, because the text it
                        ' follows ends right after the previous join condition with no space.
                        joinPronto = vbCrLf & "LEFT JOIN esocial.esocial_s2210_pronto_envio pe ON e.id = pe.s2210_id"
                        filtroPronto = " AND COALESCE(pe.pronto, FALSE)"
                    End If
                    ' Pending is a UNION ALL of two groups. The first is events with no envelope
                    ' at all, shown as 'Não enviado.' with dtpro set to the earliest timestamp so
                    ' both branches return the same columns. The second is events whose latest
                    ' envelope has parent status 301, or a codstatus outside 200–299 other than
                    ' 101. In SQL, NOT binds tighter than AND, so that test reads 301 OR (outside
                    ' 200–299 AND not 101).
                    str = "SELECT e.id, p.nome, 'Não enviado.' AS sts, '' AS dsc, 
'1/1/0001 00:00:00'::TIMESTAMP AS dtpro, f.codpaci AS codpaciente, e.dtacid AS data
FROM esocial.esocial_s2210 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2210 env ON env.s2210_id = e.id" & joinPronto & "
WHERE env.s2210_id ISNULL AND f.codfirma " & Codigo_Firma & filtroPronto & "

UNION ALL

SELECT e.id, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.dtacid AS data
FROM esocial.esocial_s2210 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2210 env ON env.s2210_id = e.id
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope" & joinPronto & "
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2210 GROUP BY s2210_id)
AND (en.processamento_codstatus = 301 OR NOT env.codstatus BETWEEN 200 AND 299 AND env.codstatus <> 101)
AND f.codfirma " & Codigo_Firma & filtroPronto
                Case form.rbProcessamento.Checked
                    str = str_processamento
                Case form.rbEnviados.Checked
                    str = str_enviados
                Case Else
                    Exit Sub
            End Select
            ' Using disposes the reader and then the command, even if a read throws midway through
            ' the loop.
            Using cmd As New PgSqlCommand(str, conn)
                Using dr As PgSqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' Every row gets Evento and EventoDisplay 2210 and the tab's selection
                        ' default. Observacao is trimmed of the line feed the query places after
                        ' the receipt number.
                        ItensGrid.Add(New ItemGrid With {
                            .Codigo = dr("id"),
                            .Evento = 2210,
                            .EventoDisplay = 2210,
                            .Funcionario = dr("nome"),
                            .Status = dr("sts"),
                            .Observacao = dr("dsc").ToString.Trim(trimPulo),
                            .DataProcessamento = dr("dtpro"),
                            .CodigoPaciente = dr("codpaciente"),
                            .Selecionado = Selecionado,
                            .DataEvento = dr("data")
                        })
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Same pattern as the S-2210 builder, but reads ASOs from public.asos keyed by codaso. It
        ''' takes the patient straight from the ASO and filters on a.codfirma.
        ''' </summary>
        Private Sub MontaGridS2220(Codigo_Firma As String, Selecionado As Boolean)
            Dim str As String

            ' Here the latest envelope is the highest esocial_envelope_s2220 codigo per codaso.
            Dim str_processamento As String = "SELECT a.codaso, p.nome, e.dscstatus AS sts, 
CASE WHEN e.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || e.nrrecibo || chr(10) END || 
e.ocorrencias AS dsc, env.processamento_datahora AS dtpro, a.codpaciente,
a.data
FROM public.asos a
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
AND e.codstatus = 101 AND env.processamento_codstatus <> 301 AND a.codfirma " & Codigo_Firma

            ' Sent tab: the latest envelope row per codaso has codstatus from 200 to 299.
            Dim str_enviados As String = "SELECT a.codaso, p.nome, e.dscstatus AS sts, 
CASE WHEN e.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || e.nrrecibo || chr(10) END || 
e.ocorrencias AS dsc, env.processamento_datahora AS dtpro, a.codpaciente,
a.data
FROM public.asos a
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
AND e.codstatus BETWEEN 200 AND 299 AND a.codfirma " & Codigo_Firma

            Select Case True
                Case form.rbPendentes.Checked
                    Dim joinPronto As String = ""
                    Dim filtroPronto As String = ""
                    If UsuarioQuavetixApp Then
                        ' Joined on codaso, the same key this event's envelope table uses.
                        joinPronto = vbCrLf & "LEFT JOIN esocial.esocial_s2220_pronto_envio pe ON a.codaso = pe.codaso"
                        filtroPronto = " AND COALESCE(pe.pronto, FALSE)"
                    End If
                    ' Both pending branches require a.finalizado NOTNULL, so unfinished ASOs never
                    ' appear as pending; the processing and sent queries have no such condition.
                    str = "SELECT a.codaso, p.nome, 'Não enviado.' AS sts, '' AS dsc, 
'1/1/0001 00:00:00'::TIMESTAMP AS dtpro, a.codpaciente, a.data
FROM public.asos a
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso" & joinPronto & "
WHERE a.codfirma " & Codigo_Firma & " AND e.codaso ISNULL AND a.finalizado NOTNULL" & filtroPronto & "

UNION ALL

SELECT a.codaso, p.nome, e.dscstatus AS sts, 
CASE WHEN e.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || e.nrrecibo || chr(10) END || 
e.ocorrencias AS dsc, env.processamento_datahora AS dtpro, a.codpaciente,
a.data
FROM public.asos a
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso" & joinPronto & "
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
AND a.codfirma " & Codigo_Firma & " AND (env.processamento_codstatus = 301 OR NOT e.codstatus BETWEEN 200 AND 299 AND e.codstatus <> 101) AND a.finalizado NOTNULL" & filtroPronto
                Case form.rbProcessamento.Checked
                    str = str_processamento
                Case form.rbEnviados.Checked
                    str = str_enviados
                Case Else
                    Exit Sub
            End Select
            Using cmd As New PgSqlCommand(str, conn)
                Using dr As PgSqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' Codigo takes the ASO code, so for S-2220 rows it identifies an ASO
                        ' rather than an esocial table row.
                        ItensGrid.Add(New ItemGrid With {
                            .Codigo = dr("codaso"),
                            .Evento = 2220,
                            .EventoDisplay = 2220,
                            .Funcionario = dr("nome"),
                            .Status = dr("sts"),
                            .Observacao = dr("dsc").ToString.Trim(trimPulo),
                            .DataProcessamento = dr("dtpro"),
                            .CodigoPaciente = dr("codpaciente"),
                            .Selecionado = Selecionado,
                            .DataEvento = dr("data")
                        })
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' S-2221 version of the S-2210 builder: it uses the s2221 tables, and the event date comes
        ''' from dtexame.
        ''' </summary>
        Private Sub MontaGridS2221(Codigo_Firma As String, Selecionado As Boolean)
            Dim str As String

            Dim str_processamento As String = "SELECT e.id, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.dtexame AS data
FROM esocial.esocial_s2221 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2221 env ON env.s2221_id = e.id
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2221 GROUP BY s2221_id)
AND env.codstatus = 101 AND en.processamento_codstatus <> 301 AND f.codfirma " & Codigo_Firma

            ' Sent tab: the latest envelope row per s2221_id has codstatus from 200 to 299.
            Dim str_enviados As String = "SELECT e.id, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.dtexame AS data
FROM esocial.esocial_s2221 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2221 env ON env.s2221_id = e.id
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2221 GROUP BY s2221_id)
AND env.codstatus BETWEEN 200 AND 299 AND f.codfirma " & Codigo_Firma

            Select Case True
                Case form.rbPendentes.Checked
                    Dim joinPronto As String = ""
                    Dim filtroPronto As String = ""
                    If UsuarioQuavetixApp Then
                        joinPronto = vbCrLf & "LEFT JOIN esocial.esocial_s2221_pronto_envio pe ON e.id = pe.s2221_id"
                        filtroPronto = " AND COALESCE(pe.pronto, FALSE)"
                    End If
                    ' Same two-branch pending query as S-2210: either no envelope yet, or a latest
                    ' envelope with parent status 301 or a codstatus outside 200–299 other than
                    ' 101.
                    str = "SELECT e.id, p.nome, 'Não enviado.' AS sts, '' AS dsc, 
'1/1/0001 00:00:00'::TIMESTAMP AS dtpro, f.codpaci AS codpaciente, e.dtexame AS data
FROM esocial.esocial_s2221 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2221 env ON env.s2221_id = e.id" & joinPronto & "
WHERE env.s2221_id ISNULL AND f.codfirma " & Codigo_Firma & filtroPronto & "

UNION ALL

SELECT e.id, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.dtexame AS data
FROM esocial.esocial_s2221 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2221 env ON env.s2221_id = e.id
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope" & joinPronto & "
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2221 GROUP BY s2221_id)
AND (en.processamento_codstatus = 301 OR NOT env.codstatus BETWEEN 200 AND 299 AND env.codstatus <> 101) AND f.codfirma " & Codigo_Firma & filtroPronto
                Case form.rbProcessamento.Checked
                    str = str_processamento
                Case form.rbEnviados.Checked
                    str = str_enviados
                Case Else
                    Exit Sub
            End Select
            Using cmd As New PgSqlCommand(str, conn)
                Using dr As PgSqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' Evento 2221 tells these rows apart from other event types whose Codigo
                        ' values come from other tables and may coincide.
                        ItensGrid.Add(New ItemGrid With {
                            .Codigo = dr("id"),
                            .Evento = 2221,
                            .EventoDisplay = 2221,
                            .Funcionario = dr("nome"),
                            .Status = dr("sts"),
                            .Observacao = dr("dsc").ToString.Trim(trimPulo),
                            .DataProcessamento = dr("dtpro"),
                            .CodigoPaciente = dr("codpaciente"),
                            .Selecionado = Selecionado,
                            .DataEvento = dr("data")
                        })
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' S-2240 builder: events live in esocial_s2240 keyed by codigo, employees are joined
        ''' through e.codfuncionario, and the event date is infoexprisco_dtinicondicao.
        ''' </summary>
        Private Sub MontaGridS2240(codigo_Firma As String, selecionado As Boolean)
            Dim str As String

            Dim str_processamento As String = "SELECT e.codigo, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND env.codstatus = 101 AND en.processamento_codstatus <> 301 AND f.codfirma " & codigo_Firma

            ' The latest envelope is the highest codigo per codigo_esocial_s2240.
            Dim str_enviados As String = "SELECT e.codigo, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND env.codstatus BETWEEN 200 AND 299 AND f.codfirma " & codigo_Firma


            Select Case True
                Case form.rbPendentes.Checked
                    Dim joinPronto As String = ""
                    Dim filtroPronto As String = ""
                    If UsuarioQuavetixApp Then
                        ' The ready flag is matched by codigo_esocial_s2240, the same key the
                        ' envelope table uses.
                        joinPronto = vbCrLf & "LEFT JOIN esocial.esocial_s2240_pronto_envio pe ON e.codigo = pe.codigo_esocial_s2240"
                        filtroPronto = " AND COALESCE(pe.pronto, FALSE)"
                    End If
                    ' Same two-branch pending query as the other builders: either no envelope yet,
                    ' or a latest envelope with parent status 301 or a codstatus outside 200–299
                    ' other than 101.
                    str = "SELECT e.codigo, p.nome, 'Não enviado.' AS sts, '' AS dsc, 
'1/1/0001 00:00:00'::TIMESTAMP AS dtpro, f.codpaci AS codpaciente, e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo" & joinPronto & "
WHERE env.codigo_esocial_s2240 ISNULL AND f.codfirma " & codigo_Firma & filtroPronto & "

UNION ALL

SELECT e.codigo, p.nome, env.dscstatus AS sts, 
CASE WHEN env.nrrecibo = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || 
env.ocorrencias AS dsc, en.processamento_datahora AS dtpro, f.codpaci AS codpaciente,
e.infoexprisco_dtinicondicao AS data
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo" & joinPronto & "
LEFT JOIN esocial.esocial_envelope en ON en.codigo = env.codigo_envelope
WHERE env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND (en.processamento_codstatus = 301 OR NOT env.codstatus BETWEEN 200 AND 299 AND env.codstatus <> 101) AND f.codfirma " & codigo_Firma & filtroPronto
                Case form.rbProcessamento.Checked
                    str = str_processamento
                Case form.rbEnviados.Checked
                    str = str_enviados
                Case Else
                    Exit Sub
            End Select
            Using cmd As New PgSqlCommand(str, conn)
                Using dr As PgSqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ItensGrid.Add(New ItemGrid With {
                                      .Codigo = dr("codigo"),
                                      .Evento = 2240,
                                      .EventoDisplay = 2240,
                                      .Funcionario = dr("nome"),
                                      .Status = dr("sts"),
                                      .Observacao = dr("dsc").ToString.Trim(trimPulo),
                                      .DataProcessamento = dr("dtpro"),
                                      .CodigoPaciente = dr("codpaciente"),
                                      .Selecionado = selecionado,
                                      .DataEvento = dr("data")
                                      })
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' S-3000 builder. One query covers S-3000 events linked to ASOs (s3000_s2220) and to
        ''' S-2240 events (s3000_s2240), and labels each branch with the linked event number.
        ''' COALESCE lets S-3000 events with no envelope still show 'Não enviado.' and the earliest
        ''' timestamp.
        ''' </summary>
        Private Sub MontaGridS3000(codigo_Firma As String, selecionado As Boolean)
            Dim str As String

            Dim where_envelope_status As String

            ' Each tab's text opens one parenthesis, which the query closes after the
            ' latest-envelope filter; the query text itself opens one more after 'AND ('.
            Select Case True
                Case form.rbPendentes.Checked
                    ' Pending: either no envelope link at all, or a parenthesised test on parent
                    ' status 301 or event status above 299. The query then continues that test
                    ' with the latest-envelope condition.
                    where_envelope_status = "envl.codigo_envelope_eventos ISNULL OR " &
                        "(evp.processamento_codstatus = 301 OR env.codstatus > 299"

                Case form.rbProcessamento.Checked
                    ' Processing: codstatus 101 and parent status not 301, followed by AND and the
                    ' latest-envelope condition.
                    where_envelope_status = "(evp.processamento_codstatus <> 301 AND env.codstatus = 101"

                Case form.rbEnviados.Checked
                    ' Sent: codstatus 200–299, combined with the latest-envelope condition.
                    where_envelope_status = "(env.codstatus BETWEEN 200 AND 299"

                Case Else
                    Exit Sub

            End Select

            ' The plain JOIN on the link table keeps only S-3000 events tied to an ASO or an
            ' S-2240 event, and the firm filter goes through a.codfirma or fun.codfirma. The
            ' latest-envelope subquery groups by the linked codaso or codigo_esocial_s2240, so it
            ' takes the newest S-3000 envelope per underlying event.
            str = "SELECT
  e.codigo,
  2220 AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(evp.processamento_datahora, '1/1/0001 00:00:00'::TIMESTAMP) AS dtpro, p.codpaci AS codpaciente
FROM esocial.s3000 e
JOIN esocial.s3000_s2220 l ON l.codigo_s3000 = e.codigo
LEFT JOIN public.asos a ON a.codaso = l.codaso
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_eventos_s3000 envl ON envl.codigo_s3000 = e.codigo
LEFT JOIN esocial.esocial_envelope_eventos env ON env.codigo = envl.codigo_envelope_eventos
LEFT JOIN esocial.esocial_envelope evp ON evp.codigo = env.codigo_envelope
WHERE a.codfirma " + codigo_Firma + " AND (" + where_envelope_status + "
AND env.codigo IN 
(SELECT MAX(codigo_envelope_eventos) FROM esocial.esocial_envelope_eventos_s3000 e
LEFT JOIN esocial.s3000_s2220 l ON l.codigo_s3000 = e.codigo_s3000 GROUP BY l.codaso)))

UNION ALL

SELECT
  e.codigo,
  2240 AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(evp.processamento_datahora, '1/1/0001 00:00:00'::TIMESTAMP) AS dtpro, p.codpaci AS codpaciente
FROM esocial.s3000 e
JOIN esocial.s3000_s2240 l ON l.codigo_s3000 = e.codigo
LEFT JOIN esocial.esocial_s2240 es ON es.codigo = l.codigo_esocial_s2240
LEFT JOIN public.funcionarios fun ON fun.codfuncionario = es.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = fun.codpaci
LEFT JOIN esocial.esocial_envelope_eventos_s3000 envl ON envl.codigo_s3000 = e.codigo
LEFT JOIN esocial.esocial_envelope_eventos env ON env.codigo = envl.codigo_envelope_eventos
LEFT JOIN esocial.esocial_envelope evp ON evp.codigo = env.codigo_envelope
WHERE fun.codfirma " + codigo_Firma + " AND (" + where_envelope_status + "
AND env.codigo IN 
(SELECT MAX(codigo_envelope_eventos) FROM esocial.esocial_envelope_eventos_s3000 e
LEFT JOIN esocial.s3000_s2240 l ON l.codigo_s3000 = e.codigo_s3000 GROUP BY l.codigo_esocial_s2240)))"

            Using cmd As New PgSqlCommand(str, conn)
                Using dr As PgSqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' Evento is 3000 for every row, while EventoDisplay joins it with the
                        ' query's evento column, e.g. '3000 - 2240'. DataEvento is not set because
                        ' this query returns no date column.
                        ItensGrid.Add(New ItemGrid With {
                                    .Codigo = dr("codigo"),
                                    .Evento = 3000,
                                    .EventoDisplay = "3000 - " & dr("evento"),
                                    .Funcionario = dr("nome"),
                                    .Status = dr("sts"),
                                    .Observacao = dr("dsc").ToString.Trim(trimPulo),
                                    .DataProcessamento = dr("dtpro"),
                                    .CodigoPaciente = dr("codpaciente"),
                                    .Selecionado = selecionado
                                    })
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Loads eventos_avulsos events (S-2210, S-2220, S-2240) of people whose codoperador equals
        ''' CodigoUsuario, rather than a firm's events. MontaGrid calls it after clearing the list
        ''' and returns right afterwards.
        ''' </summary>
        Private Sub MontaGridAvulsos()
            Dim selecionado As Boolean = form.rbPendentes.Checked


            Dim where_envelope_status As String = ""

            ' Each tab's fragment opens parentheses that the query text closes after its
            ' latest-envelope filter.
            Select Case True
                Case form.rbPendentes.Checked
                    ' Pending: either no envelope row, or a latest envelope with parent status 301
                    ' or a codstatus outside 200–299 other than 101. The fragment leaves two
                    ' parentheses open for the query to close.
                    where_envelope_status = "env.codigo ISNULL OR ((envelope.processamento_codstatus = 301 OR NOT env.codstatus BETWEEN 200 AND 299 AND env.codstatus <> 101)"

                Case form.rbProcessamento.Checked
                    where_envelope_status = "(envelope.processamento_codstatus <> 301 AND env.codstatus = 101"

                Case form.rbEnviados.Checked
                    where_envelope_status = "(env.codstatus BETWEEN 200 AND 299"

            End Select

            ' All three UNION ALL branches return the same columns (codigo_evento, evento, nome,
            ' sts, dsc, dtpro, codigo_pessoa, dt), so the outer SELECT can order the whole result
            ' by name, then event number, then event date.
            Dim str As String = "SELECT * FROM (
SELECT 
  e.id AS codigo_evento,
  2210 AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora, '1/1/0001 00:00:00'::TIMESTAMP) AS dtpro,
  e.codigo_pessoa,
  e.dtacid AS dt
FROM eventos_avulsos.s2210 e
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2210_avulso env ON env.cods2210 = e.id
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE p.codoperador = " & CodigoUsuario & " AND (" & where_envelope_status & " AND
env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2210_avulso GROUP BY cods2210)))

UNION ALL

SELECT 
  e.codigo AS codigo_evento,
  2220 AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora, '1/1/0001 00:00:00'::TIMESTAMP) AS dtpro,
  e.codigo_pessoa,
  e.dtaso AS dt
FROM eventos_avulsos.s2220 e
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2220_avulso env ON env.cods2220 = e.codigo
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE p.codoperador = " & CodigoUsuario & " AND (" & where_envelope_status & " AND
env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220_avulso GROUP BY cods2220)))

UNION ALL

SELECT 
  e.codigo AS codigo_evento,
  2240 AS evento,
  p.nome,
  COALESCE(env.dscstatus, 'Não enviado.') AS sts,
  CASE WHEN COALESCE(env.nrrecibo, '') = '' THEN '' ELSE 'Nr. Recibo: ' || env.nrrecibo || chr(10) END || COALESCE(env.ocorrencias, '') AS dsc,
  COALESCE(envelope.processamento_datahora, '1/1/0001 00:00:00'::TIMESTAMP) AS dtpro,
  e.codigo_pessoa,
  e.dtinicondicao AS dt
FROM eventos_avulsos.s2240 e
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = e.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2240_avulso env ON env.cods2240 = e.codigo
LEFT JOIN esocial.esocial_envelope envelope ON envelope.codigo = env.codigo_envelope
WHERE p.codoperador = " & CodigoUsuario & " AND (" & where_envelope_status & " AND
env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240_avulso GROUP BY cods2240)))
) tab ORDER BY nome, evento, dt"

            Using cmd As New PgSqlCommand(str, conn)
                Using dr As PgSqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' Evento comes from the query's literal column, and CodigoPaciente holds
                        ' codigo_pessoa from eventos_avulsos.pessoas rather than a patient code.
                        ' DataEvento is left unset.
                        ItensGrid.Add(New ItemGrid With {
                                    .Codigo = dr("codigo_evento"),
                                    .Evento = dr("evento"),
                                    .EventoDisplay = dr("evento"),
                                    .Funcionario = dr("nome"),
                                    .Status = dr("sts"),
                                    .Observacao = dr("dsc").ToString.Trim(trimPulo),
                                    .DataProcessamento = dr("dtpro"),
                                    .CodigoPaciente = dr("codigo_pessoa"),
                                    .Selecionado = selecionado
                                    })
                    End While
                End Using
            End Using

            ' Binds ItensGrid itself and keeps the SQL order, which is why MontaGrid sets
            ' DataSource to Nothing before clearing the list on the next rebuild.
            form.DGV1.DataSource = ItensGrid
        End Sub

    End Class
End Namespace
