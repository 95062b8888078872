' Records outgoing eSocial S-2220 and S-2240 notification emails as rows in public.envioemail, one
' row per recipient (the company, the patient, or both), and links each row to its source record
' in a per-event table. Parcial works from an in-memory XML document and a source record code.
' Completo loads a stored envelope by its ID and can add the receipt number and the return XML.
' Both read names, addresses and send flags with one query and drop any recipient whose address
' fails Biblioteca.VerificaEmailValido. Every insert is followed by EmailLigacao, so each recorded
' email gets one link row.
Imports Devart.Data.PostgreSql

Public Class EnviaEmail

    ''' <summary>
    ''' Nothing happens unless XmlParcial is True. codigo is the ASO code for 2220 and the
    ''' esocial_s2240 record code for 2240; the same value is later written to the link table.
    ''' doc.OuterXml is stored as evento_xml for every recipient.
    ''' </summary>
    Public Shared Sub Parcial(ByVal XmlParcial As Boolean, ByVal NrEvento As Short, ByVal codigo As Integer, ByVal doc As Xml.XmlDocument)
        If XmlParcial Then
            Dim sql As String
            Dim NomePaciente As String = ""
            Dim EmailPaciente As String = ""
            Dim CPF As String = ""
            Dim Firma As String = ""
            Dim EmailEmpresa As String = ""
            Dim empresa As Boolean = False
            Dim funcionario As Boolean = False
            If NrEvento = 2220 Then
                ' The company flag falls back to FALSE through COALESCE. The employee flag comes
                ' from the company, or, when the ASO has no company, from the EnviaEMailParticular
                ' parameter cast to boolean.
                sql = "SELECT p.nome, p.email, p.cic, f.nome as firma, f.emailesocial as emailfirma, 
COALESCE(f.enviareventoempresa, FALSE) AS enviareventoempresa, 
CASE WHEN a.codfirma ISNULL THEN 
(SELECT valor::BOOLEAN FROM esocial.esocial_parametros WHERE parametro = 'EnviaEMailParticular') 
ELSE f.enviareventofuncionario END AS enviareventofuncionario
FROM public.asos a
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN public.firmas	f ON f.codfirma = a.codfirma
WHERE a.codaso = " & codigo
            ElseIf NrEvento = 2240 Then
                ' For 2240 the employee is found through the esocial_s2240 row whose codigo
                ' matches. The patient, company and flag rules are the same as for 2220.
                sql = "SELECT p.nome, p.email, p.cic, f.nome as firma, f.emailesocial as emailfirma, 
COALESCE(f.enviareventoempresa, FALSE) AS enviareventoempresa, 
CASE WHEN a.codfirma ISNULL THEN 
(SELECT valor::BOOLEAN FROM esocial.esocial_parametros WHERE parametro = 'EnviaEMailParticular') 
ELSE f.enviareventofuncionario END AS enviareventofuncionario
FROM public.funcionarios a
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaci
LEFT JOIN public.firmas	f ON f.codfirma = a.codfirma
WHERE a.codfuncionario = (SELECT codfuncionario FROM esocial.esocial_s2240 WHERE codigo = " & codigo & ")"
            Else
                ' Any other event number stops here, before any query or insert.
                MsgBox("Envio do evento " & NrEvento & " por email, não foi configurado.")
                Exit Sub
            End If
            ' Only the first row is read. If there is no row, the strings stay empty and both
            ' flags stay False, so no email row is written further down.
            Using rdP As PgSqlDataReader = Database.AbreReader(sql, Database.Conn)
                If rdP.Read Then
                    NomePaciente = Trim(rdP("nome"))
                    EmailPaciente = Trim(rdP("email"))
                    CPF = Trim(rdP("cic"))
                    Firma = Trim(rdP("firma").ToString)
                    EmailEmpresa = Trim(rdP("emailfirma").ToString)
                    empresa = CBool(rdP("enviareventoempresa"))
                    funcionario = CBool(rdP("enviareventofuncionario"))
                End If
            End Using
            ' A failed check turns off only that recipient. The other recipient may still get a
            ' row.
            If Not Biblioteca.VerificaEmailValido(EmailEmpresa) Then
                empresa = False
            End If
            If Not Biblioteca.VerificaEmailValido(EmailPaciente) Then
                funcionario = False
            End If
            Dim Assunto As String = "Quavetix eSocial Evento S-{0} {1}"
            ' For event 2220 this gives "Quavetix eSocial Evento S-2220 " followed by the patient
            ' name.
            Assunto = String.Format(Assunto, NrEvento, NomePaciente)
            ' Example: for event 2240 the body has three lines: "Nome: " plus the patient name,
            ' "CPF: " plus the cic value, and "Evento: S-2240".
            Dim Mensagem As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}"
            Mensagem = String.Format(Mensagem, NomePaciente, CPF, NrEvento)
            ' The company and employee checks are independent. When both pass, two envioemail rows
            ' share the same subject, body and XML, and each gets its own link row.
            If empresa Then
                ' The new row's key is taken from fazseq('envioemail') through Database.vDados
                ' before the insert. The same key goes to EmailLigacao so the link row points at
                ' this email.
                Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
                Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, nrevento, evento_xml)
VALUES (" & newCod & ", '" & Firma.EscapaSql & "', '" & EmailEmpresa.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Mensagem.EscapaSql & "', '', " & NrEvento & ", '" & doc.OuterXml.EscapaSql & "');")
                EmailLigacao(NrEvento, codigo, newCod)
            End If
            ' The employee row is addressed with the patient's name and email.
            If funcionario Then
                Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
                Database.Executa("
INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, nrevento, evento_xml)
VALUES (" & newCod & ", '" & NomePaciente.EscapaSql & "', '" & EmailPaciente.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Mensagem.EscapaSql & "', '', " & NrEvento & ", '" & doc.OuterXml.EscapaSql & "');")
                EmailLigacao(NrEvento, codigo, newCod)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the transmitted envelope by ID in the event's envelope table, with single quotes in
    ''' the ID doubled. It exits without effect when no envelope matches. Each recipient has
    ''' separate flags for the event and for the receipt. These decide whether the body carries the
    ''' receipt number and which XML columns are filled.
    ''' </summary>
    Public Shared Sub Completo(ByVal ID As String, ByVal NrEvento As Short)
        Dim NomePaciente As String = ""
        Dim EmailPaciente As String = ""
        Dim CPF As String = ""
        Dim Firma As String = ""
        Dim EmailEmpresa As String = ""
        Dim empresa As Boolean = False
        Dim funcionario As Boolean = False
        Dim empresarecibo As Boolean = False
        Dim funcionariorecibo As Boolean = False
        Dim codigo As Integer = 0
        Dim Nrrecibo As String = ""
        Dim EvXml As String = ""
        Dim RevXml As String = ""
        Dim sql As String
        ' For 2220 the envelope leads to the ASO, then to the patient and the company. codigo is
        ' the ASO code.
        If NrEvento = 2220 Then
            sql = "SELECT p.nome, p.email, p.cic, f.nome as firma, f.emailesocial as emailfirma, 
f.enviareventoempresa, f.enviareventofuncionario,
f.enviarreciboempresa, f.enviarrecibofuncionario, 
e.codaso as codigo, e.nrrecibo, e.evento_xml, e.retornoevento_xml
FROM esocial.esocial_envelope_s2220 e
LEFT JOIN public.asos a ON a.codaso = e.codaso
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN public.firmas	f ON f.codfirma = a.codfirma
WHERE e.id = '" & Replace(ID, "'", "''") & "'"
        ElseIf NrEvento = 2240 Then
            ' For 2240 the chain is envelope, esocial_s2240 record, funcionarios, then patient and
            ' company. codigo is the esocial_s2240 code, the same kind of value Parcial receives
            ' for this event.
            sql = "SELECT p.nome, p.email, p.cic, f.nome as firma, f.emailesocial as emailfirma, 
f.enviareventoempresa, f.enviareventofuncionario,
f.enviarreciboempresa, f.enviarrecibofuncionario, 
e.codigo_esocial_s2240 as codigo, e.nrrecibo, e.evento_xml, e.retornoevento_xml
FROM esocial.esocial_envelope_s2240 e
LEFT JOIN esocial.esocial_s2240 es ON es.codigo = e.codigo_esocial_s2240
LEFT JOIN public.funcionarios fu ON fu.codfuncionario = es.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = fu.codpaci
LEFT JOIN public.firmas	f ON f.codfirma = fu.codfirma
WHERE e.id = '" & Replace(ID, "'", "''") & "'"
        Else
            MsgBox("Envio do evento " & NrEvento & " por email, não foi configurado.")
            Exit Sub
        End If
        Using rdP As PgSqlDataReader = Database.AbreReader(sql, Database.Conn)
            If rdP.Read Then
                NomePaciente = Trim(rdP("nome"))
                EmailPaciente = Trim(rdP("email"))
                CPF = Trim(rdP("cic"))
                ' With no company (LEFT JOIN) its columns are null: the names become empty strings
                ' and the flags False.
                Firma = Trim(rdP("firma").ToString)
                EmailEmpresa = Trim(rdP("emailfirma").ToString)
                empresa = CBool(DBNullToNothing(rdP("enviareventoempresa")))
                funcionario = CBool(DBNullToNothing(rdP("enviareventofuncionario")))
                empresarecibo = CBool(DBNullToNothing(rdP("enviarreciboempresa")))
                funcionariorecibo = CBool(DBNullToNothing(rdP("enviarrecibofuncionario")))
                ' codigo is used only for the link row written by EmailLigacao.
                codigo = CInt(rdP("codigo"))
                Nrrecibo = Trim(rdP("nrrecibo"))
                EvXml = CStr(rdP("evento_xml"))
                RevXml = CStr(rdP("retornoevento_xml"))
            Else
                ' No matching envelope means no email rows and no link rows.
                Exit Sub
            End If
        End Using
        ' A failed company address clears both company flags, so the company gets neither the
        ' event email nor the receipt email.
        If Not Biblioteca.VerificaEmailValido(EmailEmpresa) Then
            empresa = False
            empresarecibo = False
        End If
        If Not Biblioteca.VerificaEmailValido(EmailPaciente) Then
            funcionario = False
            funcionariorecibo = False
        End If
        ' Subject example: for 2240 it reads "Quavetix eSocial Evento S-2240 " followed by the
        ' patient name.
        Dim Assunto As String = "Quavetix eSocial Evento S-{0} {1}"
        Assunto = String.Format(Assunto, NrEvento, NomePaciente)
        ' These branches give the company at most one row. With both flags set, the body has the
        ' Recibo line and both XML columns are filled. With only the event flag set, there is no
        ' receipt line and only evento_xml is filled. With only the receipt flag set, the Recibo
        ' line is present and only retornoevento_xml is filled.
        If empresa AndAlso empresarecibo Then
            Dim Msg As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}" & vbNewLine &
                "Recibo: {3}"
            Msg = String.Format(Msg, NomePaciente, CPF, NrEvento, Nrrecibo)
            Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
            Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, 
nrevento, evento_xml, retornoevento_xml)
VALUES (" & newCod & ", '" & Firma.EscapaSql & "', '" & EmailEmpresa.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Msg.EscapaSql & "', '', " & NrEvento & ", '" & EvXml.EscapaSql & "', '" & RevXml.EscapaSql & "');")
            EmailLigacao(NrEvento, codigo, newCod)
        ElseIf empresa Then
            Dim Msg As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}"
            Msg = String.Format(Msg, NomePaciente, CPF, NrEvento)
            Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
            Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, 
nrevento, evento_xml)
VALUES (" & newCod & ", '" & Firma.EscapaSql & "', '" & EmailEmpresa.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Msg.EscapaSql & "', '', " & NrEvento & ", '" & EvXml.EscapaSql & "');")
            EmailLigacao(NrEvento, codigo, newCod)
        ElseIf empresarecibo Then
            Dim Msg As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}" & vbNewLine &
                "Recibo: {3}"
            Msg = String.Format(Msg, NomePaciente, CPF, NrEvento, Nrrecibo)
            Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
            Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, 
nrevento, retornoevento_xml)
VALUES (" & newCod & ", '" & Firma.EscapaSql & "', '" & EmailEmpresa.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Msg.EscapaSql & "', '', " & NrEvento & ", '" & RevXml.EscapaSql & "');")
            EmailLigacao(NrEvento, codigo, newCod)
        End If

        ' The employee branches mirror the company ones but use the patient's name and address.
        ' They run whatever the company branches did.
        If funcionario AndAlso funcionariorecibo Then
            Dim Msg As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}" & vbNewLine &
                "Recibo: {3}"
            Msg = String.Format(Msg, NomePaciente, CPF, NrEvento, Nrrecibo)
            Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
            Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, 
nrevento, evento_xml, retornoevento_xml)
VALUES (" & newCod & ", '" & NomePaciente.EscapaSql & "', '" & EmailPaciente.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Msg.EscapaSql & "', '', " & NrEvento & ", '" & EvXml.EscapaSql & "', '" & RevXml.EscapaSql & "');")
            EmailLigacao(NrEvento, codigo, newCod)
        ElseIf funcionario Then
            Dim Msg As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}"
            Msg = String.Format(Msg, NomePaciente, CPF, NrEvento)
            Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
            Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, 
nrevento, evento_xml)
VALUES (" & newCod & ", '" & NomePaciente.EscapaSql & "', '" & EmailPaciente.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Msg.EscapaSql & "', '', " & NrEvento & ", '" & EvXml.EscapaSql & "');")
            EmailLigacao(NrEvento, codigo, newCod)
        ElseIf funcionariorecibo Then
            Dim Msg As String = "Nome: {0}" & vbNewLine &
                "CPF: {1}" & vbNewLine &
                "Evento: S-{2}" & vbNewLine &
                "Recibo: {3}"
            Msg = String.Format(Msg, NomePaciente, CPF, NrEvento, Nrrecibo)
            Dim newCod As Integer = Database.vDados("fazseq('envioemail')", "", "")
            Database.Executa("INSERT INTO public.envioemail (codigo, nome, email, assunto, mensagem, anexos, 
nrevento, retornoevento_xml)
VALUES (" & newCod & ", '" & NomePaciente.EscapaSql & "', '" & EmailPaciente.EscapaSql & "', '" & Assunto.EscapaSql & "', '" & Msg.EscapaSql & "', '', " & NrEvento & ", '" & RevXml.EscapaSql & "');")
            EmailLigacao(NrEvento, codigo, newCod)
        End If
    End Sub

    ''' <summary>
    ''' Writes the link between a recorded email and its source record. The table depends on the
    ''' event number. Codigo must be the ASO code for 2220 and the esocial_s2240 code for 2240.
    ''' Other numbers write nothing, although both callers exit earlier for them.
    ''' </summary>
    Private Shared Sub EmailLigacao(ByVal NrEvento As Short, ByVal Codigo As Integer, ByVal CodigoEmail As Integer)
        If NrEvento = 2220 Then
            Database.Executa("INSERT INTO esocial.email_s2220 (codigo_email, codigo_aso)
VALUES (" & CodigoEmail & ", " & Codigo & ");")
        ElseIf NrEvento = 2240 Then
            ' The S-2240 link table keys the source by codigo_esocial_s2240 rather than by an ASO
            ' code.
            Database.Executa("INSERT INTO esocial.email_s2240 (codigo_email, codigo_esocial_s2240)
VALUES (" & CodigoEmail & ", " & Codigo & ");")
        End If
    End Sub

End Class
