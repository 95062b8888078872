''' <summary>
''' Sending lots and querying them, against the eSocial stand-in that tests/run.sh starts.
''' </summary>
Public Class LoteEventos
    Inherits Banco

    ''' <summary>
    ''' Certificate serial read once from the environment. It is passed to
    ''' Assinatura.EscolherCertificado when an item is signed, and to each Certificado that Enviar
    ''' and Consultar build.
    ''' </summary>
    Private Shared ReadOnly Serial As String = Environment.GetEnvironmentVariable("RALVANIA_TEST_CERT")

    ' Every envelope event table, tagged with its name.
    Private Const Eventos As String = "(SELECT 's2210' tabela, codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2210
UNION ALL SELECT 's2220', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2220
UNION ALL SELECT 's2221', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2221
UNION ALL SELECT 's2240', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2240
UNION ALL SELECT 's3000', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_eventos
UNION ALL SELECT 's2210_avulso', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2210_avulso
UNION ALL SELECT 's2220_avulso', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2220_avulso
UNION ALL SELECT 's2240_avulso', codigo_envelope, id, codstatus, dscstatus, ocorrencias, nrrecibo FROM esocial.esocial_envelope_s2240_avulso) ev"

    ''' <summary>A prepared event as eSocial_Form puts it in ListDoc, signed unless told otherwise.</summary>
    Private Shared Function Item(evento As Integer, codigo As Integer, nrInsc As String, Optional assinado As Boolean = True) As Object
        ' Maps the event number to its root element name. A number outside the five keys throws
        ' KeyNotFoundException from the dictionary indexer, so only 2210, 2220, 2221, 2240 and
        ' 3000 can be built.
        Dim tag = New Dictionary(Of Integer, String) From {{2210, "evtCAT"}, {2220, "evtMonit"}, {2221, "evtToxic"}, {2240, "evtExpRisco"}, {3000, "evtExclusao"}}(evento)
        Dim doc As New XmlDocument()
        ' The namespace carries the tag, so each event type gets its own schema namespace. The Id
        ' is "ID1", then nrInsc, then a fixed digit run, then codigo: nrInsc "11111111000001" with
        ' codigo 10 gives an Id ending in that digit run followed by "10". The accented dscSetor
        ' lets a test check that non-ASCII text survives the lot XML.
        doc.LoadXml("<eSocial xmlns=""http://www.esocial.gov.br/schema/evt/" & tag & "/v_S_01_03_00""><" & tag & " Id=""ID1" & nrInsc & "2024010112000000" & codigo & """>" &
                    "<ideEmpregador><tpInsc>1</tpInsc><nrInsc>" & nrInsc & "</nrInsc></ideEmpregador><dscSetor>1ª Seção</dscSetor></" & tag & "></eSocial>")
        ' The certificate is chosen by Serial and then used to sign the whole document. With
        ' assinado False the document stays unsigned, which
        ' EventoSemAssinaturaVoltaComErroSemRecibo relies on to get a 401 answer.
        If assinado Then
            Dim cert = Assinatura.EscolherCertificado(Serial)
            Assinatura.AssinarXmlDocument(doc, cert, Assinatura.LerDispositivo(cert, ""))
        End If
        ' Returned as Object, so the items go straight into the List(Of Object) that Enviar hands
        ' to EnviarLoteEventos. The members are named Codigo, Evento and Doc.
        Return New With {.Codigo = codigo, .Evento = evento, .Doc = doc}
    End Function

    ''' <summary>
    ''' Sends every item in one EnviarLoteEventos call, with a Certificado for the given tpAmb. It
    ''' returns the texts the Dialogos scope captured, such as the protocol message or the
    ''' invalid-environment message. With avulso True the lot goes to the _avulso tables, as
    ''' LoteAvulsoUsaAsTabelasAvulsas checks.
    ''' </summary>
    Private Shared Function Enviar(tpAmb As Integer, avulso As Boolean, ParamArray itens() As Object) As List(Of String)
        Using d As New Dialogos()
            My_eSocialEnvioLoteEventos.EnviarLoteEventos(New List(Of Object)(itens), New Certificado(Serial, tpAmb, 1, "12345678000195"), avulso)
            ' Textos is read inside the Using, so the texts are taken before the Dialogos is
            ' disposed.
            Return d.Textos
        End Using
    End Function

    ''' <summary>
    ''' Returns the Boolean from ConsultaLoteEventos and discards any captured texts. In the tests
    ''' below it is True for a processed lot and False for an unknown protocol.
    ''' ProtocoloDesconhecidoEAmbienteInvalido calls the query directly when it needs the texts.
    ''' </summary>
    Private Shared Function Consultar(tpAmb As Integer, protocolo As String) As Boolean
        Using New Dialogos()
            Return My_eSocialConsultaLoteEventos.ConsultaLoteEventos(protocolo, New Certificado(Serial, tpAmb, 1, "12345678000195"))
        End Using
    End Function

    <Fact>
    Public Sub EnviarDuasEmpresasFazUmLotePorEmpresa()
        ' Three events from two employers: codes 10 and 20 for nrInsc ending 01, code 30 for
        ' nrInsc ending 02. Two envelopes are expected, one per employer.
        Dim textos = Enviar(2, False, Item(2220, 10, "11111111000001"), Item(2210, 30, "22222222000002"), Item(2240, 20, "11111111000001"))

        ' Joins the protocols of envelopes with envio 201 and processamento 101 in codigo order,
        ' so protocolos(0) is the first envelope created. The split gives two entries when two
        ' envelopes match.
        Dim protocolos = CStr(Sql("SELECT string_agg(protocolo, ';' ORDER BY codigo) FROM esocial.esocial_envelope WHERE envio_codstatus = :p1 AND processamento_codstatus = :p2", 201, 101)).Split(";"c)
        Assert.Equal(2, protocolos.Length)
        ' The lot as sent keeps the events' text as it is.
        Assert.Equal(2L, Sql("SELECT count(*) FROM esocial.esocial_envelope WHERE envio_xml LIKE :p1", "%<dscSetor>1ª Seção</dscSetor>%"))
        ' Assert.Single demands exactly one dialog text. Together with the next assertion it must
        ' name both protocols, so one message reports every lot.
        Assert.Contains("Protocolo: " & protocolos(0), Assert.Single(textos))
        Assert.Contains("Protocolo: " & protocolos(1), textos(0))
        ' s2210 sits in envelope 2 while s2220 and s2240 share envelope 1, so the first employer's
        ' events went to envelope 1. Every event starts at 101 Em processamento.
        Assert.Equal("s2210 2 101 Em processamento.;s2220 1 101 Em processamento.;s2240 1 101 Em processamento.",
                     Sql("SELECT string_agg(concat_ws(' ', tabela, codigo_envelope, codstatus, dscstatus), ';' ORDER BY tabela) FROM " & Eventos))
    End Sub

    <Fact>
    Public Sub ConsultarGuardaRetornoECopiaRecibos()
        ' :p4 (True) fills enviareventoempresa, enviarreciboempresa and enviarrecibofuncionario.
        ' :p5 (False) fills enviareventofuncionario, which the envioemail check below reflects.
        Sql("INSERT INTO public.firmas (codfirma, nome, emailesocial, enviareventoempresa, enviarreciboempresa, enviareventofuncionario, enviarrecibofuncionario)
VALUES (:p1, :p2, :p3, :p4, :p4, :p5, :p4)", 1, "Empresa", "empresa@teste.com.br", True, False)
        Sql("INSERT INTO public.pacientes VALUES (:p1, :p2, :p3, :p4)", 1, "Ana", "12345678909", "ana@teste.com.br")
        ' Employee 1 links patient 1 to company 1, so the emails can reach both the company and
        ' the patient.
        Sql("INSERT INTO public.funcionarios (codfuncionario, codpaci, codfirma) VALUES (:p1, :p1, :p1)", 1)
        ' Two ASOs of patient 1. ASO 10 has an empty esocial and alterado True. ASO 11 has esocial
        ' "excluido" and alterado False, and is the one the S-3000 excludes.
        Sql("INSERT INTO public.asos (codaso, codpaciente, codfirma, esocial, alterado) VALUES (:p1, :p3, :p3, :p4, :p6), (:p2, :p3, :p3, :p5, :p7)", 10, 11, 1, "", "excluido", True, False)
        ' Two S-2240 rows of employee 1. Row 20 has no receipt and alterado True. Row 21 has
        ' receipt "excluido" and alterado NULL, and is referenced by the S-3000.
        Sql("INSERT INTO esocial.esocial_s2240 (codigo, codfuncionario, ideevento_nrrecibo, alterado) VALUES (:p1, :p3, NULL, :p5), (:p2, :p3, :p4, NULL)", 20, 21, 1, "excluido", True)
        Sql("INSERT INTO esocial.esocial_s2210 (id, funcionario_id) VALUES (:p1, :p2)", 30, 1)
        Sql("INSERT INTO esocial.esocial_s2221 (id, funcionario_id) VALUES (:p1, :p2)", 40, 1)
        ' S-3000 50 excludes the S-2220 of ASO 11 and S-2240 row 21 through its two link tables.
        Sql("INSERT INTO esocial.s3000 (codigo) VALUES (:p1); INSERT INTO esocial.s3000_s2220 VALUES (:p1, :p2); INSERT INTO esocial.s3000_s2240 VALUES (:p1, :p3)", 50, 11, 21)
        ' All five event types for one employer on tpAmb 1, so a single envelope and protocol are
        ' expected.
        Enviar(1, False, Item(2210, 30, "11111111000001"), Item(2220, 10, "11111111000001"), Item(2221, 40, "11111111000001"),
               Item(2240, 20, "11111111000001"), Item(3000, 50, "11111111000001"))

        Assert.True(Consultar(1, CStr(Sql("SELECT protocolo FROM esocial.esocial_envelope"))))

        ' concat_ws renders the boolean LIKE as "t", meaning the stored processing XML contains
        ' retornoEventos.
        Assert.Equal("201 Lote processado com sucesso. t", Sql("SELECT concat_ws(' ', processamento_codstatus, processamento_dscstatus, processamento_xml LIKE :p1) FROM esocial.esocial_envelope", "%<retornoEventos>%"))
        ' A count of 5 means every event table in the union got a row with 201 Sucesso., no
        ' occurrences and a receipt starting with "1.1.".
        Assert.Equal(5L, Sql("SELECT count(*) FROM " & Eventos & " WHERE codstatus = :p1 AND dscstatus = :p2 AND ocorrencias = '' AND nrrecibo LIKE :p3", 201, "Sucesso.", "1.1.%"))
        ' Reads the receipt of the single event row tagged with that table name.
        Dim recibo = Function(tabela As String) Sql("SELECT nrrecibo FROM " & Eventos & " WHERE tabela = :p1", tabela)
        ' Receipts are copied back to the source rows. The NOT alterado filter shows the copy also
        ' cleared alterado on ASO 10 and S-2240 row 20, both of which were True before.
        Assert.Equal(recibo("s2220"), Sql("SELECT esocial FROM public.asos WHERE codaso = :p1 AND NOT alterado", 10))
        Assert.Equal(recibo("s2240"), Sql("SELECT ideevento_nrrecibo FROM esocial.esocial_s2240 WHERE codigo = :p1 AND NOT alterado", 20))
        Assert.Equal(recibo("s2210"), Sql("SELECT nrrecibo FROM esocial.esocial_s2210"))
        Assert.Equal(recibo("s2221"), Sql("SELECT nrrecibo FROM esocial.esocial_s2221"))
        ' The S-3000 receipt lands in nrrecibo_exclusao, not in a nrrecibo column.
        Assert.Equal(recibo("s3000"), Sql("SELECT nrrecibo_exclusao FROM esocial.s3000"))
        ' The receipts of the events the S-3000 excludes are cleared.
        Assert.Equal("", Sql("SELECT (SELECT esocial FROM public.asos WHERE codaso = :p1) || (SELECT ideevento_nrrecibo FROM esocial.esocial_s2240 WHERE codigo = :p2)", 11, 21))

        ' The company takes the event and its receipt in one message, the employee the receipt alone.
        Assert.Equal("empresa@teste.com.br 2220 t t;ana@teste.com.br 2220 f t;empresa@teste.com.br 2240 t t;ana@teste.com.br 2240 f t",
                     Sql("SELECT string_agg(concat_ws(' ', email, nrevento, evento_xml NOTNULL, mensagem LIKE :p1), ';' ORDER BY codigo) FROM public.envioemail", "%Recibo: 1.1.%"))
        ' Emails 1 and 2 link to ASO 10, and emails 3 and 4 link to S-2240 row 20. Each of the
        ' four queued messages is tied to its event.
        Assert.Equal("1-10,2-10 3-20,4-20", Sql("SELECT (SELECT string_agg(codigo_email || '-' || codigo_aso, ',' ORDER BY codigo_email) FROM esocial.email_s2220) || ' ' ||
(SELECT string_agg(codigo_email || '-' || codigo_esocial_s2240, ',' ORDER BY codigo_email) FROM esocial.email_s2240)"))
    End Sub

    <Fact>
    Public Sub ConsultarExameSemEmpresaGuardaRecibo()
        Sql("INSERT INTO public.pacientes VALUES (:p1, :p2, :p3, :p4)", 1, "Ana", "12345678909", "ana@teste.com.br")
        ' This ASO has no codfirma, so no company is involved.
        Sql("INSERT INTO public.asos (codaso, codpaciente, esocial, alterado) VALUES (:p1, :p2, :p3, :p4)", 10, 1, "", True)
        Enviar(2, False, Item(2220, 10, "11111111000001"))

        Assert.True(Consultar(2, CStr(Sql("SELECT protocolo FROM esocial.esocial_envelope"))))

        ' The receipt is still copied and alterado cleared. The next check shows that no email is
        ' queued without a company.
        Assert.Equal(Sql("SELECT nrrecibo FROM " & Eventos), Sql("SELECT esocial FROM public.asos WHERE NOT alterado"))
        Assert.Equal(0L, Sql("SELECT count(*) FROM public.envioemail"))
    End Sub

    <Fact>
    Public Sub LoteAvulsoUsaAsTabelasAvulsas()
        ' Each _avulso table gets the id the matching item carries: 30, 10 and 20.
        Sql("INSERT INTO eventos_avulsos.s2210 (id) VALUES (:p1); INSERT INTO eventos_avulsos.s2220 (codigo) VALUES (:p2); INSERT INTO eventos_avulsos.s2240 (codigo) VALUES (:p3)", 30, 10, 20)
        Enviar(2, True, Item(2210, 30, "11111111000001"), Item(2220, 10, "11111111000001"), Item(2240, 20, "11111111000001"))

        Assert.True(Consultar(2, CStr(Sql("SELECT protocolo FROM esocial.esocial_envelope"))))

        ' Only the _avulso envelope tables have rows, all in envelope 1 with 201. Regular-table
        ' rows would show up in the union.
        Assert.Equal("s2210_avulso 1 201;s2220_avulso 1 201;s2240_avulso 1 201", Sql("SELECT string_agg(concat_ws(' ', tabela, codigo_envelope, codstatus), ';' ORDER BY tabela) FROM " & Eventos))
        Dim recibo = Function(tabela As String) Sql("SELECT nrrecibo FROM " & Eventos & " WHERE tabela = :p1", tabela)
        Assert.Equal(recibo("s2210_avulso"), Sql("SELECT nrrecibo FROM eventos_avulsos.s2210"))
        Assert.Equal(recibo("s2220_avulso"), Sql("SELECT nrrecibo FROM eventos_avulsos.s2220"))
        Assert.Equal(recibo("s2240_avulso"), Sql("SELECT nrrecibo FROM eventos_avulsos.s2240"))
    End Sub

    <Fact>
    Public Sub EventoSemAssinaturaVoltaComErroSemRecibo()
        ' An ASO that already holds receipt "anterior" and is still marked alterado.
        Sql("INSERT INTO public.asos (codaso, esocial, alterado) VALUES (:p1, :p2, :p3)", 10, "anterior", True)
        Enviar(2, False, Item(2220, 10, "11111111000001", assinado:=False))

        Assert.True(Consultar(2, CStr(Sql("SELECT protocolo FROM esocial.esocial_envelope"))))

        ' concat_ws skips NULL arguments. The trailing space therefore shows nrrecibo is an empty
        ' string rather than NULL.
        Assert.Equal("401 Evento com erro. ", Sql("SELECT concat_ws(' ', codstatus, dscstatus, nrrecibo) FROM " & Eventos))
        ' Occurrences are stored as text lines: "Ocorrencia: code - description" and then "Tipo:
        ' ...", separated by vbNewLine.
        Assert.StartsWith("Ocorrencia: 401 - Evento sem assinatura digital." & vbNewLine & "Tipo: 1 - Erro", CStr(Sql("SELECT ocorrencias FROM " & Eventos)))
        ' The failed event writes nothing back: the ASO keeps "anterior" and alterado stays True.
        Assert.Equal("anterior", Sql("SELECT esocial FROM public.asos WHERE alterado"))
    End Sub

    <Fact>
    Public Sub ProtocoloDesconhecidoEAmbienteInvalido()
        Const Protocolo = "1.2.000000.0000000000000000000"
        ' The envelope row exists so the query outcome can be stored against this protocol.
        Sql("INSERT INTO esocial.esocial_envelope (codigo, protocolo) VALUES (:p1, :p2)", 1, Protocolo)

        Assert.False(Consultar(2, Protocolo))
        ' An unknown protocol still updates the envelope, with status 501 and the occurrence text.
        Assert.StartsWith("501 Ocorrencia: 501 - Protocolo de envio inexistente.", CStr(Sql("SELECT processamento_codstatus || ' ' || processamento_ocorrencias FROM esocial.esocial_envelope")))

        ' A tpAmb other than 1 or 2 stops both before a client is made.
        Assert.Equal({"Ambiente de envio invalido. tpAmb = 3"}, Enviar(3, False, Item(2220, 10, "11111111000001")))
        ' The count stays at the single inserted row, so the refused send created no envelope.
        Assert.Equal(1L, Sql("SELECT count(*) FROM esocial.esocial_envelope"))
        Using d As New Dialogos()
            ' Called directly rather than through Consultar, because Consultar drops the captured
            ' texts.
            Assert.False(My_eSocialConsultaLoteEventos.ConsultaLoteEventos(Protocolo, New Certificado(Serial, 3, 1, "12345678000195")))
            Assert.Equal({"Ambiente de envio invalido. tpAmb = 3"}, d.Textos)
        End Using
    End Sub

End Class
