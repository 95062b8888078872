' Builds an eSocial S-2240 (evtExpRisco) event for one exposure record, serializes it under the
' evtExpRisco namespace, optionally signs it, and passes it to schema validation with a
' per-employer, per-month file path. GeraEvento opens a transaction, loads the record into S2240
' and calls GetExpRisco, which fills the tree with help from GetAgNoc, GetRespReg and SN. No
' helper here appends to aMsg. Data problems found while building are thrown at once instead, for
' example an EPI without a certificate or a yes/no field holding anything but S or N.
Imports System.IO
Imports System.Xml
Imports Devart.Data.PostgreSql
Imports RalvaNia.eSocial2240_2026_07_01

Public Class Avulso_eSocial2240

    ''' <summary>
    ''' Loaded by GeraEvento before GetExpRisco runs; every helper reads it.
    ''' </summary>
    Private S2240 As ClassS2240
    ''' <summary>
    ''' Must be set before GetExpRisco, which copies its TpAmb into the event; signing later uses
    ''' its Cert and Key.
    ''' </summary>
    Private Certificado As Certificado
    Private aMsg As String
    Private NrInsc As String
    ''' <summary>
    ''' Set by GetExpRisco from the person record; GeraEvento needs them afterwards to name the
    ''' output file.
    ''' </summary>
    Private CPF, Nome As String

    ''' <summary>
    ''' Returns the schema validation result. On any exception the transaction is rolled back, oDoc
    ''' is cleared, the output file is deleted if this build wrote it, and the exception is thrown
    ''' again.
    ''' </summary>
    Public Function GeraEvento(
                              ByVal CodigoExpRisco As Integer,
                              ByVal PathSalvaXML As String,
                              ByVal AssinaXML As Boolean,
                              ByVal _Certificado As Certificado,
                              Optional ByRef oDoc As XmlDocument = Nothing
                              ) As Boolean

        Dim ret As Boolean = True

        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        ' Committed once validation returns, whatever its result; rolled back on any exception
        ' raised inside the Try.
        Using scope As PgSqlTransaction = Database.Conn.BeginTransaction()
            Try

                S2240 = ClassS2240.GetS2240(CodigoExpRisco)

                If IsNothing(S2240) Then Throw New Exception("S-2240 não encontrado.")

                aMsg = ""

                Certificado = _Certificado

                ' GetExpRisco has to run before the path line, since it is what sets CPF and Nome.
                Dim eSocial As New eSocial With {
                            .evtExpRisco = GetExpRisco()
                                  }

                ' Resulting path: caller folder, then a subfolder named by NrInsc, then S-2240-,
                ' the current year and month as yyyyMM, -env-esocial-evtExpRisco-, the CPF, a
                ' hyphen, the name and .xml.
                PathSalvaXML = Path.Combine(PathSalvaXML, S2240.NrInsc, "S-2240-" + Format(Now, "yyyyMM") + "-env-esocial-evtExpRisco-" & CPF & "-" & Nome & ".xml")
                ArquivoAnterior = File.Exists(PathSalvaXML)

                ' Checked only after ArquivoAnterior is set, so a file that was already there
                ' survives the catch.
                If aMsg <> "" Then Throw New Exception(aMsg)

                If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
                End If

                oDoc = SerializeToXmlDocument(eSocial, "http://www.esocial.gov.br/schema/evt/evtExpRisco/v_S_01_03_00")

                'Início Assinatura XML 
                If AssinaXML Then
                    Call AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)
                End If

                Dim validar As New ValidarXML()

                ret = validar.ValidarXmlDocument(oDoc, PathSalvaXML, "C:\Recursos\Quavetix\eSocial\XSD\evtExpRisco.xsd", AssinaXML)

                scope.Commit()

            Catch ex As Exception
                scope.Rollback()
                oDoc = Nothing
                ret = False
                ' Exceptions from GetAgNoc or SN are raised before the path is built, while
                ' PathSalvaXML still names the caller's folder; File.Exists is False for a
                ' directory, so nothing is deleted.
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then
                    File.Delete(PathSalvaXML)
                End If
                Throw ex
            End Try
        End Using

        Return ret

    End Function

    ''' <summary>
    ''' Maps the loaded record onto the evtExpRisco tree. The end date and the observation are added
    ''' only when present, while agNoc and respReg are always assigned, possibly as empty arrays.
    ''' </summary>
    Private Function GetExpRisco() As eSocialEvtExpRisco
        Dim ExpRisco As New eSocialEvtExpRisco

        NrInsc = S2240.NrInsc
        ExpRisco.Id = IDeSocial(S2240.TpInsc, NrInsc)

        'identificação Evento
        ExpRisco.ideEvento = New T_ideEvento_trab() With {
            .tpAmb = Certificado.TpAmb,
            .procEmi = TS_procEmi.Item1,
            .verProc = "2.4.02"
                               }

        'Identificação de Retificação do Evento  
        If S2240.NrRecibo.Trim() = "" Then
            ' A blank receipt number marks an original event (Item1); any other value makes it a
            ' rectification (Item2) that carries the trimmed receipt.
            ExpRisco.ideEvento.indRetif = TS_indRetif.Item1
        Else
            ExpRisco.ideEvento.indRetif = TS_indRetif.Item2
            ExpRisco.ideEvento.nrRecibo = RemoverAcentos(S2240.NrRecibo.Trim)
        End If

        'Identificação do Empregador
        ExpRisco.ideEmpregador = New T_ideEmpregador() With {
            .tpInsc = S2240.TpInsc,
            .nrInsc = NrInsc
                                           }

        'Identificação do vínculo
        Dim P As ClassPessoa = ClassPessoa.GetPessoa(S2240.Codigo_Pessoa)

        Nome = P.Nome
        CPF = P.Cpf

        '--> Trabalhador
        ExpRisco.ideVinculo = New T_ideVinculo_sst() With {
            .cpfTrab = CPF
                                        }

        ' Registration and category are exclusive here. A blank registration sends codCateg even
        ' when it is 0, with no message, and a present registration is sent untrimmed without a
        ' category.
        If String.IsNullOrWhiteSpace(S2240.Matricula) Then
            ExpRisco.ideVinculo.codCateg = S2240.CodCateg
        Else
            ExpRisco.ideVinculo.matricula = S2240.Matricula
        End If

        With ExpRisco
            ' dtFimCondicaoSpecified is decided here from the nullable end date, but the date
            ' itself is copied below only when it has a value. infoAmb always holds exactly one
            ' environment.
            .infoExpRisco = New eSocialEvtExpRiscoInfoExpRisco() With {
                .dtIniCondicao = S2240.DtIniCondicao,
                .dtFimCondicaoSpecified = Not IsNothing(S2240.DtFimCondicao),
                .infoAmb = New eSocialEvtExpRiscoInfoExpRiscoInfoAmb() _
                {
                    New eSocialEvtExpRiscoInfoExpRiscoInfoAmb() With {
                        .localAmb = S2240.InfoAmb_LocalAmb,
                        .dscSetor = RemoverAcentos(S2240.InfoAmb_DscSetor),
                        .tpInsc = S2240.InfoAmb_TpInsc,
                        .nrInsc = S2240.InfoAmb_NrInsc
                    }
                },
                .infoAtiv = New eSocialEvtExpRiscoInfoExpRiscoInfoAtiv() With {
                    .dscAtivDes = RemoverAcentos(S2240.DscAtivdes)
                    }
                }
        End With

        If Not IsNothing(S2240.DtFimCondicao) Then ExpRisco.infoExpRisco.dtFimCondicao = S2240.DtFimCondicao.Value

        ExpRisco.infoExpRisco.agNoc = GetAgNoc()


        ExpRisco.infoExpRisco.respReg = GetRespReg()


        ' The observation block is created only when ObsCompl has visible text.
        If Not String.IsNullOrWhiteSpace(S2240.ObsCompl) Then
            ExpRisco.infoExpRisco.obs = New eSocialEvtExpRiscoInfoExpRiscoObs() With {.obsCompl = RemoverAcentos(S2240.ObsCompl)}
        End If

        Return ExpRisco
    End Function

    ''' <summary>
    ''' Converts each harmful agent of the record into an agNoc element, in list order; an empty
    ''' list yields an empty array with no message.
    ''' </summary>
    Private Function GetAgNoc() As eSocialEvtExpRiscoInfoExpRiscoAgNoc()
        Dim vRes As eSocialEvtExpRiscoInfoExpRiscoAgNoc() = {}

        For Each ObjAgNoc As ClassS2240.AgNoc In S2240.LstAgNoc

            Dim A As New eSocialEvtExpRiscoInfoExpRiscoAgNoc() With {
                .codAgNoc = ObjAgNoc.Codagnoc
                                                                    }

            ' Code "09.01.001" is sent with codAgNoc alone: no evaluation, EPC/EPI or process
            ' field below is filled for it.
            If A.codAgNoc <> "09.01.001" Then
                A.tpAval = ObjAgNoc.Tpaval
                A.tpAvalSpecified = True

                A.epcEpi = New eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpi() With {
                    .utilizEPC = ObjAgNoc.Utilizepc,
                    .utilizEPI = ObjAgNoc.Utilizepi
                                                                                }

                If Not String.IsNullOrWhiteSpace(ObjAgNoc.Dscagnoc) Then A.dscAgNoc = RemoverAcentos(ObjAgNoc.Dscagnoc)

                ' Evaluation type 1 adds concentration, unit and measuring technique, and limTol
                ' only for the two listed codes. Example: tpAval 1 with "01.18.001" sends intConc,
                ' limTol, unMed and tecMedicao; tpAval 1 with another code omits limTol; any other
                ' tpAval sends none of them.
                If ObjAgNoc.Tpaval = 1 Then
                    A.intConcSpecified = True
                    A.intConc = ObjAgNoc.Intconc

                    If {"01.18.001", "02.01.014"}.Contains(ObjAgNoc.Codagnoc) Then
                        A.limTolSpecified = True
                        A.limTol = ObjAgNoc.Limtol
                    End If

                    A.unMedSpecified = True
                    A.unMed = ObjAgNoc.Unmed
                    A.tecMedicao = RemoverAcentos(ObjAgNoc.Tecmedicao)
                End If

                ' EPC efficacy is sent only when utilizEPC is 2, and it passes through SN, so a
                ' blank or lower-case value there stops the whole event. EPI efficacy below
                ' follows the same rule with utilizEPI.
                If ObjAgNoc.Utilizepc = 2 Then
                    A.epcEpi.eficEpcSpecified = True

                    A.epcEpi.eficEpc = SN(ObjAgNoc.Eficepc)
                Else
                    A.epcEpi.eficEpcSpecified = False
                End If


                If ObjAgNoc.Utilizepi = 2 Then
                    A.epcEpi.eficEpiSpecified = True

                    A.epcEpi.eficEpi = SN(ObjAgNoc.Eficepi)
                Else
                    A.epcEpi.eficEpiSpecified = False
                End If


                ' Every listed EPI must carry a certificate; the first blank one throws at once
                ' instead of being collected in aMsg.
                If ObjAgNoc.LstEpi.Count > 0 Then
                    Dim vEpis As eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi() = {}
                    For Each oEpi As ClassS2240.Epi In ObjAgNoc.LstEpi
                        Dim E As New eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi
                        If String.IsNullOrWhiteSpace(oEpi.Docaval) Then
                            Throw New Exception("Deve ser preenchido o Certificado do EPI.")
                        Else
                            E.docAval = RemoverAcentos(oEpi.Docaval)
                        End If
                        vEpis.Add(E)
                    Next
                    A.epcEpi.epi = vEpis
                End If

                ' epiCompl is built only when Epicompl_preenche is set, and each of its six
                ' answers passes through SN, so each must be exactly S or N.
                If ObjAgNoc.Epicompl_preenche Then
                    A.epcEpi.epiCompl = New eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpiCompl() With {
                    .medProtecao = SN(ObjAgNoc.Medprotecao),
                    .condFuncto = SN(ObjAgNoc.Condfuncto),
                    .usoInint = SN(ObjAgNoc.Usoinint),
                    .przValid = SN(ObjAgNoc.Przvalid),
                    .periodicTroca = SN(ObjAgNoc.Periodictroca),
                    .higienizacao = SN(ObjAgNoc.Higienizacao)
                    }
                End If

                ' The judicial process number is sent only for agent code "05.01.001".
                If A.codAgNoc = "05.01.001" Then A.nrProcJud = ObjAgNoc.Nrprocjud
            End If

            vRes.Add(A)
        Next

        Return vRes
    End Function

    ''' <summary>
    ''' Builds one respReg per responsible entry by reading its doctor row from public.medicos; an
    ''' entry whose row is missing is skipped without a message.
    ''' </summary>
    Private Function GetRespReg() As eSocialEvtExpRiscoInfoExpRiscoRespReg()
        Dim vRes As eSocialEvtExpRiscoInfoExpRiscoRespReg() = {}

        For Each resp As ClassS2240.RespReg In S2240.LstRespReg

            ' The query maps tipo 2 to ideoc 9 with dscoc "CRFa"; any other tipo passes through
            ' unchanged along with its sigla. The registration number is trimmed in SQL.
            Dim sql As String = "SELECT 
  cpf AS cpfresp, 
  CASE WHEN tipo = 2 THEN 9 ELSE tipo END AS ideoc, 
  CASE WHEN tipo = 2 THEN 'CRFa' ELSE sigla END AS dscoc, 
  trim(crm) AS nroc, 
  ufcrm AS ufoc 
FROM public.medicos WHERE codmedico = " & resp.Medico_respreg

            Using reader As PgSqlDataReader = AbreReader(sql, Database.Conn)
                If reader.Read Then
                    ' ideOC and ufOC are always marked as specified. Enum.Parse throws for UF text
                    ' that is not a TS_uf member name.
                    Dim R As New eSocialEvtExpRiscoInfoExpRiscoRespReg() With {
                        .cpfResp = SoNro(reader!cpfresp),
                        .ideOC = reader!ideoc,
                        .ideOCSpecified = True,
                        .ufOCSpecified = True,
                        .nrOC = RemoverAcentos(reader!nroc),
                        .ufOC = [Enum].Parse(GetType(TS_uf), CStr(reader!ufoc))
                                                   }

                    ' Example: tipo 2 yields ideOC 9 with dscOC "CRFa"; tipo 1 yields ideOC 1 and
                    ' no dscOC. A stored tipo of 9 also gets a dscOC, in that case its sigla.
                    If reader!ideoc = 9 Then R.dscOC = RemoverAcentos(reader!dscoc)

                    vRes.Add(R)
                End If
            End Using

        Next

        Return vRes
    End Function

    ''' <summary>
    ''' Matching is exact and case-sensitive, so anything other than "S" or "N", including blank or
    ''' Nothing, throws and aborts the event.
    ''' </summary>
    Private Function SN(ByVal Value As String) As TS_sim_nao

        Select Case Value
            Case "S"
                Return TS_sim_nao.S
            Case "N"
                Return TS_sim_nao.N
            Case Else
                Throw New Exception("Houve um problema ao obter informações do EPC/EPI")
        End Select

    End Function

End Class
