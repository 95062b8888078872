Imports System.Windows.Forms

''' <summary>The window as the host opens it: ShowForm and eSocial_Form with its controller.</summary>
Public Class JanelaTeste
    Inherits Banco

    Private Shared ReadOnly Serial As String = Environment.GetEnvironmentVariable("RALVANIA_TEST_CERT")

    Public Sub New()
        If Directory.Exists("C:/Recursos") Then Directory.Delete("C:/Recursos", True)
        Sql("UPDATE esocial.esocial_parametros SET valor = :p1 WHERE parametro = 'Certificado'", Serial)
        Sql("INSERT INTO firmas (codfirma, nome, cgc, ativo, situacao) VALUES (:p1, :p2, :p3, :p7, :p4), (:p5, :p6, '', :p7, NULL)", 1, "alfa", "12.345.678/0001-95", 2, 2, "BETA", True)
        Sql("INSERT INTO senha (codoperador, nome, empresa, ativo) VALUES (1, 'ANA', NULL, TRUE), (2, 'APP', '1', TRUE)")
    End Sub

    Private Shared Function Abre(operador As Integer) As eSocial_Form
        Dim f As New eSocial_Form(Nothing, Database.Conn, operador)
        f.Show()
        Return f
    End Function

    Private Shared Function Empresas(f As eSocial_Form) As String
        Return String.Join("|", f.cbFirmas.Items.Cast(Of Object).Select(Function(x) x.Desc))
    End Function

    Private Shared Function Grade(f As eSocial_Form) As String
        Return String.Join("|", f.DGV1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(f.EventoDisplayCln.Index).Value & " " & r.Cells(f.funcionario_cln.Index).Value & " " & r.Cells(f.status_cln.Index).Value).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub Abrir_OperadorDesconhecido_AvisaSemJanela()
        Using d As New Dialogos
            Dim aberta As Boolean
            d.Ao = Sub(f) aberta = True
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
            Assert.Equal({"evtCAT.xsd", "evtExclusao.xsd", "evtExpRisco.xsd", "evtMonit.xsd", "evtToxic.xsd", "tipos.xsd", "xmldsig-core-schema.xsd"}, xsds)
            Assert.Equal(New Byte() {1, 2}, File.ReadAllBytes(Directory.GetFiles("C:/Recursos", "logo-teste.png", SearchOption.AllDirectories).Single()))
            Assert.Equal("logo-teste.png", Biblioteca.FileNameLogo)
        End Using
    End Sub

    <Fact>
    Public Sub Empresas_PendentesTodasEUsuarioApp()
        Ev("2221", "ZE", 1, #3/1/2026#)
        Using d As New Dialogos
            Using f = Abre(1)
                Assert.Equal("Particular|ALFA - 12.345.678/0001-95", Empresas(f))
                f.rbEmpresasTodas.Checked = True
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
        For Each t In {"2210", "2220", "2221", "2240"}
            Ev(t, "P" & t, 1, #3/1/2026#)
            Ev(t, "E" & t, 1, #3/1/2026#, 201, 401)
            Ev(t, "M" & t, 1, #3/1/2026#, 101)
            Ev(t, "S" & t, 1, #3/1/2026#, 401, 201)
        Next
        Ev("2221", "OUTRA", 2, #3/1/2026#)
        Exclusao(101, "P3000") : Exclusao(102, "M3000", 101) : Exclusao(103, "S3000", 201)
        Sql("INSERT INTO esoc_s1020 (codfirma, ativo, vencpcmso) VALUES (1, TRUE, :p1)", Today.AddDays(-1))
        Using d As New Dialogos, f = Abre(1)
            f.cbFirmas.SelectedValue = 1
            f.btFiltro.PerformClick()
            Assert.Equal("2210 E2210 Em processamento.|2210 P2210 Não enviado.|2220 E2220 Em processamento.|2220 P2220 Não enviado.|2221 E2221 Em processamento.|2221 P2221 Não enviado.|2240 E2240 Em processamento.|2240 P2240 Não enviado.|3000 - 2220 P3000 Não enviado.", Grade(f))
            Assert.Equal("Situação: Credenciada", f.lblSituacao.Text)
            Assert.True(f.Label2.Visible AndAlso f.Label3.Visible)
            f.rbProcessamento.Checked = True
            Assert.Equal("2210 M2210|2220 M2220|2221 M2221|2240 M2240|3000 - 2220 M3000", Grade(f).Replace(" Em processamento.", ""))
            Assert.False(f.BotoesPanel.Enabled)
            f.rbEnviados.Checked = True
            Assert.Equal("2210 S2210|2220 S2220|2221 S2221|2240 S2240|3000 - 2220 S3000", Grade(f).Replace(" Em processamento.", ""))
            f.btFiltro.PerformClick()
            Assert.Null(f.DGV1.DataSource)
            Assert.True(f.cbFirmas.Enabled)
            Assert.False(f.Label2.Visible OrElse f.Label3.Visible)
            Assert.Equal("", f.lblSituacao.Text)
            Assert.Empty(d.Textos)
        End Using
    End Sub
End Class
