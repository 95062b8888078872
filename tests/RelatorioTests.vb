''' <summary>Relatorio_Form: the events each choice selects, as the preview shows them.</summary>
Public Class RelatorioTests
    Inherits Banco

    Public Sub New()
        ' Both companies are active: 1 is ALFA and 2 is BETA.
        Sql("INSERT INTO firmas (codfirma, nome, ativo) VALUES (:p1, :p2, :p5), (:p3, :p4, :p5)", 1, "ALFA", 2, "BETA", True)
        Sql("INSERT INTO tpaso (codtpaso, nome) VALUES (:p1, :p2)", 1, "ASO")
        ' Operators 7 and 8 may see companies 1 and 2; 9 all.
        Sql("INSERT INTO senha (codoperador, nome, empresa, ativo) VALUES (:p1, :p2, :p3, :p10), (:p4, :p5, :p6, :p10), (:p7, :p8, :p9, :p10)", 7, "RITA", "1", 8, "OTO", "2", 9, "LIA", Nothing, True)
        Dim mar = #3/10/2024#, mai = #5/20/2024#
        ' P never sent, E latest envelope in error, M in processing, S sent.
        Ev("2210", "P10", 1, mar)
        Ev("2210", "E10", 1, mar, 201, 401)
        Ev("2210", "M10", 1, mar, 101)
        Ev("2210", "S10", 1, mai, 401, 201)
        Ev("2220", "P20", 1, mar)
        Ev("2220", "E20", 1, mar, 401)
        Ev("2220", "S20", 1, mar, 201)
        Ev("2221", "M21", 1, mar, 101)
        Ev("2240", "P40", 1, mar)
        Ev("2240", "E40", 1, mai, 402)
        Ev("2240", "S40", 1, mar, 201)
        Ev("2210", "S10b", 2, mar, 201)
        ' S20p and S40p carry Nothing as company. They show only when company 0 is chosen in the
        ' theory below.
        Ev("2220", "S20p", Nothing, mar, 201)
        Ev("2240", "S40p", Nothing, mar, 201)
        Ev("a2220", "A20", 7, mar, 201)
        Ev("a2240", "A40", 7, mar)
        Ev("a2240", "E40a", 7, mar, 401)
        Ev("a2220", "B20", 8, mar, 201)
        ' X20 is the only 2220 of company 2. With its ASO type cleared, it is listed as "2220 X20"
        ' without the "ASO - " prefix.
        Ev("2220", "X20", 2, mar, 401)
        Sql("UPDATE asos SET codtpaso = NULL WHERE codfirma = :p1", 2) ' an ASO of no type
    End Sub

    Private Shared Function Grade(f As Windows.Forms.Form, nome As String) As Windows.Forms.DataGridView
        ' Searches nested controls of the preview's report viewer by name. The cast fails on any
        ' other form type, and indexing an empty Find result throws IndexOutOfRangeException.
        Return DirectCast(f, FormReportView).ReportViewer1.Controls.Find(nome, True)(0)
    End Function

    ''' <summary>Shows the form, clicks Visualizar and gives the preview's rows as "evento nome|...", sorted.</summary>
    Private Shared Function Linhas(f As Relatorio_Form, Optional ao As Action(Of Windows.Forms.Form) = Nothing) As String
        ' Set in the Ao callback when the preview opens; it stays Nothing if no preview appears.
        Dim r As String = Nothing
        Using d As New Dialogos()
            d.Ao = Sub(p)
                       ' Each grid row becomes "Evento Funcionario", and the rows are sorted
                       ' before joining, so the expected strings do not depend on grid order.
                       r = String.Join("|", Grade(p, "DataSetDados").Rows.Cast(Of Windows.Forms.DataGridViewRow).Select(Function(l) l.Cells("Evento").Value & " " & l.Cells("Funcionario").Value).OrderBy(Function(s) s))
                       ao?.Invoke(p)
                   End Sub
            f.Show()
            f.ButtonImprimir.PerformClick()
            ' Any message box text fails the test here, including the empty-data warning.
            Assert.Empty(d.Textos)
        End Using
        Return r
    End Function

    <Theory>
    <InlineData(9, False, 1, 0, False, "2210 E10|2210 P10|2220 ASO - E20|2220 ASO - P20|2240 E40|2240 P40")>
    <InlineData(9, False, 1, 0, True, "2210 E10|2220 ASO - E20")>
    <InlineData(9, False, 1, 1, False, "2210 M10|2221 M21")>
    <InlineData(9, False, 1, 2, False, "2210 S10|2220 ASO - S20|2240 S40")>
    <InlineData(9, False, 0, 2, False, "2220 ASO - S20p|2240 S40p")>
    <InlineData(9, False, 2, 0, False, "2220 X20")>
    <InlineData(7, False, -1, 2, False, "2210 S10|2220 ASO - A20|2220 ASO - S20|2240 S40")>
    <InlineData(7, True, 0, 2, False, "2220 ASO - A20")>
    <InlineData(7, True, 0, 0, False, "2240 A40|2240 E40a")>
    Public Sub Relatorio_ListaOsEventosDaEscolha(codoperador As Integer, app As Boolean, firma As Integer, status As Short, periodo As Boolean, esperado As String)
        Operador.CodigoUsuario = codoperador
        Operador.UsuarioQuavetixApp = app
        Using f As New Relatorio_Form
            ' Company 1 with status 0 lists the P and E rows but none of the M or S rows.
            f.CarregaFirmas(firma, status)
            If periodo Then
                ' With a March period, company 1 and status 0 keep only E10 and E20. E40 falls in
                ' May, and the P rows drop out too.
                f.DateTimePickerDe.Value = #3/1/2024#
                f.DateTimePickerAte.Value = #3/31/2024#
                f.RadioButtonPeriodo.Checked = True
            End If
            ' Operator 7 with company -1 and status 2 sees only company 1's sent events, plus its
            ' own A20 but not operator 8's B20.
            Assert.Equal(esperado, Linhas(f))
        End Using
    End Sub

    <Theory>
    <InlineData(7, 0, "2240 A40|2240 E40a")>
    <InlineData(-1, 2, "2220 A20|2220 B20")>
    Public Sub SemVinculo_ListaOsEventosAvulsosDoOperador(escolhido As Integer, status As Short, esperado As String)
        Operador.CodigoUsuario = 9
        Operador.UsuarioQuavetixApp = False
        Using f As New Relatorio_Form
            f.CarregaFirmas(-1, status)
            ' In SemVinculo mode the combo value picks the operator whose avulso events are
            ' listed. 7 gives A40 and E40a; -1 gives both A20 and B20, without the "ASO - "
            ' prefix.
            f.RadioButtonSemVinculo.Checked = True
            f.ComboBoxFirma.SelectedValue = escolhido
            Assert.Equal(esperado, Linhas(f))
        End Using
    End Sub

    <Fact>
    Public Sub SemDados_AvisaENaoAbrePrevia()
        Operador.CodigoUsuario = 9
        Operador.UsuarioQuavetixApp = False
        Using f As New Relatorio_Form, d As New Dialogos()
            ' Company 2 with status 1 matches nothing, so the warning appears and the failing Ao
            ' callback must never run.
            f.CarregaFirmas(2, 1)
            d.Ao = Sub(p) Assert.Fail("preview opened")
            f.Show()
            f.ButtonImprimir.PerformClick()
            Assert.Equal({"Sem dados para impressão."}, d.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub Previa_MostraFiltroELinhas()
        Operador.CodigoUsuario = 9
        Operador.UsuarioQuavetixApp = False
        Using f As New Relatorio_Form
            f.CarregaFirmas(-1, 2)
            Dim filtro As String = Nothing
            Assert.Equal("2210 S10|2210 S10b|2220 ASO - S20|2220 ASO - S20p|2240 S40|2240 S40p",
                         Linhas(f, Sub(p) filtro = Grade(p, "DataSetCorpo").Rows(0).Cells("Filtro").Value))
            ' The filter line names all companies and renders status 2 with spaced letters.
            Assert.Equal("Filtro: Todas as Empresas | E n v i a d o s", filtro)
        End Using
    End Sub

End Class
