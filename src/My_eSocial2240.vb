' Builds an eSocial S-2240 (evtExpRisco) XML document from a stored record and its child rows for
' harmful agents, their EPIs and the responsible registrants. S2240 opens a transaction on the
' shared Conn and first calls AtualizaDadosFirmaFuncionario, which copies the current employer and
' worker identifiers into the header row and rebuilds the responsible-registrant row. Only then
' are the header, agent and registrant rows read back and mapped by the small mapper functions
' into the generated eSocial classes. The result is serialized, optionally signed and validated,
' and the transaction commits. On any exception the transaction rolls back and a file created at
' the target path during this build is removed.
Imports System.Xml
Imports RalvaNia.eSocial2240_2026_07_01
Imports Devart.Data.PostgreSql

Public Class My_eSocial2240
    ''' <summary>
    ''' Concatenates the integer key straight into the WHERE clause. The result is returned as
    ''' Object, and callers assign it to a String.
    ''' </summary>
    Private Shared Function Get_SQL_eSocial2240(Codigo As Integer) As Object
        Return "SELECT 
  ideevento_indretif,
  ideevento_nrrecibo,
  ideevento_tpamb,
  ideevento_procemi,
  ideevento_verproc,
  ideempregador_tpinsc,
  ideempregador_nrinsc,
  idevinculo_cpftrab,
  idevinculo_matricula,
  idevinculo_codcateg,
  infoexprisco_dtinicondicao,
  infoamb_localamb,
  infoamb_dscsetor,
  infoamb_tpinsc,
  infoamb_nrinsc,
  infoativ_dscativdes,
  obs_obscompl,
  infoexprisco_dtfimcondicao,
  codfuncionario
FROM 
  esocial.esocial_s2240 
WHERE 
  codigo = " & Codigo
    End Function

    ''' <summary>
    ''' The codigo column is selected so that AgNoc can use each agent row's own key to fetch that
    ''' agent's EPI rows.
    ''' </summary>
    Private Shared Function Get_SQL_eSocial2240_AgNoc(Codigo As Integer) As Object
        Return "SELECT 
  codigo,
  agnoc_codagnoc,
  agnoc_dscagnoc,
  agnoc_tpaval,
  agnoc_intconc,
  agnoc_limtol,
  agnoc_unmed,
  agnoc_tecmedicao,
  epcepi_utilizepc,
  epcepi_eficepc,
  epcepi_utilizepi,
  epicompl_preenche,
  epicompl_medprotecao,
  epicompl_condfuncto,
  epicompl_usoinint,
  epicompl_przvalid,
  epicompl_periodictroca,
  epicompl_higienizacao,
  epcepi_eficepi,
  agnoc_nrprocjud
FROM 
  esocial.esocial_s2240_agnoc 
WHERE 
  codigo_esocial_s2240 = " & Codigo
    End Function

    ''' <summary>
    ''' Selects the EPI rows that belong to one agent row, keyed by that agent's codigo rather than
    ''' by the S-2240 record.
    ''' </summary>
    Private Shared Function Get_SQL_eSocial2240_EPI(Codigo_AgNoc As Integer) As Object
        Return "SELECT 
  codigo,
  epi_docaval,
  epi_dscepi,
  epi_eficepi
FROM 
  esocial.esocial_s2240_epi 
WHERE 
  codigo_esocial_s2240_agnoc = " & Codigo_AgNoc
    End Function

    ''' <summary>
    ''' Reads the registrant rows that AtualizaDadosFirmaFuncionario has just rebuilt inside the
    ''' same transaction.
    ''' </summary>
    Private Shared Function Get_SQL_eSocial2240_RespReg(Codigo As Integer) As Object
        Return "SELECT 
  codigo,
  respreg_cpfresp,
  respreg_ideoc,
  respreg_dscoc,
  respreg_nroc,
  respreg_ufoc
FROM 
  esocial.esocial_s2240_respreg 
WHERE 
  codigo_esocial_s2240 = " & Codigo
    End Function
    ''' <summary>
    ''' Maps "S" or "N" to TS_sim_nao. Any other value, including lowercase or empty, throws and
    ''' aborts the whole build, which rolls the transaction back.
    ''' </summary>
    Private Shared Function SN(Value As String) As TS_sim_nao
        Select Case Value
            Case "S"
                Return TS_sim_nao.S
            Case "N"
                Return TS_sim_nao.N
            Case Else
                Throw New Exception("Houve um problema ao obter informações do EPC/EPI")
        End Select
    End Function
    ''' <summary>
    ''' Maps one agent row to an agNoc element. The reader must be positioned on a row, and a nested
    ''' reader is opened on it to collect the EPIs.
    ''' </summary>
    Private Shared Function AgNoc(ByRef oDR As PgSqlDataReader) As eSocialEvtExpRiscoInfoExpRiscoAgNoc
        Dim retorno As New eSocialEvtExpRiscoInfoExpRiscoAgNoc
        retorno.codAgNoc = oDR("agnoc_codagnoc")
        ' For agent code 09.01.001 the element carries only codAgNoc: the evaluation, EPC/EPI
        ' data, EPI query and process number are all skipped.
        If retorno.codAgNoc = "09.01.001" Then
            Return retorno
        End If
        retorno.tpAval = oDR("agnoc_tpaval")
        retorno.tpAvalSpecified = True
        retorno.epcEpi = New eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpi With {.utilizEPC = oDR("epcepi_utilizepc"), .utilizEPI = oDR("epcepi_utilizepi")}
        If Not String.IsNullOrWhiteSpace(oDR("agnoc_dscagnoc").ToString) Then
            retorno.dscAgNoc = RemoverAcentos(oDR("agnoc_dscagnoc"))
        End If
        ' With tpaval = 1, concentration, unit and measuring technique are emitted. The tolerance
        ' limit is added only for codes 01.18.001 and 02.01.014. Any other tpaval leaves all four
        ' unspecified.
        If oDR("agnoc_tpaval") = 1 Then
            retorno.intConcSpecified = True
            retorno.intConc = oDR("agnoc_intconc")
            If {"01.18.001", "02.01.014"}.Contains(oDR("agnoc_codagnoc")) Then
                retorno.limTolSpecified = True
                retorno.limTol = oDR("agnoc_limtol")
            End If
            retorno.unMedSpecified = True
            retorno.unMed = oDR("agnoc_unmed")
            retorno.tecMedicao = RemoverAcentos(oDR("agnoc_tecmedicao"))
        End If
        ' The efficacy answer is marked specified only when the usage column equals 2. Any other
        ' value leaves it unspecified, so the serializer omits it and SN is never called on that
        ' column.
        If oDR("epcepi_utilizepc") = 2 Then
            retorno.epcEpi.eficEpcSpecified = True
            retorno.epcEpi.eficEpc = SN(oDR("epcepi_eficepc"))
        Else
            retorno.epcEpi.eficEpcSpecified = False
        End If
        If oDR("epcepi_utilizepi") = 2 Then
            retorno.epcEpi.eficEpiSpecified = True
            retorno.epcEpi.eficEpi = SN(oDR("epcepi_eficepi"))
        Else
            retorno.epcEpi.eficEpiSpecified = False
        End If
        ' Opens a second reader on Database.Conn while the caller's agent reader is still open on
        ' the same connection. Each EPI row for this agent is mapped by EPI.
        Dim SQL As String = Get_SQL_eSocial2240_EPI(oDR("codigo"))
        Using oDRe = Database.AbreReader(SQL, Database.Conn)
            ' When there are no EPI rows, epcEpi.epi stays unset rather than becoming an empty
            ' array.
            If oDRe.Read Then
                Dim Epis As eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi() = {EPI(oDRe)}
                Do While oDRe.Read
                    Epis.Add(EPI(oDRe))
                Loop
                retorno.epcEpi.epi = Epis
            End If
        End Using
        ' The flag column is used directly as a Boolean. When it is true, all six complementary
        ' answers must be S or N, or SN throws.
        If oDR("epicompl_preenche") Then
            retorno.epcEpi.epiCompl = New eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpiCompl With {
                .medProtecao = SN(oDR("epicompl_medprotecao")),
                .condFuncto = SN(oDR("epicompl_condfuncto")),
                .usoInint = SN(oDR("epicompl_usoinint")),
                .przValid = SN(oDR("epicompl_przvalid")),
                .periodicTroca = SN(oDR("epicompl_periodictroca")),
                .higienizacao = SN(oDR("epicompl_higienizacao"))
            }
        End If
        ' The judicial process number is copied only for agent code 05.01.001.
        If retorno.codAgNoc = "05.01.001" Then
            retorno.nrProcJud = oDR("agnoc_nrprocjud")
        End If
        Return retorno
    End Function

    ''' <summary>
    ''' Throws when the assessment document is blank. Otherwise its text is copied to docAval with
    ''' accents removed.
    ''' </summary>
    Private Shared Function EPI(ByRef oDR As PgSqlDataReader) As eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi
        Dim retorno As New eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi
        If String.IsNullOrWhiteSpace(oDR("epi_docaval")) Then
            Throw New Exception("Devese preencher o documento do EPI.")
        End If
        retorno.docAval = RemoverAcentos(oDR("epi_docaval"))
        Return retorno
    End Function

    ''' <summary>
    ''' ideOC and ufOC are always flagged as specified. ufoc is converted with Enum.Parse by member
    ''' name, so a value that matches no TS_uf name throws.
    ''' </summary>
    Private Shared Function RespReg(ByRef oDR As PgSqlDataReader) As eSocialEvtExpRiscoInfoExpRiscoRespReg
        Dim retorno As New eSocialEvtExpRiscoInfoExpRiscoRespReg With {
            .cpfResp = oDR("respreg_cpfresp"),
            .ideOC = oDR("respreg_ideoc"),
            .ideOCSpecified = True,
            .ufOCSpecified = True,
            .nrOC = RemoverAcentos(oDR("respreg_nroc")),
            .ufOC = [Enum].Parse(GetType(TS_uf), oDR("respreg_ufoc"))
        }
        ' The descriptive text is added only for ideoc 9, which the query in
        ' AtualizaDadosFirmaFuncionario produces from tipo 2 together with the text 'CRFa'.
        If oDR("respreg_ideoc") = 9 Then
            retorno.dscOC = RemoverAcentos(oDR("respreg_dscoc"))
        End If
        Return retorno
    End Function

    ''' <summary>
    ''' Refreshes the header with the employer's registration type, the digits of the employer's
    ''' number and the worker's CPF. It then replaces the registrant rows with the environment
    ''' responsible linked to the employee's company and lotação.
    ''' </summary>
    Private Shared Sub AtualizaDadosFirmaFuncionario(Codigo As Integer)
        Dim tpFirma As Integer = 0
        Dim CNPJ As String = ""
        Dim CPF As String = ""
        Dim codfuncionario As Integer = vDados("codfuncionario", "esocial.esocial_s2240", "codigo = " & Codigo)
        Dim SQL As String = "SELECT fir.cgc AS cnpj, fir.cgccpfcnpj AS tp, p.cic AS cpf 
FROM public.funcionarios fun 
LEFT JOIN public.firmas fir ON fir.codfirma = fun.codfirma
LEFT JOIN public.pacientes p ON p.codpaci = fun.codpaci
WHERE fun.codfuncionario = " & codfuncionario
        Using oDR = AbreReader(SQL, Conn)
            ' A missing employee row throws, which stops S2240 before any event data is read.
            If oDR.Read Then
                tpFirma = oDR("tp")
                CNPJ = SoNro(oDR("cnpj"))
                CPF = SoNro(oDR("cpf"))
            Else
                Throw New Exception("Houve um problema ao carregar informações do funcionario.")
            End If
        End Using
        Executa("UPDATE 
  esocial.esocial_s2240 
SET 
  ideempregador_tpinsc = " & tpFirma & ",
  ideempregador_nrinsc = '" & CNPJ & "',
  idevinculo_cpftrab = '" & CPF & "'
WHERE 
  codigo = " & Codigo & "
;")
        ' Deleting before inserting means each run leaves exactly one registrant row, whatever
        ' earlier runs stored.
        Executa("DELETE FROM esocial.esocial_s2240_respreg WHERE codigo_esocial_s2240 = " & Codigo)
        ' A responsible with tipo 2 is stored as ideoc 9 with description 'CRFa'. Any other tipo
        ' passes through unchanged with its sigla as the description.
        Dim sql2 As String = "SELECT 
  m.cpf AS cpfresp, 
  CASE WHEN m.tipo = 2 THEN 9 ELSE m.tipo END AS ideoc, 
  CASE WHEN m.tipo = 2 THEN 'CRFa' ELSE m.sigla END AS dscoc, 
  trim(m.crm) AS nroc, 
  m.ufcrm AS ufoc 
FROM public.funcionarios fun
JOIN public.firmas_setor_funcao fsf ON fsf.codfsf = fun.codfsf
JOIN public.esoc_s1020 s1020 ON s1020.codfirma = fsf.codfirma AND s1020.codlotacao = fsf.codlotacao
JOIN public.medicos m ON m.codmedico = s1020.codrespamb
WHERE fun.codfuncionario = " & codfuncionario
        Using oDR = AbreReader(sql2, Conn)
            ' Only the first matching responsible is inserted. No match throws, and because the
            ' delete above has already run, the rollback in S2240 restores the old rows.
            If oDR.Read Then
                ' FazSeqESocial supplies the key for the new registrant row.
                Dim codigo_esocial_s2240_respreg As Integer = FazSeqESocial("esocial_s2240_respreg")
                Executa("INSERT INTO 
  esocial.esocial_s2240_respreg
(
  codigo,
  codigo_esocial_s2240,
  respreg_cpfresp,
  respreg_ideoc,
  respreg_dscoc,
  respreg_nroc,
  respreg_ufoc
)
VALUES (
  " & codigo_esocial_s2240_respreg & ",
  " & Codigo & ",
  '" & SoNro(oDR("cpfresp").ToString) & "',
  " & oDR("ideoc").ToString & ",
  '" & EscapaSql(oDR("dscoc").ToString) & "',
  '" & EscapaSql(oDR("nroc").ToString) & "',
  '" & EscapaSql(oDR("ufoc").ToString) & "'
);")
            Else
                Throw New Exception("Houve um problema ao obter os dados do responsável pelo ambiente. Verifique se ele está cadastrado devidamente.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns the result of XSD validation and passes oDoc back to the caller. Exceptions are
    ''' rethrown after rollback and cleanup.
    ''' </summary>
    Public Shared Function S2240(ByVal Codigo As Integer, ByVal PathSalvaXML As String, ByVal AssinaXML As Boolean, ByVal Certificado As Certificado, Optional ByRef oDoc As XmlDocument = Nothing) As Boolean
        S2240 = True
        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        ' The refresh in AtualizaDadosFirmaFuncionario runs inside this transaction, so it
        ' persists only if the whole build reaches Commit.
        Using oTrans = Conn.BeginTransaction()
            Try
                AtualizaDadosFirmaFuncionario(Codigo)

                Dim evento As New eSocial
                Dim mEvento As New eSocialEvtExpRisco
                evento.evtExpRisco = mEvento

                Dim vMsgErro As String = ""

                Dim SQL As String = Get_SQL_eSocial2240(Codigo)
                Using oDR = AbreReader(SQL, Conn)
                    If oDR.Read Then
                        Dim ideempregador_nrinsc As String = oDR("ideempregador_nrinsc")
                        ' The event Id is derived from the employer's registration type and
                        ' number, which were just refreshed from the firm.
                        mEvento.Id = IDeSocial(oDR("ideempregador_tpinsc"), ideempregador_nrinsc)
                        ' tpAmb comes from the certificate, while procEmi and verProc are fixed
                        ' values.
                        mEvento.ideEvento = New T_ideEvento_trab With {.tpAmb = Certificado.TpAmb, .procEmi = TS_procEmi.Item1, .verProc = "2.4.02"}
                        ' indretif 1 yields an original event. Any other value yields a
                        ' rectification, which also carries the receipt number.
                        If oDR("ideevento_indretif") = 1 Then
                            mEvento.ideEvento.indRetif = TS_indRetif.Item1
                        Else
                            mEvento.ideEvento.indRetif = TS_indRetif.Item2
                            mEvento.ideEvento.nrRecibo = RemoverAcentos(oDR("ideevento_nrrecibo"))
                        End If
                        mEvento.ideEmpregador = New T_ideEmpregador With {.tpInsc = oDR("ideempregador_tpinsc"), .nrInsc = ideempregador_nrinsc}
                        mEvento.ideVinculo = New T_ideVinculo_sst With {.cpfTrab = oDR("idevinculo_cpftrab")}
                        ' Exactly one identifier is sent: the matricula when it is non-blank,
                        ' otherwise the category code.
                        If String.IsNullOrWhiteSpace(oDR("idevinculo_matricula").ToString) Then
                            mEvento.ideVinculo.codCateg = oDR("idevinculo_codcateg")
                        Else
                            mEvento.ideVinculo.matricula = oDR("idevinculo_matricula")
                        End If
                        With mEvento
                            .infoExpRisco = New eSocialEvtExpRiscoInfoExpRisco
                            .infoExpRisco.dtIniCondicao = oDR("infoexprisco_dtinicondicao")
                            ' A NULL end date becomes Nothing and its Specified flag is false, so
                            ' the serializer omits dtFimCondicao.
                            .infoExpRisco.dtFimCondicao = DBNullToNothing(oDR("infoexprisco_dtfimcondicao"))
                            .infoExpRisco.dtFimCondicaoSpecified = Not IsDBNull(oDR("infoexprisco_dtfimcondicao"))
                            ' Always a single-element array built from the header row's
                            ' environment columns.
                            .infoExpRisco.infoAmb = {New eSocialEvtExpRiscoInfoExpRiscoInfoAmb With {
                                                        .localAmb = oDR("infoamb_localamb"),
                                                        .dscSetor = RemoverAcentos(oDR("infoamb_dscsetor")),
                                                        .tpInsc = oDR("infoamb_tpinsc"),
                                                        .nrInsc = oDR("infoamb_nrinsc")
                                                     }
                                                    }
                            .infoExpRisco.infoAtiv = New eSocialEvtExpRiscoInfoExpRiscoInfoAtiv With {
                                .dscAtivDes = RemoverAcentos(oDR("infoativ_dscativdes"))
                            }
                        End With
                        SQL = Get_SQL_eSocial2240_AgNoc(Codigo)
                        Using oDRAgNoc = AbreReader(SQL, Conn)
                            ' Agent rows are read in database order. When there are none, agNoc
                            ' stays unset.
                            If oDRAgNoc.Read Then
                                Dim agnocs As eSocialEvtExpRiscoInfoExpRiscoAgNoc() = {AgNoc(oDRAgNoc)}
                                Do While oDRAgNoc.Read
                                    agnocs.Add(AgNoc(oDRAgNoc))
                                Loop
                                mEvento.infoExpRisco.agNoc = agnocs
                            End If
                        End Using
                        SQL = Get_SQL_eSocial2240_RespReg(Codigo)
                        Using oDRRespReg = AbreReader(SQL, Conn)
                            ' The rows read here are the ones inserted by
                            ' AtualizaDadosFirmaFuncionario, so normally there is exactly one.
                            If oDRRespReg.Read Then
                                Dim RespRegs As eSocialEvtExpRiscoInfoExpRiscoRespReg() = {RespReg(oDRRespReg)}
                                Do While oDRRespReg.Read
                                    RespRegs.Add(RespReg(oDRRespReg))
                                Loop
                                mEvento.infoExpRisco.respReg = RespRegs
                            End If
                        End Using
                        If Not String.IsNullOrWhiteSpace(oDR("obs_obscompl").ToString) Then
                            mEvento.infoExpRisco.obs = New eSocialEvtExpRiscoInfoExpRiscoObs With {.obsCompl = RemoverAcentos(oDR("obs_obscompl"))}
                        End If
                        ' This lookup only checks that the employee row exists. A missing row
                        ' throws before the output path is set.
                        SQL = "SELECT fir.codarquivo, p.codpaci 
FROM public.funcionarios fun 
LEFT JOIN public.firmas fir ON fir.codfirma = fun.codfirma
LEFT JOIN public.pacientes p ON p.codpaci = fun.codpaci
WHERE fun.codfuncionario = " & oDR("codfuncionario")
                        Using oDRFunc = AbreReader(SQL, Conn)
                            If oDRFunc.Read Then
                                Dim codarquivo As Integer = oDRFunc("codarquivo")
                                Dim codpaci As Integer = oDRFunc("codpaci")
                            Else
                                Throw New Exception("Houve um problema ao carregar as informações da empresa!")
                            End If
                            Dim NomeFunc As String = vDados("p.nome",
                                                            "public.funcionarios f LEFT JOIN public.pacientes p ON p.codpaci = f.codpaci",
                                                            "f.codfuncionario = " & oDR("codfuncionario"))
                            ' The target is a subfolder named after the employer's number, and the
                            ' file name is built from the current year and month, the worker's CPF
                            ' and the worker's name. The same worker in the same month therefore
                            ' maps to the same file.
                            PathSalvaXML = IO.Path.Combine(PathSalvaXML, oDR("ideempregador_nrinsc"), "S-2240-" & Format(Now, "yyyyMM") & "-env-esocial-evtExpRisco-" & mEvento.ideVinculo.cpfTrab & "-" & NomeFunc & ".xml")
                            ArquivoAnterior = IO.File.Exists(PathSalvaXML)
                        End Using
                    Else
                        vMsgErro = "Não foi possível criar Arquivo para o eSocial"
                    End If
                End Using

                ' Raised when no header row exists for the key, after the header reader has been
                ' closed.
                If vMsgErro <> "" Then Throw New Exception(vMsgErro)

                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(PathSalvaXML)) Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(PathSalvaXML))
                End If

                ' Serialization uses the evtExpRisco namespace, and the result replaces the
                ' caller's oDoc.
                oDoc = SerializeToXmlDocument(evento, "http://www.esocial.gov.br/schema/evt/evtExpRisco/v_S_01_03_00")

                ' Signing happens before validation, so the validated document includes the
                ' signature.
                If AssinaXML Then AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)

                Dim oV As New ValidarXML
                ' The validation result becomes the return value. The transaction still commits
                ' below even when this result is False.
                S2240 = oV.ValidarXmlDocument(oDoc, PathSalvaXML, "C:\Recursos\Quavetix\eSocial\XSD\evtExpRisco.xsd", AssinaXML)

                oTrans.Commit()

            Catch ex As Exception
                ' Undoes the header and registrant changes, clears oDoc, and deletes the file only
                ' when none existed at that path before this call.
                oTrans.Rollback()
                oDoc = Nothing
                S2240 = False
                If Not ArquivoAnterior AndAlso IO.File.Exists(PathSalvaXML) Then IO.File.Delete(PathSalvaXML)
                Throw ex
            End Try
        End Using
    End Function
End Class
