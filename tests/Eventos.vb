''' <summary>
''' The S-2220, S-2221, S-2240 and S-3000 builders, company and standalone, as eSocial_Form.Preparar calls them.
''' </summary>
Public Class Eventos
    Inherits Banco

    ''' <summary>
    ''' The same serial configures the builders through the Certificado parameter and verifies the
    ''' signatures in Arquivo, so signing and checking both use one certificate.
    ''' </summary>
    Private Shared ReadOnly Serial As String = Environment.GetEnvironmentVariable("RALVANIA_TEST_CERT")
    ''' <summary>
    ''' Each test gets a fresh folder under the temporary path, so Falha sees only the files this
    ''' test wrote or planted.
    ''' </summary>
    Private ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "ralvania_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The year and month the builders put into file names, taken when the test object is created.
    ''' </summary>
    Private ReadOnly Mes As String = Format(Now, "yyyyMM")

    ''' <summary>
    ''' Seeds the data every builder reads. Company 1 with worker 1 and patient 1 is the company
    ''' side, and person 1 is the standalone side. The esoc_s1020 row ties company 1's lotação 1 to
    ''' doctors 2 and 3. The assertions below show doctor 2's name as nmResp and doctor 3's state as
    ''' ufOC.
    ''' </summary>
    Public Sub New()
        GravaXsd()
        Sql("UPDATE esocial.esocial_parametros SET valor = :p1 WHERE parametro = :p2", Serial, "Certificado")
        Ins("firmas (codfirma, nome, cgc, cgccpfcnpj, emailesocial, enviareventoempresa, enviareventofuncionario, codarquivo)", 1, "Empresa Teste", "12.345.678/0001-95", "1", "rh@empresa.com.br", True, True, 1)
        Ins("pacientes (codpaci, nome, cic, email)", 1, "Jose da Silva", "123.456.789-01", "jose@email.com.br")
        Ins("funcionarios (codfuncionario, codpaci, codfirma, codfsf, matricula, codigo_categoria_trabalhador, resultado_aso_esocial, resultado_exame_esocial)", 1, 1, 1, 1, "M001", 101, True, True)
        Ins("firmas_setor_funcao (codfsf, codfirma, codlotacao)", 1, 1, 1)
        Ins("esoc_s1020 (codfirma, codlotacao, codmedico, codrespamb)", 1, 1, 2, 3)
        Ins("medicos (codmedico, nome, cpf, crm, ufcrm, tipo, sigla)", 1, "Ana Souza", "11122233344", "12345", "SP", 1, "CRM")
        Ins("medicos (codmedico, nome, cpf, crm, ufcrm, tipo, sigla)", 2, "Carlos Lima", "22233344455", "54321", "RJ", 1, "CRM")
        Ins("medicos (codmedico, nome, cpf, crm, ufcrm, tipo, sigla)", 3, "Beatriz Reis", "33344455566", "777", "MG", 2, "CRF")
        Ins("tpaso (codtpaso, nome, esocial)", 1, "Admissional", 0)
        Ins("tpexame (codtpexame, nome, esocial, esocial_obsproc)", 1, "Audiometria", 281, "Referencial")
        Ins("eventos_avulsos.pessoas (codigo, nome, cpf)", 1, "Maria Souza", "98765432100")
    End Sub

    ''' <summary>
    ''' Builds "INSERT INTO tabela VALUES (:p1, :p2, …)" with one numbered placeholder per value.
    ''' For example, three values give ":p1, :p2, :p3". The column list written inside tabela must
    ''' match the number of values.
    ''' </summary>
    Private Shared Sub Ins(tabela As String, ParamArray valores() As Object)
        Sql("INSERT INTO " & tabela & " VALUES (" & String.Join(", ", valores.Select(Function(v, i) ":p" & (i + 1))) & ")", valores)
    End Sub

    ''' <summary>
    ''' Writes an ASO of worker 1 with one exam line of exam type 1, both dated data. Here recibo
    ''' fills the esocial column, and a non-empty recibo makes the builder emit a rectification, as
    ''' S2220_Empresa_Retificacao_SegundaAudiometria shows. When realizado is False, the exam does
    ''' not count as performed.
    ''' </summary>
    Private Shared Sub Aso(codaso As Integer, realizado As Boolean, recibo As String, data As Date)
        Ins("asos (codaso, codpaciente, codfirma, codfuncionario, codlotacao, codtpaso, codmedex, finalizado, apto, esocial)", codaso, 1, 1, 1, 1, 1, 1, data, True, recibo)
        Ins("corpoasos (codaso, codtpexame, data, realizado, resultado)", codaso, 1, data, realizado, 1)
    End Sub

    Private Shared Sub Toxicologico()
        ' A single S-2221 of worker 1 with an empty receipt, so the built event is an original
        ' one.
        Ins("esocial.esocial_s2221 (id, funcionario_id, nrrecibo, dtexame, cnpjlab, codseqexame, nmmed, nrcrm, ufcrm)", 1, 1, "", #2025-02-03#, "11222333000181", "AB123456789", "Ana Souza", "12345", "SP")
    End Sub

    ''' <summary>
    ''' Header 5 of worker 1 with one noise agent and one EPI. An empty docaval drives
    ''' S2240_Empresa_EpiSemDocumento_Falha. The decimal intconc 85.5 must come out as "85.5".
    ''' </summary>
    Private Shared Sub S2240(docaval As String)
        Ins("esocial.esocial_s2240 (codigo, codfuncionario, ideevento_indretif, ideevento_nrrecibo, ideempregador_tpinsc, ideempregador_nrinsc, idevinculo_cpftrab, idevinculo_matricula, idevinculo_codcateg, infoexprisco_dtinicondicao, infoamb_localamb, infoamb_dscsetor, infoamb_tpinsc, infoamb_nrinsc, infoativ_dscativdes, obs_obscompl)",
            5, 1, 1, "", 1, "", "", "M001", 101, #2025-01-02#, 1, "Produção", 1, "12345678000195", "Operar prensa", "Observação")
        Ins("esocial.esocial_s2240_agnoc (codigo, codigo_esocial_s2240, agnoc_codagnoc, agnoc_dscagnoc, agnoc_tpaval, agnoc_intconc, agnoc_limtol, agnoc_unmed, agnoc_tecmedicao, agnoc_nrprocjud, epcepi_utilizepc, epcepi_eficepc, epcepi_utilizepi, epcepi_eficepi, epicompl_preenche, epicompl_medprotecao, epicompl_condfuncto, epicompl_usoinint, epicompl_przvalid, epicompl_periodictroca, epicompl_higienizacao)",
            1, 5, "02.01.001", "Ruído", 1, 85.5D, 0D, 1, "NHO 01", "", 2, "S", 2, "N", True, "S", "S", "S", "S", "S", "S")
        Ins("esocial.esocial_s2240_epi (codigo, codigo_esocial_s2240_agnoc, epi_docaval, epi_dscepi)", 1, 1, docaval, "Protetor auricular")
    End Sub

    ''' <summary>
    ''' Standalone ASO 1 of person 1, with codigo_respmonit 2, resaso False and, when comExame is
    ''' set, one exam with ordexame 2. The S-2220 standalone test expects nmResp from doctor 2,
    ''' resAso "2" and ordExame "2" from these values. Without the exam, the build fails.
    ''' </summary>
    Private Shared Sub AsoAvulso(comExame As Boolean)
        Ins("eventos_avulsos.s2220 (codigo, codigo_pessoa, nrrecibo, tpinsc, nrinsc, matricula, codcateg, tipoaso, dtaso, resaso, codigo_medico, codigo_respmonit, resultado_aso, resultado_exame, codoperador, data_ultima_alteracao, modulo)",
            1, 1, "", 1, "12345678000195", "M002", 0, 1, #2025-03-10#, False, 1, 2, True, True, 1, Now, "eSocial")
        If comExame Then Ins("eventos_avulsos.s2220_exames (codigo, codigo_s2220, dtexm, procrealizado, obsproc, ordexame, indresult)", 1, 1, #2025-03-10#, 281, "", 2, 1)
    End Sub

    ''' <summary>
    ''' Standalone S-2240 with an agent whose utilizepc is 1, which S2240_Avulso shows leaves
    ''' eficEpc out of the XML. It also has one EPI and a responsible-party row naming doctor 3.
    ''' </summary>
    Private Shared Sub S2240Avulso(docaval As String)
        Ins("eventos_avulsos.s2240 (codigo, codigo_pessoa, codoperador, nrrecibo, tpinsc, nrinsc, matricula, codcateg, dtinicondicao, infoamb_localamb, infoamb_dscsetor, infoamb_tpinsc, infoamb_nrinsc, dscativdes, obscompl)",
            1, 1, 1, "", 1, "12345678000195", "", 101, #2025-01-02#, 1, "Produção", 1, "12345678000195", "Operar prensa", "")
        Ins("eventos_avulsos.s2240_agnoc (codigo, codigo_s2240, codagnoc, dscagnoc, tpaval, intconc, limtol, unmed, tecmedicao, utilizepc, eficepc, utilizepi, eficepi, epicompl_preenche, medprotecao, condfuncto, usoinint, przvalid, periodictroca, higienizacao, nrprocjud)",
            1, 1, "02.01.001", "Ruído", 1, "85", "", 1, "NHO 01", 1, "S", 2, "S", False, "S", "S", "S", "S", "S", "S", "")
        Ins("eventos_avulsos.s2240_epi (codigo, codigo_s2240_agnoc, docaval, dscepi)", 1, 1, docaval, "Protetor auricular")
        Ins("eventos_avulsos.s2240_respreg (codigo, codigo_s2240, medico_respreg)", 1, 1, 3)
    End Sub

    ''' <summary>Loads the saved event; its signature must check against the test certificate, or be absent.</summary>
    Private Function Arquivo(nome As String, assinado As Boolean) As XmlDocument
        ' The builder writes under a subfolder named by the company's CNPJ digits, so that segment
        ' is part of every expected path.
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(Pasta, "12345678000195", nome))
        Dim s = doc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")
        ' A signed file must hold exactly one Signature element in the XML-DSig namespace, and an
        ' unsigned file must hold none.
        Assert.Equal(If(assinado, 1, 0), s.Count)
        If assinado Then
            Dim sx As New SignedXml(doc)
            sx.LoadXml(CType(s(0), XmlElement))
            ' Passing True to CheckSignature verifies only the signature value against the
            ' certificate's key, not the certificate chain.
            Assert.True(sx.CheckSignature(Assinatura.EscolherCertificado(Serial), True))
        End If
        Return doc
    End Function

    Private Shared Function Valor(doc As XmlDocument, elemento As String) As String
        ' Takes the first element with that tag. Null-conditional access turns an element the
        ' builder omitted into Nothing, which tests assert for optional fields.
        Return doc.GetElementsByTagName(elemento)(0)?.InnerText
    End Function

    ''' <summary>
    ''' The paths that Anterior planted, in the order they were written. Falha expects the folder to
    ''' hold exactly these afterwards.
    ''' </summary>
    Private ReadOnly Anteriores As New List(Of String)

    ''' <summary>An earlier event's file at the name the next build of the same worker takes this month.</summary>
    Private Sub Anterior(nome As String)
        ' The planted file sits at the same path as the failing build's output. If the file is
        ' still listed afterwards, the failed build neither deleted nor replaced it.
        Dim arquivo = Path.Combine(Pasta, "12345678000195", nome)
        Directory.CreateDirectory(Path.GetDirectoryName(arquivo))
        File.WriteAllText(arquivo, "<anterior/>")
        Anteriores.Add(arquivo)
    End Sub

    ''' <summary>The builder's message, no file left but the earlier ones, and (when it has a transaction) the event id sequence rolled back.</summary>
    Private Sub Falha(mensagem As String, ex As Exception, Optional desfeito As Boolean = True)
        Assert.Contains(mensagem, ex.Message)
        ' If the build failed before creating the folder, an empty array stands in for the
        ' listing, so a test that planted nothing still compares equal.
        Assert.Equal(Anteriores, If(Directory.Exists(Pasta), Directory.EnumerateFiles(Pasta, "*", SearchOption.AllDirectories), New String() {}))
        ' Tests whose builder has no transaction pass False, because this parameter is not reset
        ' for them.
        If desfeito Then Assert.Equal("0", Database.Parametro("eSocialS"))
    End Sub

    <Fact>
    Public Sub S2220_Empresa_Assinado()
        Aso(1, True, "", #2025-03-10#)
        ' Captured before the build, so the hour in the Id may match either this value or the hour
        ' taken after the build, which covers a build that crosses the hour.
        Dim antes = Format(Now, "yyyyMMddHH")
        Assert.True(My_eSocial2220.S2220(1, Pasta, True, New Certificado()))
        Dim xml = Arquivo("S-2220-" & Mes & "-env-esocial-evtMonit-12345678901-Jose da Silva.xml", True)
        ' procRealizado comes from exam type 1's esocial code 281, padded to four digits. ufCRM
        ' comes from doctor 1, the ASO's examining doctor. nmResp comes from doctor 2, named by
        ' the S-1020 row.
        Assert.Equal({"1", "0281", "1", "SP", "Carlos Lima"}, {"indRetif", "procRealizado", "ordExame", "ufCRM", "nmResp"}.Select(Function(e) Valor(xml, e)))
        ' The Id carries the hour on the 24-hour clock: "ID" 1 12345678000000 yyyyMMddHHmmss 00001.
        Assert.Contains(xml.GetElementsByTagName("evtMonit")(0).Attributes("Id").Value.Substring(17, 10), {antes, Format(Now, "yyyyMMddHH")})
    End Sub

    <Fact>
    Public Sub S2220_Empresa_Retificacao_SegundaAudiometria()
        Aso(1, True, "1.1.0000000000000000001", #2025-03-10#)
        Aso(2, True, "1.1.0000000000000000002", #2025-09-10#)
        ' With no observation text on the exam type, obsProc is left out of the XML.
        Sql("UPDATE tpexame SET esocial_obsproc = NULL")
        ' ASO 2 already holds a receipt, so the event is a rectification (indRetif 2) carrying
        ' that receipt. With ASO 1's earlier audiometry on record, ordExame becomes 2, whereas the
        ' single-ASO test gets 1.
        Assert.True(My_eSocial2220.S2220(2, Pasta, True, New Certificado()))
        Dim xml = Arquivo("S-2220-" & Mes & "-env-esocial-evtMonit-12345678901-Jose da Silva.xml", True)
        Assert.Equal({"2", "1.1.0000000000000000002", "2", Nothing}, {"indRetif", "nrRecibo", "ordExame", "obsProc"}.Select(Function(e) Valor(xml, e)))
    End Sub

    <Fact>
    Public Sub S2220_Empresa_SemAssinatura_EnviaParcial()
        Aso(1, True, "", #2025-03-10#)
        Dim doc As XmlDocument = Nothing
        ' This overload hands back the built document, which Parcial then mails.
        Assert.True(My_eSocial2220.S2220(1, Pasta, False, New Certificado(), doc))
        Arquivo("S-2220-" & Mes & "-env-esocial-evtMonit-12345678901-Jose da Silva.xml", False)
        EnviaEmail.Parcial(True, 2220, 1, doc)
        ' Both the worker's and the company's addresses get the same XML, because the constructor
        ' enabled both recipients. string_agg orders them alphabetically.
        Assert.Equal("jose@email.com.br,rh@empresa.com.br", Sql("SELECT string_agg(email, ',' ORDER BY email) FROM envioemail WHERE nrevento = :p1 AND evento_xml = :p2", 2220, doc.OuterXml))
        Assert.Equal(2L, Sql("SELECT count(*) FROM esocial.email_s2220 e JOIN envioemail m ON m.codigo = e.codigo_email WHERE e.codigo_aso = :p1", 1))
    End Sub

    <Fact>
    Public Sub S2220_Empresa_SemExameRealizado_Falha()
        ' The only exam is not performed, so the build must fail without touching the planted
        ' file.
        Aso(1, False, "", #2025-03-10#)
        Anterior("S-2220-" & Mes & "-env-esocial-evtMonit-12345678901-Jose da Silva.xml")
        Falha("-Não existem exames realizados.", Assert.ThrowsAny(Of Exception)(Function() My_eSocial2220.S2220(1, Pasta, True, New Certificado())))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Async Function S2221_Empresa(assina As Boolean) As Task
        Toxicologico()
        ' Runs once signed and once unsigned. Arquivo checks the matching signature count for
        ' each.
        Assert.True(Await New My_eSocial2221().S2221(1, Pasta, assina, New Certificado()))
        Dim xml = Arquivo("S-2221-" & Mes & "-env-esocial-evtToxic-12345678901-Jose da Silva.xml", assina)
        Assert.Equal({"1", "M001", "2025-02-03", "SP"}, {"indRetif", "matricula", "dtExame", "ufCRM"}.Select(Function(e) Valor(xml, e)))
    End Function

    <Fact>
    Public Async Function S2221_Empresa_SemMatricula_Falha() As Task
        Toxicologico()
        Sql("UPDATE funcionarios SET matricula = NULL")
        Anterior("S-2221-" & Mes & "-env-esocial-evtToxic-12345678901-Jose da Silva.xml")
        ' The S-2221 builder is called with desfeito False, so the sequence parameter is not
        ' checked for it.
        Falha("Evento 2221 (Toxicológico) aceita somente matrícula.", Await Assert.ThrowsAnyAsync(Of Exception)(Function() New My_eSocial2221().S2221(1, Pasta, True, New Certificado())), False)
    End Function

    <Fact>
    Public Sub S2240_Empresa_Assinado()
        S2240("CA 12345")
        Assert.True(My_eSocial2240.S2240(5, Pasta, True, New Certificado()))
        Dim xml = Arquivo("S-2240-" & Mes & "-env-esocial-evtExpRisco-12345678901-Jose da Silva.xml", True)
        ' intConc keeps the decimal point whatever the culture. ufOC is doctor 3's state, from the
        ' S-1020 row.
        Assert.Equal({"M001", "85.5", "S", "N", "CA 12345", "9", "CRFa", "MG"}, {"matricula", "intConc", "eficEpc", "eficEpi", "docAval", "ideOC", "dscOC", "ufOC"}.Select(Function(e) Valor(xml, e)))
    End Sub

    <Fact>
    Public Sub S2240_Empresa_OpcionaisNulos()
        S2240("CA 12345")
        ' Nulled optional columns drop their elements, while codCateg, which is still set, stays.
        Sql("UPDATE esocial.esocial_s2240 SET idevinculo_matricula = NULL, obs_obscompl = NULL; UPDATE esocial.esocial_s2240_agnoc SET agnoc_dscagnoc = NULL")
        Assert.True(My_eSocial2240.S2240(5, Pasta, True, New Certificado()))
        Dim xml = Arquivo("S-2240-" & Mes & "-env-esocial-evtExpRisco-12345678901-Jose da Silva.xml", True)
        Assert.Equal({Nothing, "101", Nothing, Nothing}, {"matricula", "codCateg", "dscAgNoc", "obs"}.Select(Function(e) Valor(xml, e)))
    End Sub

    <Fact>
    Public Sub S2240_Empresa_SemAssinatura_EnviaParcial()
        S2240("CA 12345")
        ' With sending to the worker switched off, only the company address may receive the mail.
        Sql("UPDATE firmas SET enviareventofuncionario = :p1", False)
        Dim doc As XmlDocument = Nothing
        Assert.True(My_eSocial2240.S2240(5, Pasta, False, New Certificado(), doc))
        Arquivo("S-2240-" & Mes & "-env-esocial-evtExpRisco-12345678901-Jose da Silva.xml", False)
        EnviaEmail.Parcial(True, 2240, 5, doc)
        Assert.Equal("rh@empresa.com.br", Sql("SELECT string_agg(m.email, ',') FROM esocial.email_s2240 e JOIN envioemail m ON m.codigo = e.codigo_email WHERE e.codigo_esocial_s2240 = :p1 AND m.evento_xml = :p2", 5, doc.OuterXml).ToString())
    End Sub

    <Fact>
    Public Sub S2240_Empresa_EpiSemDocumento_Falha()
        S2240("")
        Falha("Devese preencher o documento do EPI.", Assert.ThrowsAny(Of Exception)(Function() My_eSocial2240.S2240(5, Pasta, True, New Certificado())))
        ' After the failed build, no responsible-party row remains in the table.
        Assert.Equal(0L, Sql("SELECT count(*) FROM esocial.esocial_s2240_respreg"))
    End Sub

    <Theory, InlineData(2220, True), InlineData(2240, False)>
    Public Sub S3000_Empresa(evento As Integer, assina As Boolean)
        ' The S-3000 names the event type and the receipt to exclude. A link table per type then
        ' points it at the ASO or at S-2240 header 5.
        Ins("esocial.s3000 (codigo, tpevento, nrrecibo)", 1, evento, "1.2.0000000000000000001")
        If evento = 2220 Then
            Aso(1, True, "1.1.0000000000000000001", #2025-03-10#)
            Ins("esocial.s3000_s2220 (codigo_s3000, codaso)", 1, 1)
        Else
            S2240("CA 12345")
            Ins("esocial.s3000_s2240 (codigo_s3000, codigo_esocial_s2240)", 1, 5)
        End If
        Assert.True(New My_eSocial3000().GeraEvento(1, Pasta, assina, New Certificado()))
        ' For S-3000, the receipt is appended to the file name.
        Dim xml = Arquivo("S-3000-" & Mes & "-env-esocial-evtExclusao-12345678901-Jose da Silva-Recibo-1.2.0000000000000000001.xml", assina)
        ' cpfTrab is the patient's CPF with its punctuation removed.
        Assert.Equal({"S-" & evento, "1.2.0000000000000000001", "12345678901"}, {"tpEvento", "nrRecEvt", "cpfTrab"}.Select(Function(e) Valor(xml, e)))
    End Sub

    <Fact>
    Public Sub S3000_NaoEncontrado_Falha()
        Ins("esocial.s3000 (codigo, tpevento, nrrecibo)", 1, 2220, "1.2.0000000000000000001")
        ' The S-3000 exists but has no link row, so the builder cannot find the event to exclude.
        Falha("S-3000 não encontrado.", Assert.ThrowsAny(Of Exception)(Function() New My_eSocial3000().GeraEvento(1, Pasta, True, New Certificado())))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub S2220_Avulso(assina As Boolean)
        AsoAvulso(True)
        ' Standalone file names use the person's CPF and name instead of the worker's.
        Assert.True(New Avulso_eSocial2220().GeraEvento(1, Pasta, assina, New Certificado(Serial, 2, 1, "")))
        Dim xml = Arquivo("S-2220-" & Mes & "-env-esocial-evtMonit-98765432100-Maria Souza.xml", assina)
        Assert.Equal({"M002", "2", "2", "Carlos Lima"}, {"matricula", "resAso", "ordExame", "nmResp"}.Select(Function(e) Valor(xml, e)))
    End Sub

    <Fact>
    Public Sub S2220_Avulso_SemExame_Falha()
        AsoAvulso(False)
        Anterior("S-2220-" & Mes & "-env-esocial-evtMonit-98765432100-Maria Souza.xml")
        Falha("-Não existem exames realizados.", Assert.ThrowsAny(Of Exception)(Function() New Avulso_eSocial2220().GeraEvento(1, Pasta, True, New Certificado(Serial, 2, 1, ""))))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub S2240_Avulso(assina As Boolean)
        S2240Avulso("CA 12345")
        Assert.True(New Avulso_eSocial2240().GeraEvento(1, Pasta, assina, New Certificado(Serial, 2, 1, "")))
        Dim xml = Arquivo("S-2240-" & Mes & "-env-esocial-evtExpRisco-98765432100-Maria Souza.xml", assina)
        ' The agent's intConc text "85" passes through unchanged. eficEpc is absent because
        ' utilizepc is 1 here.
        Assert.Equal({"101", "85", Nothing, "S", "CA 12345", "9"}, {"codCateg", "intConc", "eficEpc", "eficEpi", "docAval", "ideOC"}.Select(Function(e) Valor(xml, e)))
    End Sub

    <Fact>
    Public Sub S2240_Avulso_EpiSemCertificado_Falha()
        S2240Avulso("")
        ' The standalone builder reports an empty EPI document with its own message, different
        ' from the company builder's.
        Falha("Deve ser preenchido o Certificado do EPI.", Assert.ThrowsAny(Of Exception)(Function() New Avulso_eSocial2240().GeraEvento(1, Pasta, True, New Certificado(Serial, 2, 1, ""))))
    End Sub

End Class
