''' <summary>
''' Builds the eSocial S-2210 work accident (CAT) event for one report. As in My_eSocial2221, the
''' employer and worker come from GetDadosFuncionario through the report's Funcionario_id. The
''' groups that do not depend on where the report is kept are shared with Avulso_eSocial2210.
''' </summary>
Public Class My_eSocial2210
    ''' <summary>
    ''' Friend so that the standalone S-2210 builder validates against the same schema file that
    ''' S2210 below passes to ValidarXmlDocument.
    ''' </summary>
    Friend Const XSD As String = "C:\Recursos\Quavetix\eSocial\XSD\evtCAT.xsd"

    ''' <summary>
    ''' The report loaded by S2210. EvtCAT and GetDadosFuncionario both read it, so it has to be
    ''' assigned before either of them runs.
    ''' </summary>
    Private eSocial_s2210 As Models.Esocial_s2210

    ''' <summary>
    ''' Filled by GetDadosFuncionario and read by EvtCAT and by the file name in S2210. codCateg is
    ''' an Object so that a NULL category reaches IdeVinculo as Nothing instead of zero.
    ''' </summary>
    Private tpInsc As Int16
    Private nrInsc As String
    Private nome As String
    Private cpfTrab As String
    Private matricula As String
    Private codCateg As Object
    ''' <summary>
    ''' Set at the start of S2210. EvtCAT takes TpAmb from it for ideEvento.
    ''' </summary>
    Private Certificado As Certificado
    ''' <summary>
    ''' After a build this holds the serialized document, which is signed when AssinaXML is set.
    ''' After a failed build it is Nothing.
    ''' </summary>
    Public oDoc As XmlDocument

    ''' <summary>
    ''' Uses only instance state, so it is valid only after S2210 has loaded the report and
    ''' GetDadosFuncionario has filled the employer and worker fields.
    ''' </summary>
    Private Function EvtCAT() As eSocial2210_2026_07_01.eSocialEvtCAT
        Return New eSocial2210_2026_07_01.eSocialEvtCAT With {
            .Id = Biblioteca.IDeSocial(tpInsc, nrInsc),
            .ideEvento = IdeEvento(eSocial_s2210.Nrrecibo, Certificado.TpAmb),
            .ideEmpregador = New eSocial2210_2026_07_01.T_ideEmpregador With {.tpInsc = tpInsc, .nrInsc = nrInsc},
            .ideVinculo = IdeVinculo(cpfTrab, matricula, codCateg),
            .cat = Cat(eSocial_s2210)
        }
    End Function

    ''' <summary>
    ''' Shared so that both S-2210 builders produce the same ideEvento. procEmi and verProc are
    ''' fixed, and only the environment and the receipt vary.
    ''' </summary>
    Friend Shared Function IdeEvento(Nrrecibo As String, TpAmb As Short) As eSocial2210_2026_07_01.T_ideEvento_trab
        Dim _IdeEvento = New eSocial2210_2026_07_01.T_ideEvento_trab With {
            .tpAmb = TpAmb,
            .procEmi = eSocial2210_2026_07_01.TS_procEmi.Item1,
            .verProc = "2.4.02"
        }
        ' A receipt number marks the event as a rectification of the one with that receipt.
        If String.IsNullOrWhiteSpace(Nrrecibo) Then
            ' A receipt that is Nothing, empty or only spaces gives Item1, and nrRecibo stays
            ' unset.
            _IdeEvento.indRetif = eSocial2210_2026_07_01.TS_indRetif.Item1
        Else
            _IdeEvento.indRetif = eSocial2210_2026_07_01.TS_indRetif.Item2
            ' The receipt is trimmed before it is sent, so "  123 " becomes "123".
            _IdeEvento.nrRecibo = Nrrecibo.Trim
        End If
        Return _IdeEvento
    End Function

    ''' <summary>
    ''' The registration number takes precedence; the category is sent only without it.
    ''' </summary>
    Friend Shared Function IdeVinculo(Cpf As String, Matricula As String, CodCateg As Object) As eSocial2210_2026_07_01.T_ideVinculo_sst
        ' cpfTrab is set in every case. Only one of matricula and codCateg is added.
        Dim _IdeVinculo = New eSocial2210_2026_07_01.T_ideVinculo_sst With {.cpfTrab = Cpf}
        ' A registration number that holds only spaces counts as absent, so the category is used
        ' instead.
        If Not String.IsNullOrWhiteSpace(Matricula) Then
            _IdeVinculo.matricula = Matricula.Trim
        ElseIf Not IsNothing(CodCateg) Then
            _IdeVinculo.codCateg = CodCateg
        Else
            ' Neither value is present. The exception ends the build before any folder or XML is
            ' produced.
            Throw New Exception("Preencha a Matrícula ou a Categoria do Funcionário.")
        End If
        Return _IdeVinculo
    End Function

    ''' <summary>
    ''' R is a Models.Esocial_s2210 or a Models.ClassS2210, whose properties carry the same columns
    ''' under the same names. An optional element is written only when the report holds it.
    ''' </summary>
    Friend Shared Function Cat(R As Object) As eSocial2210_2026_07_01.eSocialEvtCATCat
        ' R is late-bound, so every property below is looked up at run time. A property missing on
        ' the object passed in fails only when this line runs. Values wrapped in Texto drop blank
        ' text, and the others are copied as they come.
        Dim _Cat = New eSocial2210_2026_07_01.eSocialEvtCATCat With {
            .dtAcid = R.Dtacid,
            .tpAcid = R.Tpacid,
            .tpCat = R.Tpcat,
            .indCatObito = SN(R.Indcatobito),
            .indComunPolicia = SN(R.Indcomunpolicia),
            .codSitGeradora = R.Codsitgeradora,
            .iniciatCAT = R.Iniciatcat,
            .obsCAT = Texto(R.Obscat),
            .localAcidente = New eSocial2210_2026_07_01.eSocialEvtCATCatLocalAcidente With {
                .tpLocal = R.Tplocal,
                .dscLocal = Texto(R.Dsclocal),
                .tpLograd = Texto(R.Tplograd),
                .dscLograd = Texto(R.Dsclograd),
                .nrLograd = Texto(R.Nrlograd),
                .complemento = Texto(R.Complemento),
                .bairro = Texto(R.Bairro),
                .cep = Texto(R.Cep),
                .pais = Texto(R.Pais),
                .codPostal = Texto(R.Codpostal)
            },
            .parteAtingida = New eSocial2210_2026_07_01.eSocialEvtCATCatParteAtingida With {
                .codParteAting = R.Codparteating,
                .lateralidade = R.Lateralidade
            },
            .agenteCausador = New eSocial2210_2026_07_01.eSocialEvtCATCatAgenteCausador With {
                .codAgntCausador = R.Codagntcausador
            },
            .atestado = New eSocial2210_2026_07_01.eSocialEvtCATCatAtestado With {
                .dtAtendimento = R.Dtatendimento,
                .hrAtendimento = Hora(R.Hratendimento),
                .indInternacao = SN(R.Indinternacao),
                .durTrat = R.Durtrat,
                .indAfast = SN(R.Indafast),
                .dscLesao = R.Dsclesao,
                .dscCompLesao = Texto(R.Dsccomplesao),
                .diagProvavel = Texto(R.Diagprovavel),
                .codCID = Texto(R.Codcid),
                .observacao = Texto(R.Observacao),
                .emitente = New eSocial2210_2026_07_01.eSocialEvtCATCatAtestadoEmitente With {
                    .nmEmit = Texto(R.Nmemit),
                    .ideOC = R.Ideoc,
                    .nrOC = Texto(R.Nroc)
                }
            }
        }

        ' String elements have no Specified flag. Leaving them Nothing is what keeps them out of
        ' the XML.
        If R.Hracid IsNot Nothing Then _Cat.hrAcid = Hora(R.Hracid)
        If R.Hrstrabantesacid IsNot Nothing Then _Cat.hrsTrabAntesAcid = Hora(R.Hrstrabantesacid)
        ' Value-type elements are written only when their Specified flag is True. Assigning the
        ' value alone would not emit it.
        If R.Dtobito IsNot Nothing Then
            _Cat.dtObitoSpecified = True
            _Cat.dtObito = R.Dtobito
        End If
        If R.Ultdiatrab IsNot Nothing Then
            _Cat.ultDiaTrabSpecified = True
            _Cat.ultDiaTrab = R.Ultdiatrab
        End If
        ' A NULL leaves houveAfast out, while False is sent as N.
        If R.Houveafast IsNot Nothing Then
            _Cat.houveAfastSpecified = True
            _Cat.houveAfast = SN(R.Houveafast)
        End If

        With _Cat.localAcidente
            ' The municipality code follows the same Specified pattern. When it is NULL, codMunic
            ' is not written.
            If R.Codmunic IsNot Nothing Then
                .codMunicSpecified = True
                .codMunic = R.Codmunic
            End If
            ' Uf and Ufoc must match a TS_uf member name, or Enum.Parse throws and the event fails.
            If Not String.IsNullOrWhiteSpace(R.Uf) Then
                .ufSpecified = True
                .uf = [Enum].Parse(GetType(eSocial2210_2026_07_01.TS_uf), R.Uf)
            End If
            ' The column is used as a Boolean. When it is True, the place of the accident is
            ' identified by its own inscription, and the number is passed through
            ' Biblioteca.SoNro.
            If R.Idelocalacid Then
                .ideLocalAcid = New eSocial2210_2026_07_01.eSocialEvtCATCatLocalAcidenteIdeLocalAcid With {
                    .tpInsc = R.Tpinsc,
                    .nrInsc = Biblioteca.SoNro(R.Nrinsc)
                }
            End If
        End With

        ' ufOC is set after the initializer because it depends on the value being present. The
        ' parse follows the same TS_uf rule as uf above.
        If Not String.IsNullOrWhiteSpace(R.Ufoc) Then
            _Cat.atestado.emitente.ufOCSpecified = True
            _Cat.atestado.emitente.ufOC = [Enum].Parse(GetType(eSocial2210_2026_07_01.TS_uf), R.Ufoc)
        End If

        ' catOrigem is written only when the report refers to an earlier CAT's receipt, and that
        ' receipt is trimmed.
        If Not String.IsNullOrWhiteSpace(R.Nrreccatorig) Then
            _Cat.catOrigem = New eSocial2210_2026_07_01.eSocialEvtCATCatCatOrigem With {.nrRecCatOrig = R.Nrreccatorig.Trim}
        End If

        Return _Cat
    End Function

    ' Blank text is left out of the XML.
    Private Shared Function Texto(Valor As String) As String
        ' Nothing, "" and whitespace all return Nothing. Any other text is trimmed and then passed
        ' through RemoverAcentos.
        If String.IsNullOrWhiteSpace(Valor) Then Return Nothing
        Return Biblioteca.RemoverAcentos(Valor.Trim)
    End Function

    ' eSocial writes hours as HHMM. The loaders give them as a Date or, for an interval, a TimeSpan.
    Private Shared Function Hora(Valor As Object) As String
        ' A TimeSpan of 1:30 becomes Date.MinValue plus 1:30 and is formatted as "0130". A span of
        ' 25:00 wraps into the next day and gives "0100".
        If TypeOf Valor Is TimeSpan Then Valor = Date.MinValue.Add(Valor)
        Return Format(Valor, "HHmm")
    End Function

    ''' <summary>
    ''' Maps True to S and False to N for every yes/no element of the event.
    ''' </summary>
    Private Shared Function SN(Valor As Boolean) As eSocial2210_2026_07_01.TS_sim_nao
        Return If(Valor, eSocial2210_2026_07_01.TS_sim_nao.S, eSocial2210_2026_07_01.TS_sim_nao.N)
    End Function

    ''' <summary>
    ''' The steps run in a fixed order: certificate, report, worker, path, event, folder, XML,
    ''' signature, validation. Unlike the standalone builder, no database transaction is opened
    ''' here. The return value is the result of ValidarXmlDocument.
    ''' </summary>
    Public Async Function S2210(id As Integer, PathSalvaXML As String, AssinaXML As Boolean, Certificado As Certificado) As Task(Of Boolean)
        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        Try
            Me.Certificado = Certificado
            ' This must run before GetDadosFuncionario, which reads Funcionario_id from this
            ' report.
            eSocial_s2210 = Await Models.Esocial_s2210.GetItemAsync(id)

            Await GetDadosFuncionario()

            ' If anything before this line throws, PathSalvaXML is still the folder and
            ' ArquivoAnterior is False. File.Exists returns False for a folder, so the Catch
            ' deletes nothing.
            PathSalvaXML = Path.Combine(PathSalvaXML, nrInsc, "S-2210-" & Format(Now, "yyyyMM") & "-env-esocial-evtCAT-" & cpfTrab & "-" & nome & ".xml")
            ArquivoAnterior = File.Exists(PathSalvaXML)

            Dim obj As New eSocial2210_2026_07_01.eSocial With {
                .evtCAT = EvtCAT()
            }

            ' Creates the per-employer subfolder named after nrInsc the first time an event is
            ' built for that employer.
            If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
            End If

            oDoc = Biblioteca.SerializeToXmlDocument(obj, "http://www.esocial.gov.br/schema/evt/evtCAT/v_S_01_03_00")

            ' Signing happens before validation, so the validator receives the signed document.
            ' AssinaXML is also passed to the validator.
            If AssinaXML Then Assinatura.AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)

            Dim oValidarXML As New ValidarXML
            Return oValidarXML.ValidarXmlDocument(oDoc, PathSalvaXML, XSD, AssinaXML)
        Catch ex As Exception
            ' Cleared so that a caller never reads a document from a build that failed.
            oDoc = Nothing
            ' A failed delete is ignored so that the original exception is the one rethrown.
            Try
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then File.Delete(PathSalvaXML)
            Catch ex2 As Exception

            End Try
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses its own connection from Library.Connection.GetConnAsync instead of Database.Conn. The
    ''' LEFT JOINs keep the employee row even when the patient or firm row is missing, and in that
    ''' case those columns come back NULL.
    ''' </summary>
    Private Async Function GetDadosFuncionario() As Task
        Dim SQL As String = "SELECT
  fir.cgccpfcnpj AS tpinsc,
  fir.cgc AS nrinsc,
  pac.nome,
  pac.cic AS cpf,
  fun.matricula,
  fun.codigo_categoria_trabalhador AS codcateg
FROM public.funcionarios fun
LEFT JOIN public.pacientes pac ON pac.codpaci = fun.codpaci
LEFT JOIN public.firmas fir ON fir.codfirma = fun.codfirma
WHERE
  fun.codfuncionario = :codfuncionario
;"

        Dim _Conn = Await Library.Connection.GetConnAsync()

        Using Cmd = New Devart.Data.PostgreSql.PgSqlCommand(SQL, _Conn)

            Cmd.Parameters.Add(":codfuncionario", Devart.Data.PostgreSql.PgSqlType.Int).Value = eSocial_s2210.Funcionario_id

            Using dr = Await Cmd.ExecuteReaderAsync()
                ' If the query returns several rows, each one overwrites the fields, so the last
                ' row read wins.
                While dr.Read()
                    tpInsc = dr("tpinsc")
                    nrInsc = Biblioteca.SoNro(dr("nrinsc"))
                    nome = dr("nome")
                    cpfTrab = Biblioteca.SoNro(dr("cpf"))
                    ' DBNullToNothing turns NULL into Nothing, which is the absence that
                    ' IdeVinculo tests for.
                    matricula = DB.DBNullToNothing(dr("matricula"))
                    codCateg = DB.DBNullToNothing(dr("codcateg"))
                End While
            End Using
        End Using

        ' When no row is read on a fresh instance, cpfTrab keeps its default of Nothing, so an
        ' unknown Funcionario_id stops the build here.
        If IsNothing(cpfTrab) Then Throw New Exception("Funcionário da CAT não encontrado.")
    End Function
End Class
