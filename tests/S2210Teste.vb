''' <summary>
''' S-2210 events of a company (My_eSocial2210) and standalone ones (Avulso_eSocial2210).
''' </summary>
Public Class S2210Teste
    Inherits Banco

    ''' <summary>
    ''' The certificate serial comes from the environment; the constructor stores it as the
    ''' "Certificado" parameter, and Confere uses it to pick the certificate that checks the
    ''' signature.
    ''' </summary>
    Private Shared ReadOnly Serial As String = Environment.GetEnvironmentVariable("RALVANIA_TEST_CERT")
    ''' <summary>
    ''' The constructor deletes this folder, so every test starts without it, and the failure tests
    ''' can assert that nothing was created.
    ''' </summary>
    Private Shared ReadOnly Pasta As String = Path.GetFullPath("xml2210")
    ''' <summary>
    ''' The path the tests expect: a subfolder named with the firm's CNPJ digits (inserted with
    ''' punctuation below), the current month as yyyyMM, and the worker's CPF digits.
    ''' </summary>
    Private Shared ReadOnly Arquivo As String = Path.Combine(Pasta, "12345678000195", "S-2210-" & Format(Now, "yyyyMM") & "-env-esocial-evtCAT-12345678909-Ana.xml")

    ' The columns every report needs, and those of a report with its optional parts.
    Private Const Basicas = "dtacid, tpacid, tpcat, indcatobito, indcomunpolicia, codsitgeradora, iniciatcat, tplocal, dsclograd, nrlograd, codparteating, lateralidade, codagntcausador, dtatendimento, hratendimento, indinternacao, durtrat, indafast, dsclesao, codcid, nmemit, ideoc, nroc"
    ''' <summary>
    ''' Lines up one to one with the 23 columns in Basicas; "16:45" must come out as "1645" in
    ''' hrAtendimento.
    ''' </summary>
    Private Shared ReadOnly ValBasicas As Object() = {"2026-01-10", 1, 1, False, False, 200004300, 1, 1, "Rua Um", "10", 753030000, 1, 302010300, "2026-01-10", "16:45", False, 5, True, 706050000, "S610", "José", 1, "1234"}
    Private Const Opcionais = ", idelocalacid, nrrecibo, hracid, hrstrabantesacid, dtobito, obscat, ultdiatrab, houveafast, dsclocal, tplograd, complemento, bairro, cep, codmunic, uf, pais, codpostal, tpinsc, nrinsc, dsccomplesao, diagprovavel, observacao, ufoc, nrreccatorig"
    ''' <summary>
    ''' Lines up one to one with the 24 columns in Opcionais, starting with idelocalacid.
    ''' </summary>
    Private Shared ReadOnly ValOpcionais As Object() = {True, "1.2.0000000000000000001", "14:30", "02:15", "2026-01-11", "Obs", "2026-01-09", True, "Galpão", "R", "Sala 2", "Centro", "01001000", 3550308, "SP", "105", "01001", 1, "12345678000195", "Corte", "Corte", "Obs", "SP", "1.2.0000000000000000002"}

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this seeding and folder cleanup run before
    ''' every test.
    ''' </summary>
    Public Sub New()
        GravaXsd()
        If Directory.Exists(Pasta) Then Directory.Delete(Pasta, True)
        Sql("INSERT INTO firmas (codfirma, cgc, cgccpfcnpj) VALUES (:p1, :p2, :p3)", 1, "12.345.678/0001-95", "1")
        Sql("INSERT INTO pacientes (codpaci, nome, cic) VALUES (:p1, :p2, :p3)", 1, "Ana", "123.456.789-09")
        ' :p1 is used three times, so worker 1 links patient 1 to firm 1.
        Sql("INSERT INTO funcionarios (codfuncionario, codpaci, codfirma, matricula) VALUES (:p1, :p1, :p1, :p2)", 1, "M1")
        ' Person 1 is the only standalone worker, so Pessoa:=2 finds nobody.
        Sql("INSERT INTO eventos_avulsos.pessoas (codigo, nome, cpf) VALUES (:p1, :p2, :p3)", 1, "Ana", "12345678909")
        ' The Empresa tests pass New Certificado() without a serial, so they rely on this stored
        ' value.
        Sql("UPDATE esocial.esocial_parametros SET valor = :p1 WHERE parametro = :p2", Serial, "Certificado")
    End Sub

    ' Inserts a report; Trabalhador names the worker's columns (each after a comma), Valores their values.
    Private Shared Function Relato(Tabela As String, Completa As Boolean, Trabalhador As String, ParamArray Valores() As Object) As Integer
        ' A short report still fills idelocalacid, with False. With one worker value, a complete
        ' report has 23 + 24 + 1 = 48 values and a short one 23 + 1 + 1 = 25.
        Dim v = ValBasicas.Concat(If(Completa, ValOpcionais, {False})).Concat(Valores).ToArray()
        ' Parameters are named :p1..:pN by position in v. With Trabalhador "" and no values, the
        ' row has no worker at all. The new row's id is returned.
        Return Sql("INSERT INTO " & Tabela & " (" & Basicas & If(Completa, Opcionais, ", idelocalacid") & Trabalhador & ") VALUES (" &
                   String.Join(", ", v.Select(Function(x, i) ":p" & (i + 1))) & ") RETURNING id", v)
    End Function

    Private Shared Function Avulso(Completa As Boolean, Optional Pessoa As Integer = 1, Optional Matricula As String = "M1", Optional Categ As Object = Nothing) As Integer
        ' The worker columns are person, employer inscription type 1, employer CNPJ, registration
        ' number and category; a missing category becomes DBNull, so the column is null.
        Return Relato("eventos_avulsos.s2210", Completa, ", codigo_pessoa, tpinsc_emp, nrinsc_emp, matricula, codcateg", Pessoa, 1, "12345678000195", Matricula, If(Categ, DBNull.Value))
    End Function

    ' The saved file validates (unsigned, all but the missing Signature), its signature checks, and
    ' the optional elements are there only for the report that holds them.
    Private Shared Sub Confere(Completa As Boolean, Assina As Boolean)
        Dim doc As New XmlDocument
        doc.Load(Arquivo)
        Dim erros As New List(Of String)
        doc.Schemas.Add(Nothing, My_eSocial2210.XSD)
        ' Validation errors are collected instead of thrown, so they can be counted.
        doc.Validate(Sub(s, e) erros.Add(e.Message))
        ' An unsigned file must fail on exactly one point, the missing Signature.
        Assert.Equal(If(Assina, 0, 1), erros.Count)
        If Not Assina Then Assert.Contains("'Signature'", erros(0))
        Dim sinal = doc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")
        Assert.Equal(If(Assina, 1, 0), sinal.Count)
        If Assina Then
            Dim sx As New SignedXml(doc)
            sx.LoadXml(sinal(0))
            ' The True argument checks only the signature value against this certificate, not the
            ' certificate's chain.
            Assert.True(sx.CheckSignature(Assinatura.EscolherCertificado(Serial), True))
        End If
        ' Each of these 22 elements must appear exactly once in a complete report and never in a
        ' short one; n names the one that fails.
        For Each n In {"nrRecibo", "hrAcid", "hrsTrabAntesAcid", "dtObito", "obsCAT", "ultDiaTrab", "houveAfast", "dscLocal", "tpLograd", "complemento", "bairro", "cep", "codMunic", "uf", "pais", "codPostal", "ideLocalAcid", "dscCompLesao", "diagProvavel", "observacao", "ufOC", "catOrigem"}
            Assert.True(If(Completa, 1, 0) = doc.GetElementsByTagName(n).Count, n)
        Next
        ' The complete report carries nrrecibo, so it becomes a retification (2); the short one
        ' stays original (1).
        Assert.Equal(If(Completa, "2", "1"), doc.GetElementsByTagName("indRetif")(0).InnerText)
        Assert.Equal("1645", doc.GetElementsByTagName("hrAtendimento")(0).InnerText)
        ' The colons are dropped: "14:30" becomes 1430 and "02:15" becomes 0215.
        If Completa Then Assert.Equal("1430 0215", doc.GetElementsByTagName("hrAcid")(0).InnerText & " " & doc.GetElementsByTagName("hrsTrabAntesAcid")(0).InnerText)
    End Sub

    <Theory>
    <InlineData(False, False)>
    <InlineData(False, True)>
    <InlineData(True, False)>
    <InlineData(True, True)>
    Public Async Function Empresa(Completa As Boolean, Assina As Boolean) As Task
        Dim evento As New My_eSocial2210
        Assert.True(Await evento.S2210(Relato("esocial.esocial_s2210", Completa, ", funcionario_id", 1), Pasta, Assina, New Certificado()))
        Assert.NotNull(evento.oDoc)
        Confere(Completa, Assina)
    End Function

    <Theory>
    <InlineData(False, False)>
    <InlineData(False, True)>
    <InlineData(True, False)>
    <InlineData(True, True)>
    Public Async Function EventoAvulso(Completa As Boolean, Assina As Boolean) As Task
        Dim evento As New Avulso_eSocial2210
        Assert.True(Await evento.S2210(Avulso(Completa), Pasta, Assina, New Certificado(Serial, 2, 1, "")))
        Assert.NotNull(evento.oDoc)
        Confere(Completa, Assina)
    End Function

    ' No worker: a message and no file. A later error leaves the file of an earlier build.
    <Fact>
    Public Async Function EmpresaFalhas() As Task
        Dim evento As New My_eSocial2210
        ' Empty Trabalhador leaves funcionario_id null, so the build stops before any folder is
        ' written.
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() evento.S2210(Relato("esocial.esocial_s2210", False, ""), Pasta, False, New Certificado()))
        Assert.Equal("Funcionário da CAT não encontrado.", ex.Message)
        Assert.False(Directory.Exists(Pasta))

        ' A complete report is built first, to leave a file behind.
        Dim id = Relato("esocial.esocial_s2210", True, ", funcionario_id", 1)
        Assert.True(Await evento.S2210(id, Pasta, False, New Certificado()))
        ' There is no WHERE, so every row gets the invalid state "XX".
        Sql("UPDATE esocial.esocial_s2210 SET uf = :p1", "XX")
        ' The second build of the same id throws, leaves oDoc null, and keeps the earlier file.
        Await Assert.ThrowsAnyAsync(Of ArgumentException)(Function() evento.S2210(id, Pasta, False, New Certificado()))
        Assert.Null(evento.oDoc)
        Assert.True(File.Exists(Arquivo))
    End Function

    ' No person, or neither registration number nor category: a message and no file; the category
    ' alone goes in place of the registration number.
    <Fact>
    Public Async Function AvulsoTrabalhador() As Task
        Dim cert As New Certificado(Serial, 2, 1, "")
        ' Person 2 was never inserted.
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() New Avulso_eSocial2210().S2210(Avulso(False, Pessoa:=2), Pasta, False, cert))
        Assert.Equal("Trabalhador da CAT não encontrado.", ex.Message)
        ' With no registration number and no category, the worker cannot be identified.
        ex = Await Assert.ThrowsAsync(Of Exception)(Function() New Avulso_eSocial2210().S2210(Avulso(False, Matricula:=Nothing), Pasta, False, cert))
        Assert.Equal("Preencha a Matrícula ou a Categoria do Funcionário.", ex.Message)
        Assert.False(Directory.Exists(Pasta))

        Dim evento As New Avulso_eSocial2210
        ' Category 101 alone goes in codCateg, and no matricula element is written.
        Assert.True(Await evento.S2210(Avulso(False, Matricula:=Nothing, Categ:=101), Pasta, False, cert))
        Assert.Equal("101", evento.oDoc.GetElementsByTagName("codCateg")(0).InnerText)
        Assert.Equal(0, evento.oDoc.GetElementsByTagName("matricula").Count)
    End Function
End Class
