Imports System.Windows.Forms

Public Class CadastrosTeste
    Inherits Banco

    <Fact>
    Public Sub ClassS2220_LeAsoComExames()
        ' ASO 1 is stored without codigo_respmonit, and GetS2220 turns that missing value into 0,
        ' as the next assertion shows.
        Sql("INSERT INTO eventos_avulsos.s2220 (codigo, codigo_pessoa, nrrecibo, tpinsc, nrinsc, matricula, codcateg, tipoaso, dtaso, resaso, codigo_medico, resultado_aso, resultado_exame, codoperador, data_ultima_alteracao, modulo)
VALUES (1, 2, '', 1, '12345678000195', 'M1', 101, 3, '2026-04-01', TRUE, 7, TRUE, FALSE, 5, now(), 'X')")
        ' Of the three exam rows, the first two carry 1 as their second value and the third
        ' carries 9. The list read back must hold only the first two, with the row inserted second
        ' placed ahead of the first, so the read does not follow insertion order.
        Sql("INSERT INTO eventos_avulsos.s2220_exames VALUES (20, 1, '2026-04-01', 281, 'obs', 1, 1), (10, 1, '2026-03-30', 295, '', 0, 2), (30, 9, '2026-03-30', 1, '', 0, 1)")
        Dim aso = ClassS2220.GetS2220(1)
        Assert.Equal(0, aso.CodigoRespMonit)
        Assert.Equal({295, 281}, aso.LstExames.Select(Function(x) x.ProcRealizado))
        ' A code with no stored row returns Nothing instead of raising.
        Assert.Null(ClassS2220.GetS2220(2))
    End Sub

    <Fact>
    Public Sub ClassS2240_IncluiELeAgentesEpisResponsaveis()
        ' Only the S-2240 header goes in by SQL. Agent, EPI and responsible-party rows then go
        ' through each class's own Incluir, so the test covers those writes as well as GetS2240's
        ' reads.
        Sql("INSERT INTO eventos_avulsos.s2240 (codigo, codigo_pessoa, nrrecibo, tpinsc, nrinsc, matricula, codcateg, dtinicondicao, infoamb_localamb, infoamb_dscsetor, infoamb_tpinsc, infoamb_nrinsc, dscativdes, obscompl)
VALUES (1, 2, '', 1, '12345678000195', 'M1', 101, '2026-01-05', 1, 'Setor', 1, '12345678000195', 'Ativ', '')")
        ' The description mixes an apostrophe and an accented letter, and both must survive
        ' Incluir and the read back unchanged.
        Dim ag As New ClassS2240.AgNoc With {.Codigo_s2240 = 1, .Codagnoc = "01.01.001", .Dscagnoc = "Ruído d'água", .Tpaval = 1, .Intconc = "85",
            .Limtol = "", .Unmed = 1, .Tecmedicao = "NHO", .Utilizepc = 2, .Eficepc = "S"c, .Utilizepi = 2, .Eficepi = "N"c, .Epicompl_preenche = True,
            .Medprotecao = "S"c, .Condfuncto = "S"c, .Usoinint = "S"c, .Przvalid = "S"c, .Periodictroca = "S"c, .Higienizacao = "S"c, .Nrprocjud = ""}
        ' Incluir must set ag.Codigo, because the EPI on the next line links to the agent by that
        ' code.
        ag.Incluir()
        Call New ClassS2240.Epi With {.Codigo_s2240_agnoc = ag.Codigo, .Docaval = "CA 123", .Dscepi = "Protetor"}.Incluir()
        Call New ClassS2240.RespReg With {.Codigo_s2240 = 1, .Medico_respreg = 9}.Incluir()

        Dim s = ClassS2240.GetS2240(1)
        Dim a = Assert.Single(s.LstAgNoc)
        Assert.Equal(ag.Codigo, a.Codigo)
        Assert.Equal("Ruído d'água", a.Dscagnoc)
        Assert.Equal("N"c, a.Eficepi)
        Assert.True(a.Epicompl_preenche)
        Assert.Equal("CA 123", Assert.Single(a.LstEpi).Docaval)
        Assert.Equal(9, Assert.Single(s.LstRespReg).Medico_respreg)
        ' Nothing was written for the end date, and it reads back as Nothing rather than as a
        ' default date.
        Assert.Null(s.DtFimCondicao)
        Assert.Null(ClassS2240.GetS2240(2))
    End Sub

    <Fact>
    Public Sub Historico_ListaCadaEventoEMostraXml()
        ' One envelope carries the protocol and status that every event below shares. Each
        ' per-event table links its row to envelope 1.
        Sql("INSERT INTO esocial.esocial_envelope (codigo, protocolo, envio_datahora, envio_codstatus) VALUES (1, 'P1', '2026-05-01 10:00', 201)")
        Sql("INSERT INTO esocial.esocial_envelope_s2210 (codigo_envelope, s2210_id, id, evento_xml) VALUES (1, 11, 'ID1', '<a/>')")
        Sql("INSERT INTO esocial.esocial_envelope_s2220 (codigo, codigo_envelope, codaso, id, evento_xml) VALUES (1, 1, 12, 'ID2', '<b/>')")
        Sql("INSERT INTO esocial.esocial_envelope_s2221 (codigo_envelope, s2221_id, id, evento_xml) VALUES (1, 13, 'ID3', '<c/>')")
        ' The S-2240 envelope row points at esocial_s2240 row 5, not at the worker, so Historico
        ' for 2240 is opened with 5.
        Sql("INSERT INTO esocial.esocial_s2240 (codigo, codfuncionario) VALUES (5, 14)")
        Sql("INSERT INTO esocial.esocial_envelope_s2240 (codigo, codigo_envelope, codigo_esocial_s2240, id, evento_xml) VALUES (1, 1, 5, 'ID4', '<d/>')")
        Sql("INSERT INTO esocial.esocial_envelope_eventos (codigo_envelope, id, evento_xml) VALUES (1, 'ID5', '<e/>')")
        Sql("INSERT INTO esocial.esocial_envelope_eventos_s3000 VALUES (1, 15)")
        ' Each tuple holds the event number, the code Historico is opened with, the expected id
        ' and the XML that the detail dialog must show.
        For Each c In {(2210, 11, "ID1", "<a/>"), (2220, 12, "ID2", "<b/>"), (2221, 13, "ID3", "<c/>"), (2240, 5, "ID4", "<d/>"), (3000, 15, "ID5", "<e/>")}
            ' Dialogos must be running before the click, because the XML opens in a modal
            ' Descricao_Form that would otherwise block the test.
            Using h As New Historico(c.Item1, c.Item2), d As New Dialogos
                Dim linha = Assert.Single(h.Dgv.Rows.Cast(Of DataGridViewRow))
                Assert.Equal(c.Item3, linha.Cells(h.Column3.Index).Value)
                Assert.Equal("101 - Em processamento.", linha.Cells(h.Column12.Index).Value)
                Dim xml As String = Nothing
                ' Ao copies the text box while the form is still open, before Dialogos closes it.
                d.Ao = Sub(f) xml = CType(f, Descricao_Form).DescricaoTextBox.Text
                h.Show()
                h.Dgv.CurrentCell = linha.Cells(h.Column9.Index)
                Clica(h.Dgv, "CellClick", h.Column9.Index)
                Assert.Equal(c.Item4, xml)
            End Using
        Next
        ' An event number outside the five handled above fails in the Historico constructor with
        ' this message.
        Assert.Equal("Evento invalido.", Assert.Throws(Of Exception)(Function() New Historico(2230, 1)).Message)
    End Sub
End Class
