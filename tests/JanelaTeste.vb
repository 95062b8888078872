Imports System.Windows.Forms

''' <summary>The window as the host opens it: ShowForm and eSocial_Form with its controller.</summary>
Public Class JanelaTeste
    Inherits Banco

    ''' <summary>
    ''' The same serial is written as the default certificate and is later used to pick the
    ''' certificate by hand.
    ''' </summary>
    Private Shared ReadOnly Serial As String = Environment.GetEnvironmentVariable("RALVANIA_TEST_CERT")

    Public Sub New()
        ' Removing the folder makes every test see the window recreate the XSDs, the logo and the
        ' .ini from scratch.
        If Directory.Exists("C:/Recursos") Then Directory.Delete("C:/Recursos", True)
        Sql("UPDATE esocial.esocial_parametros SET valor = :p1 WHERE parametro = 'Certificado'", Serial)
        ' Parameters bind by name, so :p7 (True) sets ativo on both companies. Company 1 gets a
        ' CNPJ and situacao 2. Company 2 gets an empty cgc and no situacao.
        Sql("INSERT INTO firmas (codfirma, nome, cgc, ativo, situacao) VALUES (:p1, :p2, :p3, :p7, :p4), (:p5, :p6, '', :p7, NULL)", 1, "alfa", "12.345.678/0001-95", 2, 2, "BETA", True)
        ' Operator 1 has no company. Operator 2 is tied to company '1', which later makes the
        ' window hide the company filter and show "Sem Vínculo".
        Sql("INSERT INTO senha (codoperador, nome, empresa, ativo) VALUES (1, 'ANA', NULL, TRUE), (2, 'APP', '1', TRUE)")
    End Sub

    Private Shared Function Abre(operador As Integer) As eSocial_Form
        Dim f As New eSocial_Form(Nothing, Database.Conn, operador)
        ' Showing the form runs its Load handler, where the database reads and file writes these
        ' tests check take place.
        f.Show()
        Return f
    End Function

    ''' <summary>Opens the window for the operator, with the XML folder in the temporary folder, and filters the company.</summary>
    Private Shared Function Filtra(operador As Integer, firma As Integer) As eSocial_Form
        Dim f = Abre(operador)
        f.txtLocaleSocial.Text = Path.Combine(Path.GetTempPath(), "ralvania_janela")
        f.cbFirmas.SelectedValue = firma
        f.btFiltro.PerformClick()
        Return f
    End Function

    ''' <summary>
    ''' Reads Desc from each combo item through late binding, since the items are held as Object.
    ''' </summary>
    Private Shared Function Empresas(f As eSocial_Form) As String
        Return String.Join("|", f.cbFirmas.Items.Cast(Of Object).Select(Function(x) x.Desc))
    End Function

    Private Shared Function Grade(f As eSocial_Form) As String
        ' Each row becomes "event employee status", and the rows are sorted before joining with
        ' "|". The comparison therefore ignores grid order, and an empty grid gives "".
        Return String.Join("|", f.DGV1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(f.EventoDisplayCln.Index).Value & " " & r.Cells(f.funcionario_cln.Index).Value & " " & r.Cells(f.status_cln.Index).Value).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub Abrir_OperadorDesconhecido_AvisaSemJanela()
        Using d As New Dialogos
            Dim aberta As Boolean
            d.Ao = Sub(f) aberta = True
            ' For an unknown operator, only a message box appears, and no form reaches Ao.
            ShowForm.ShowDialog(Database.Conn, 99)
            Assert.Equal({"Usuario não encontrado."}, d.Textos)
            Assert.False(aberta)
        End Using
    End Sub

    <Fact>
    Public Sub Abrir_GravaXsdEBuscaLogo()
        Sql("INSERT INTO documentos_sistema VALUES ('LOGO', 'logo-teste.png', :p1, :p2)", New Byte() {1, 2}, Now)
        Using d As New Dialogos, f = Abre(1)
            Dim xsds = Directory.GetFiles("C:/Recursos", "*.xsd", SearchOption.AllDirectories).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x)
            ' The seven schema files, sorted by name, that opening the window writes under the
            ' resources folder.
            Assert.Equal({"evtCAT.xsd", "evtExclusao.xsd", "evtExpRisco.xsd", "evtMonit.xsd", "evtToxic.xsd", "tipos.xsd", "xmldsig-core-schema.xsd"}, xsds)
            ' The logo bytes from the database are written as they are, and the logo's file name
            ' is kept for later use.
            Assert.Equal(New Byte() {1, 2}, File.ReadAllBytes(Directory.GetFiles("C:/Recursos", "logo-teste.png", SearchOption.AllDirectories).Single()))
            Assert.Equal("logo-teste.png", Biblioteca.FileNameLogo)
        End Using
    End Sub

    <Fact>
    Public Sub Empresas_PendentesTodasEUsuarioApp()
        Ev("2221", "ZE", 1, #3/1/2026#)
        Using d As New Dialogos
            Using f = Abre(1)
                ' By default the list holds only companies with pending events. The company name
                ' is shown upper-cased with its CNPJ, after a "Particular" entry.
                Assert.Equal("Particular|ALFA - 12.345.678/0001-95", Empresas(f))
                f.rbEmpresasTodas.Checked = True
                ' Showing all companies adds company 2, with no CNPJ suffix because its cgc is
                ' empty.
                Assert.Equal("Particular|ALFA - 12.345.678/0001-95|BETA", Empresas(f))
            End Using
            Using f = Abre(2)
                Assert.Equal("Sem Vínculo|ALFA - 12.345.678/0001-95", Empresas(f))
                Assert.False(f.pnFiltroEmpresa.Visible)
            End Using
        End Using
    End Sub

    ''' <summary>An S-3000 over an ASO of company 1, with an envelope of status sts when given.</summary>
    Private Shared Sub Exclusao(codigo As Integer, nome As String, Optional sts As Integer = 0)
        Sql("INSERT INTO pacientes (codpaci, nome) VALUES (:p1, :p2)", codigo, nome)
        Sql("INSERT INTO asos (codaso, codpaciente, codfirma) VALUES (:p1, :p1, 1)", codigo)
        Sql("INSERT INTO esocial.s3000 (codigo, tpevento) VALUES (:p1, 2220)", codigo)
        Sql("INSERT INTO esocial.s3000_s2220 (codigo_s3000, codaso) VALUES (:p1, :p1)", codigo)
        If sts = 0 Then Return
        Sql("INSERT INTO esocial.esocial_envelope (codigo) VALUES (:p1)", codigo)
        Sql("INSERT INTO esocial.esocial_envelope_eventos (codigo, codigo_envelope, codstatus) VALUES (:p1, :p1, :p2)", codigo, sts)
        Sql("INSERT INTO esocial.esocial_envelope_eventos_s3000 VALUES (:p1, :p1)", codigo)
    End Sub

    <Fact>
    Public Sub Filtrar_CadaVisaoDaEmpresaESituacao()
        ' According to the assertions below, the P and E rows show in the pending view, M rows in
        ' processing and S rows in sent, for each of the four event types.
        For Each t In {"2210", "2220", "2221", "2240"}
            Ev(t, "P" & t, 1, #3/1/2026#)
            Ev(t, "E" & t, 1, #3/1/2026#, 201, 401)
            Ev(t, "M" & t, 1, #3/1/2026#, 101)
            Ev(t, "S" & t, 1, #3/1/2026#, 401, 201)
        Next
        Ev("2221", "OUTRA", 2, #3/1/2026#)
        Sql("UPDATE firmas SET situacao = 7 WHERE codfirma = 2") ' past the named situations
        Exclusao(101, "P3000") : Exclusao(102, "M3000", 101) : Exclusao(103, "S3000", 201)
        ' The S-1020 of company 1 has a PCMSO due date in the past. Label2 and Label3 are visible
        ' after filtering company 1, and hidden once the filter is cleared.
        Sql("INSERT INTO esoc_s1020 (codfirma, ativo, vencpcmso) VALUES (1, TRUE, :p1)", Today.AddDays(-1))
        Using d As New Dialogos, f = Filtra(1, 1)
            Assert.Equal("2210 E2210 Em processamento.|2210 P2210 Não enviado.|2220 E2220 Em processamento.|2220 P2220 Não enviado.|2221 E2221 Em processamento.|2221 P2221 Não enviado.|2240 E2240 Em processamento.|2240 P2240 Não enviado.|3000 - 2220 P3000 Não enviado.", Grade(f))
            ' Company 1's situacao 2 shows as this text. Company 2's situacao shows as empty.
            Assert.Equal("Situação: Credenciada", f.lblSituacao.Text)
            Assert.True(f.Label2.Visible AndAlso f.Label3.Visible)
            f.rbProcessamento.Checked = True
            ' The processing view disables the action buttons.
            Assert.Equal("2210 M2210|2220 M2220|2221 M2221|2240 M2240|3000 - 2220 M3000", Grade(f).Replace(" Em processamento.", ""))
            Assert.False(f.BotoesPanel.Enabled)
            f.rbEnviados.Checked = True
            Assert.Equal("2210 S2210|2220 S2220|2221 S2221|2240 S2240|3000 - 2220 S3000", Grade(f).Replace(" Em processamento.", ""))
            ' A second click on the filter button clears it. The grid loses its source, the
            ' company combo is enabled again, and the labels and situation text are emptied.
            f.btFiltro.PerformClick()
            Assert.Null(f.DGV1.DataSource)
            Assert.True(f.cbFirmas.Enabled)
            Assert.False(f.Label2.Visible OrElse f.Label3.Visible)
            Assert.Equal("", f.lblSituacao.Text)
            f.rbPendentes.Checked = True
            f.cbFirmas.SelectedValue = 2
            f.btFiltro.PerformClick()
            ' Company 2's only event is its S-2221, pending.
            Assert.Equal("2221 OUTRA Não enviado.", Grade(f))
            Assert.Equal("", f.lblSituacao.Text)
            ' Filtering and clearing never raise a message box.
            Assert.Empty(d.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Grade_SelecionaTodosTextoDaCelulaEHistorico()
        Ev("2221", "ZE", 1, #3/1/2026#, 401)
        ' ZE's S-2221 envelope gets an observation and XML, which the OBSERVAÇÃO dialog and
        ' Historico must show.
        Sql("UPDATE esocial.esocial_envelope_s2221 SET ocorrencias = 'Erro 123', evento_xml = '<x/>'")
        Ev("2240", "ZECA", 1, #3/1/2026#, 401)
        Sql("UPDATE esocial.esocial_envelope_s2240 SET evento_xml = '<y/>'")
        Using d As New Dialogos, f = Filtra(1, 1)
            ' The select-all box sets every row's selection cell, both when unchecking and when
            ' checking.
            f.ckSelecionaTodos.Checked = False
            Assert.All(f.DGV1.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.False(CBool(r.Cells(f.seleciona_cln.Index).Value)))
            f.ckSelecionaTodos.Checked = True
            Assert.All(f.DGV1.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.True(CBool(r.Cells(f.seleciona_cln.Index).Value)))

            Dim vistos As New List(Of String)
            ' Descricao_Form entries are recorded as the title part after "|" plus the text.
            ' Historico entries are recorded as the info label, with line breaks turned into
            ' spaces, plus the first row's Column7.
            d.Ao = Sub(x)
                       If TypeOf x Is Descricao_Form Then vistos.Add(x.Text.Split("|"c)(1).Trim() & ": " & CType(x, Descricao_Form).DescricaoTextBox.Text)
                       If TypeOf x Is Historico Then vistos.Add(CType(x, Historico).InfoLabel.Text.Replace(vbCrLf, " ") & ": " & CType(x, Historico).Dgv.Rows(0).Cells(CType(x, Historico).Column7.Index).Value)
                   End Sub
            Clica(f.DGV1, "CellClick", f.obs_cln.Index)
            Clica(f.DGV1, "CellClick", f.status_cln.Index)
            ' Historico opens for the current row, so each row is made current before the button
            ' is clicked.
            For Each r As DataGridViewRow In f.DGV1.Rows
                f.DGV1.CurrentCell = r.Cells(f.funcionario_cln.Index)
                f.BtHistorico.PerformClick()
            Next
            Assert.Equal({"OBSERVAÇÃO: Erro 123", "STATUS: Em processamento.", "Funcionário: ZE Evento: 2221 Codigo: 1: <x/>", "Funcionário: ZECA Evento: 2240 Codigo: 103: <y/>"}, vistos)
        End Using
    End Sub

    ''' <summary>
    ''' Under MONO_IOMAP, Mono's File.Exists looks a "C:\..." path up by its literal name while its
    ''' other calls map it to C:/...; a link under the literal name lets File.Exists see the mapped file.
    ''' </summary>
    Private Shared Sub Liga(mapeado As String)
        ' Replacing "/" with "\" gives the literal name that File.Exists looks up. For example,
        ' "C:/Recursos/x" becomes "C:\Recursos\x", which links to the real path.
        symlink(Path.GetFullPath(mapeado), mapeado.Replace("/", "\"))
    End Sub

    ''' <summary>
    ''' The POSIX symlink call from libc, with the target first and the new link name second.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function symlink(alvo As String, nome As String) As Integer
    End Function

    <Fact>
    Public Sub Abrir_LogoSoQuandoFaltaOuMaisAntigo()
        ' The logo is dated one day back, so the first open writes it and later opens compare
        ' against that date.
        Sql("INSERT INTO documentos_sistema VALUES ('LOGO', 'logo-teste.png', :p1, :p2)", New Byte() {1, 2}, Now.AddDays(-1))
        Using d As New Dialogos
            Abre(1).Dispose()
            ' The opens must leave exactly one folder under the resources folder, and the logo
            ' lives there.
            Dim pasta = Directory.GetDirectories("C:/Recursos").Single()
            ' Without the link, File.Exists would not see the first copy, and the next open would
            ' rewrite it regardless of its date.
            Liga(pasta)
            Sql("UPDATE documentos_sistema SET arquivo = :p1", New Byte() {3})
            Abre(1).Dispose()
            ' The bytes changed but the date did not, so the existing file is kept.
            Assert.Equal(New Byte() {1, 2}, File.ReadAllBytes(pasta & "/logo-teste.png"))
            Sql("UPDATE documentos_sistema SET data_inclusao = :p1", Now.AddDays(1))
            Abre(1).Dispose()
            ' Once the database date is newer than the file, the next open overwrites the file
            ' with the new bytes.
            Assert.Equal(New Byte() {3}, File.ReadAllBytes(pasta & "/logo-teste.png"))
        End Using
    End Sub

    <Fact>
    Public Sub Certificado_PadraoDoBancoPastaEMostraEsconde()
        ' The transmitter number and the XML folder stored in the database become the window's
        ' defaults.
        Sql("UPDATE esocial.esocial_parametros SET valor = '12345678000195' WHERE parametro = 'ideTransmissor_nrInsc'")
        Sql("UPDATE empresa SET local_esocial = '/tmp/xml'")
        Using d As New Dialogos, f = Abre(1)
            Assert.True(f.rbProducaoRestrita.Checked AndAlso f.rbCNPJ.Checked)
            Assert.Equal("12345678000195", f.maskCnpjCpf.Text)
            Assert.Equal("/tmp/xml", f.txtLocaleSocial.Text)
            Assert.Contains("EMPRESA TESTE:12345678000195", f.cbCertificado.Text)
            Assert.False(f.GroupBox2.Visible)
            ' The button toggles the certificate group and changes its own caption to match.
            f.BtHideShowCert.PerformClick()
            Assert.True(f.GroupBox2.Visible)
            Assert.Equal("Esconder Certificado", f.BtHideShowCert.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Certificado_UsuarioAppGravaELeConfiguracao()
        Using d As New Dialogos
            Using f = Abre(2)
                Assert.True(f.rbProducaoRestrita.Checked AndAlso f.rbCNPJ.Checked)
                ' The first click enters edit mode and disables GroupBox1. The second click saves
                ' the settings and enables it again.
                f.AlterarCertificadoButton.PerformClick()
                Assert.False(f.GroupBox1.Enabled)
                f.rbProducao.Checked = True
                f.maskCnpjCpf.Text = "98765432000198"
                f.txtLocaleSocial.Text = "/tmp/xml"
                f.AlterarCertificadoButton.PerformClick()
                Assert.True(f.GroupBox1.Enabled)
            End Using
            Dim ini = Directory.GetFiles("C:/Recursos", "*.ini", SearchOption.AllDirectories).Single()
            ' The saved fields are separated by "|". The production choice and the CNPJ choice
            ' each come out as 1, followed by the document and a trailing empty field.
            Assert.Equal("/tmp/xml|1||1|98765432000198|", File.ReadAllText(ini).Trim())
            ' The rewritten file keeps 1 in the second field but has 2 in the fourth, which the
            ' window reads as the CPF choice. It also carries the serial, which selects the test
            ' certificate.
            File.WriteAllText(ini, "/tmp/xml2|1|" & Serial & "|2|12345678901|")
            ' The link lets the second open find the rewritten .ini through File.Exists.
            Liga(ini)
            Using f = Abre(2)
                Assert.True(f.rbProducao.Checked AndAlso f.rbCPF.Checked)
                Assert.Equal("/tmp/xml2", f.txtLocaleSocial.Text)
                Assert.Equal("12345678901", f.maskCnpjCpf.Text)
                Assert.Contains("EMPRESA TESTE", f.cbCertificado.Text)
            End Using
        End Using
    End Sub

    ''' <summary>Two S-2221 of company 1 (it signs): ZE's, ready, and ZECA's, whose worker has no matricula.</summary>
    Private Shared Sub Toxicologicos()
        ' Company 1 gets tipoxml 'C' and cgccpfcnpj '1'. The test name and the second message box
        ' show these events being prepared and made ready to send from the window.
        Sql("UPDATE firmas SET cgccpfcnpj = '1', tipoxml = 'C' WHERE codfirma = 1")
        Sql("INSERT INTO pacientes (codpaci, nome, cic) VALUES (1, 'ZE', '12345678909'), (2, 'ZECA', '98765432100')")
        Sql("INSERT INTO funcionarios (codfuncionario, codpaci, codfirma, matricula, codigo_categoria_trabalhador, resultado_aso_esocial, resultado_exame_esocial) VALUES (1, 1, 1, 'M1', 101, TRUE, TRUE), (2, 2, 1, NULL, 101, TRUE, TRUE)")
        Sql("INSERT INTO esocial.esocial_s2221 (id, funcionario_id, nrrecibo, dtexame, cnpjlab, codseqexame, nmmed) VALUES (1, 1, '', :p1, '11222333000181', 'AB123456789', 'Ana'), (2, 2, '', :p1, '11222333000181', 'AB123456780', 'Ana')", #2/3/2026#)
    End Sub

    <Fact>
    Public Sub Preparar_EmpresaMarcaLinhasECancelar()
        Toxicologicos()
        Using d As New Dialogos, f = Filtra(1, 1)
            ' Preparing marks each row. ZE's row is ready, and ZECA's row, whose worker has no
            ' matricula, carries the builder's message in its observation cell.
            f.btPreparar.PerformClick()
            Assert.Equal("2221 ZE Aguardando Envio.|2221 ZECA Erro.", Grade(f))
            Assert.Equal("Evento 2221 (Toxicológico) aceita somente matrícula. Preencha a matrícula.", f.DGV1.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells(f.status_cln.Index).Value = "Erro.").Cells(f.obs_cln.Index).Value)
            Assert.Equal({"Arquivo(s) com erro(s)." & vbCrLf & "Será encaminhado somente os corretos.", "Eventos prontos para serem enviados."}, d.Textos)
            Assert.True(f.btEnviar.Enabled AndAlso Not f.btPreparar.Enabled)
            ' The progress bar ends at 2, one step for each row prepared.
            Assert.Equal(2, f.PB1.Value)
            Assert.False(f.PnAguarde.Visible)
            ' Cancelling restores the buttons to their state before preparing.
            f.btCancelar.PerformClick()
            Assert.True(f.btPreparar.Enabled AndAlso Not f.btEnviar.Enabled)
        End Using
    End Sub

    ''' <summary>A finished ASO of ZE (from Toxicologicos) with a performed exam and its doctor.</summary>
    Private Shared Sub Aso()
        Sql("INSERT INTO tpaso (codtpaso, nome, esocial) VALUES (1, 'ASO', 0)")
        Sql("INSERT INTO tpexame (codtpexame, nome, esocial, esocial_obsproc) VALUES (1, 'Audiometria', 281, '')")
        Sql("INSERT INTO medicos (codmedico, nome, crm, ufcrm) VALUES (1, 'Ana Souza', '12345', 'SP')")
        Sql("INSERT INTO asos (codaso, codpaciente, codfirma, codfuncionario, codtpaso, codmedex, data, finalizado, apto, esocial) VALUES (1, 1, 1, 1, 1, 1, :p1, :p1, TRUE, '')", #2/3/2026#)
        Sql("INSERT INTO corpoasos (codaso, codtpexame, data, realizado, resultado) VALUES (1, 1, :p1, TRUE, 1)", #2/3/2026#)
    End Sub

    <Theory>
    <InlineData("C", "Eventos prontos para serem enviados. Informe a Empresa.")>
    <InlineData("N", "Arquivo(s) criado(s) em ")>
    Public Sub Preparar_EmpresaQueNaoAssinaOuQueEnvia(envioxml As String, aviso As String)
        Toxicologicos()
        Aso()
        ' The company's tipoxml follows envioxml, 'C' or 'N'. Mail to the company is switched on,
        ' so the 'N' case sends the S-2220 by mail.
        Sql("UPDATE firmas SET tipoxml = :p1, envioxml = :p2, emailesocial = 'rh@alfa.com.br', enviareventoempresa = TRUE WHERE codfirma = 1", If(envioxml = "C", "C", "N"), envioxml)
        ' Only ZE's S-2221 remains, so both rows prepare without error.
        Sql("DELETE FROM esocial.esocial_s2221 WHERE id = 2")
        Using d As New Dialogos, f = Filtra(1, 1)
            f.btPreparar.PerformClick()
            Assert.Equal("2220 ZE Aguardando Envio.|2221 ZE Aguardando Envio.", Grade(f))
            Assert.StartsWith(aviso, d.Textos.Last())
            ' In both cases sending from the window stays disabled.
            Assert.False(f.btEnviar.Enabled)
            If envioxml = "C" Then
                ' In the 'C' case, the ASO is flagged as ready for the company, and only the
                ' single message box appears.
                Assert.Equal(True, Sql("SELECT pronto FROM esocial.esocial_s2220_pronto_envio WHERE codaso = 1"))
                Assert.Equal(1, d.Textos.Count)
            Else
                Assert.Equal("rh@alfa.com.br", Sql("SELECT email FROM envioemail WHERE nrevento = 2220"))
                Assert.Contains("Envio do evento 2221 por email, não foi configurado.", d.Textos)
                ' In the 'N' case, the ASO gets an email row instead of a ready flag, and the
                ' S-2221 warns that it has no mail set up.
                Assert.Null(Sql("SELECT pronto FROM esocial.esocial_s2220_pronto_envio"))
            End If
        End Using
    End Sub

    <Fact>
    Public Sub Enviar_ConsultarLotesEImprimir()
        Toxicologicos()
        Using d As New Dialogos, f = Filtra(1, 1)
            f.btPreparar.PerformClick()
            ' Only messages raised by sending are counted from here on.
            d.Textos.Clear()
            f.btEnviar.PerformClick()
            Assert.StartsWith("Envelope(s) enviado(s):" & vbCrLf & vbCrLf & "Protocolo: ", Assert.Single(d.Textos))
            ' The sent event leaves the pending view. ZECA, which failed preparation, stays there.
            Assert.Equal("2221 ZECA Não enviado.", Grade(f))
            Assert.True(f.btPreparar.Enabled AndAlso Not f.btEnviar.Enabled)
            f.rbProcessamento.Checked = True
            Assert.Equal("2221 ZE Em processamento.", Grade(f))

            d.Textos.Clear()
            ' Consulting lots raises the S-2221 mail warning and a summary naming the envelope's
            ' protocol. The event then leaves the processing view.
            f.btConsultarLotes.PerformClick()
            Dim protocolo = Sql("SELECT protocolo FROM esocial.esocial_envelope")
            Assert.Equal({"Envio do evento 2221 por email, não foi configurado.", "1 Lote(s) Processado(s)." & vbCrLf & "  - " & protocolo & vbCrLf & "0 Lote(s) Não Processado(s)."}, d.Textos)
            Assert.Equal("", Grade(f))
            f.rbEnviados.Checked = True
            ' In the sent view, the observation cell holds the receipt.
            Assert.StartsWith("Nr. Recibo: ", f.DGV1.Rows(0).Cells(f.obs_cln.Index).Value)
            Assert.False(f.PnAguarde.Visible)

            Dim relatorio As String = Nothing
            ' The report form opens with company 1 selected and status index 2.
            d.Ao = Sub(x) relatorio = CType(x, Relatorio_Form).ComboBoxFirma.SelectedValue & " " & CType(x, Relatorio_Form).ComboBoxStatus.SelectedIndex
            f.ButtonImprimir.PerformClick()
            Assert.Equal("1 2", relatorio)
        End Using
    End Sub

    <Fact>
    Public Sub Avulsos_UsuarioAppListaPreparaEEnvia()
        Sql("UPDATE firmas SET cgccpfcnpj = '1' WHERE codfirma = 1")
        ' Person 1 belongs to operator 2 and person 2 to operator 1. Only operator 2's person and
        ' ASO may appear below.
        Sql("INSERT INTO eventos_avulsos.pessoas (codigo, nome, cpf, codoperador) VALUES (1, 'AVULSO', '12345678909', 2), (2, 'DE OUTRO', '98765432100', 1)")
        Sql("INSERT INTO tpaso (codtpaso, nome, esocial) VALUES (1, 'ASO', 0)")
        Sql("INSERT INTO medicos (codmedico, nome, crm, ufcrm) VALUES (1, 'Ana Souza', '12345', 'SP')")
        Sql("INSERT INTO eventos_avulsos.s2220 (codigo, codigo_pessoa, nrrecibo, tpinsc, nrinsc, matricula, codcateg, tipoaso, dtaso, resaso, codigo_medico, resultado_aso, resultado_exame, codoperador, data_ultima_alteracao, modulo) VALUES (1, 1, '', 1, '12345678000195', 'M1', 101, 1, :p1, TRUE, 1, TRUE, TRUE, 2, now(), ''), (2, 2, '', 1, '12345678000195', 'M2', 101, 1, :p1, TRUE, 1, TRUE, TRUE, 1, now(), '')", #2/3/2026#)
        Sql("INSERT INTO eventos_avulsos.s2220_exames VALUES (1, 1, :p1, 295, '', 0, 1)", #2/3/2026#)
        ' Filtering with company 0 lists the standalone events of the operator's people.
        Using d As New Dialogos, f = Filtra(2, 0)
            Assert.Equal("2220 AVULSO Não enviado.", Grade(f))
            f.AlterarCertificadoButton.PerformClick()
            Dim c = Assinatura.EscolherCertificado(Serial)
            ' The combo is given a single entry for the test certificate, holding its certificate,
            ' key and description, as the window reads them when saving.
            f.cbCertificado.DataSource = New List(Of Object) From {New With {.Cert = c, .Key = Assinatura.LerDispositivo(c, ""), .Desc = c.SubjectName.Name}}
            f.AlterarCertificadoButton.PerformClick()
            d.Textos.Clear()
            f.btPreparar.PerformClick()
            ' The standalone ASO prepares with the single ready message.
            Assert.Equal({"Eventos prontos para serem enviados."}, d.Textos)
            f.btEnviar.PerformClick()
            ' Sending links the standalone S-2220 to exactly one envelope.
            Assert.Equal(1L, Sql("SELECT count(*) FROM esocial.esocial_envelope_s2220_avulso WHERE cods2220 = 1"))
            f.rbProcessamento.Checked = True
            Assert.Equal("2220 AVULSO Em processamento.", Grade(f))
        End Using
    End Sub

    ''' <summary>The host's owner form: keeps what the grid asked it to open.</summary>
    Public Class Dono
        Inherits Form
        ''' <summary>
        ''' Records each request, in order, as "kind code".
        ''' </summary>
        Public ReadOnly Pedidos As New List(Of String)
        Public Sub AbreS2221(Codigo As Integer)
            Pedidos.Add("S2221 " & Codigo)
        End Sub
        Public Sub AbrePaciente(Codigo As Integer)
            Pedidos.Add("Paciente " & Codigo)
        End Sub
    End Class

    <Fact>
    Public Sub DuploClique_PedeAoDonoQueAbraEventoOuPaciente()
        Ev("2221", "ZE", 1, #3/1/2026#)
        Using d As New Dialogos, dono As New Dono, f As New eSocial_Form(dono, Database.Conn, 1)
            f.Show()
            f.cbFirmas.SelectedValue = 1
            f.btFiltro.PerformClick()
            ' A double-click on the event column asks the owner to open the S-2221. A double-click
            ' on the employee column asks it to open the patient, both with code 1.
            Clica(f.DGV1, "CellDoubleClick", f.EventoDisplayCln.Index)
            Clica(f.DGV1, "CellDoubleClick", f.funcionario_cln.Index)
            Assert.Equal({"S2221 1", "Paciente 1"}, dono.Pedidos)
        End Using
    End Sub
End Class
