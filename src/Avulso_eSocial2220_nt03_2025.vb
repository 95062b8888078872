' Builds an eSocial S-2220 occupational health monitoring event from a stored ASO record,
' serializes it to XML, optionally signs it and validates it against an XSD. GeraEvento loads the
' record into S2220 and then calls GetEvtMonit, which fills the event through GetExMedOcup,
' GetExames, GetMedico and GetRespMonit. Those helpers append problems to the shared aMsg field
' instead of throwing. GeraEvento checks aMsg only once the whole event is built. Helpers read
' S2220 and Certificado, so GeraEvento must assign both before calling them.
Imports System.IO
Imports System.Xml
Imports eSocial2220nt03_2025_22_04_2025

Public Class Avulso_eSocial2220

    Private S2220 As ClassS2220
    Private Certificado As Certificado

    ''' <summary>
    ''' Holds validation messages, each ending in vbCrLf; GeraEvento resets it per call and turns
    ''' any content into one exception.
    ''' </summary>
    Private aMsg As String
    ''' <summary>
    ''' NrInsc, CPF and Nome are filled by GetEvtMonit and then reused by GeraEvento to build the
    ''' file name.
    ''' </summary>
    Private NrInsc, CPF, Nome As String

    ''' <summary>
    ''' Returns the XSD validation result, so it can return False without throwing. On any exception
    ''' it rolls back, sets oDoc to Nothing, deletes any file at the target path and rethrows.
    ''' </summary>
    Public Function GeraEvento(ByVal Codigo_Aso As Integer, PathSalvaXML As String,
                               AssinaXML As Boolean, _Certificado As Certificado,
                               Optional ByRef oDoc As XmlDocument = Nothing) As Boolean
        Dim tOK As Boolean = True
        Using Tran = Conn.BeginTransaction
            Try
                S2220 = ClassS2220.GetS2220(Codigo_Aso)
                If IsNothing(S2220) Then Throw New Exception("A.S.O. não encontrado.")

                aMsg = ""

                Certificado = _Certificado
                'Criação do Evento XML
                Dim eSocial As New eSocial2220nt03_2025_22_04_2025.eSocial

                'Identificação do Evento XML
                eSocial.evtMonit = GetEvtMonit()

                ' This must follow GetEvtMonit, because CPF and Nome are empty until it runs. The
                ' file goes in a folder named after the inscription number, and its name carries
                ' the current year and month as six digits.
                PathSalvaXML = Path.Combine(PathSalvaXML, S2220.NrInsc,
                                "S-2220-" & Format(Now, "yyyyMM") &
                                "-env-esocial-evtMonit-" &
                                CPF & "-" & Nome & ".xml")
                ' Every message collected while building the event surfaces here at once, before
                ' any folder is created or XML is produced.
                If aMsg <> "" Then Throw New Exception(aMsg)

                If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
                End If
                'Serialização do objeto em XML
                oDoc = SerializeToXmlDocument(eSocial,
                                "http://www.esocial.gov.br/schema/evt/evtMonit/v_S_01_03_00")

                'Assinatura do arquivo
                If AssinaXML Then AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)

                'Validar XML
                Dim ValidarXML As New ValidarXML
                ' ValidarXmlDocument receives the target path and the signing flag along with the
                ' document, and its Boolean becomes the return value.
                tOK = ValidarXML.
                    ValidarXmlDocument(oDoc, PathSalvaXML,
                                       "C:\Recursos\Quavetix\eSocial\XSD\evtMonit.xsd",
                                       AssinaXML)

                Tran.Commit()
            Catch ex As Exception
                Tran.Rollback()
                oDoc = Nothing
                tOK = False
                ' Runs for failures at any step, so a failed call leaves no file under the
                ' computed name.
                If File.Exists(PathSalvaXML) Then File.Delete(PathSalvaXML)
                Throw ex
            End Try
        End Using
        Return tOK
    End Function

    Private Function GetEvtMonit() As eSocialEvtMonit
        Dim EvtMonit As New eSocialEvtMonit

        NrInsc = S2220.NrInsc
        EvtMonit.Id = IDeSocial(S2220.TpInsc, NrInsc)

        EvtMonit.ideEvento = New T_ideEvento_trab With {
            .tpAmb = Certificado.TpAmb,
            .procEmi = TS_ProcEmi.Aplicativodoempregador,
            .verProc = "2.4.02"
        }

        ' An empty receipt number marks an original event; otherwise the event is a rectification
        ' of that trimmed receipt.
        If S2220.NrRecibo.Trim = "" Then
            EvtMonit.ideEvento.indRetif = TpInd.Original
        Else
            EvtMonit.ideEvento.indRetif = TpInd.Retificacao
            EvtMonit.ideEvento.nrRecibo = RemoverAcentos(S2220.NrRecibo.Trim)
        End If

        EvtMonit.ideEmpregador = New T_ideEmpregador With {
            .tpInsc = S2220.TpInsc,
            .nrInsc = NrInsc
        }

        Dim Pessoa = ClassPessoa.GetPessoa(S2220.CodigoPessoa)
        Nome = Pessoa.Nome
        CPF = Pessoa.Cpf
        EvtMonit.ideVinculo = New T_ideVinculo_sst With {
            .cpfTrab = CPF
        }
        ' The worker link needs a registration number or a category. If both are missing, a
        ' message is recorded; if both are present, both are sent.
        If String.IsNullOrWhiteSpace(S2220.Matricula) AndAlso S2220.CodCateg = 0 Then
            aMsg &= "-Preencha a Matricula ou a Categoria do Funcionario." & vbCrLf
        Else
            If S2220.Matricula <> "" Then EvtMonit.ideVinculo.matricula = S2220.Matricula.Trim
            If S2220.CodCateg <> 0 Then EvtMonit.ideVinculo.codCateg = S2220.CodCateg
        End If

        Dim ExMedOcup = GetExMedOcup()
        EvtMonit.exMedOcup = ExMedOcup

        Dim Aso As New eSocialEvtMonitExMedOcupAso
        ExMedOcup.aso = Aso
        Aso.dtAso = S2220.DtAso
        ' resAso becomes 1 when ResAso is True and 2 otherwise. ResultadoAso sets the Specified
        ' flag that decides whether XmlSerializer writes the value.
        Aso.resAso = IIf(S2220.ResAso, 1, 2)
        Aso.resAsoSpecified = S2220.ResultadoAso
        Aso.exame = GetExames()

        Dim Medico = GetMedico()
        If Not IsNothing(Medico) Then Aso.medico = Medico

        Dim RespMonit = GetRespMonit()
        If Not IsNothing(RespMonit) Then ExMedOcup.respMonit = RespMonit

        Return EvtMonit
    End Function

    Private Function GetExMedOcup() As eSocialEvtMonitExMedOcup
        Dim ExMedOcup As New eSocialEvtMonitExMedOcup

        ' If the lookup for the ASO type yields Nothing or DBNull, a message is recorded and
        ' tpExameOcup stays unset.
        Dim t = vDados("esocial", "public.tpaso",
                          "codtpaso = " & S2220.TipoAso)
        If IsNothing(t) OrElse IsDBNull(t) Then
            aMsg &= "-Preencha o Tipo do ASO Ocupacional." & vbCrLf
        Else
            ExMedOcup.tpExameOcup = t
        End If
        Return ExMedOcup
    End Function

    Private Function GetExames() As eSocialEvtMonitExMedOcupAsoExame()
        Dim Exames() As eSocialEvtMonitExMedOcupAsoExame = {}
        For Each Exms In S2220.LstExames
            Dim Exame As New eSocialEvtMonitExMedOcupAsoExame With {
                .dtExm = Exms.DtExm,
                .procRealizado = Exms.ProcRealizado.ToString.PadLeft(4, "0"),
                .indResult = Exms.IndResult,
                .indResultSpecified = S2220.ResultadoExame
            }
            If Not String.IsNullOrWhiteSpace(Exms.ObsProc) Then Exame.obsProc = RemoverAcentos(Exms.ObsProc)
            ' Only procedure 281 carries an exam order. For every other code the Specified flag is
            ' False, so ordExame is left out of the XML.
            If Exms.ProcRealizado = 281 Then
                Exame.ordExameSpecified = True
                Exame.ordExame = Exms.OrdExame
            Else
                Exame.ordExameSpecified = False
            End If
            Exames.Add(Exame)
        Next
        ' An ASO with no exams is still built, but the recorded message makes GeraEvento throw.
        If Exames.Length < 1 Then aMsg &= "-Não existem exames realizados." & vbCrLf
        Return Exames
    End Function

    Private Function GetMedico() As eSocialEvtMonitExMedOcupAsoMedico
        Dim Medico As eSocialEvtMonitExMedOcupAsoMedico = Nothing

        Dim Consulta As String = "SELECT nome, cpf, crm, ufcrm " & vbCrLf &
            "FROM public.medicos WHERE codmedico = " & S2220.CodigoMedico

        Using dr = AbreReader(Consulta, Conn)
            If dr.Read Then
                ' The doctor is accepted when the trimmed name has at least 2 characters, the
                ' trimmed CRM has 1 to 8, and the untrimmed UF has exactly 2. A 9-character CRM
                ' fails here and adds the eight-character message below.
                If dr("nome").ToString().Trim.Length > 1 AndAlso
                dr("crm").ToString().Trim.Length > 0 AndAlso
                dr("crm").ToString().Trim.Length < 9 AndAlso
                dr("ufcrm").ToString().Length = 2 Then
                    Medico = New eSocialEvtMonitExMedOcupAsoMedico With {
                        .nmMed = RemoverAcentos(dr("nome").ToString().Trim),
                        .nrCRM = RemoverAcentos(dr("crm").ToString().Trim),
                        .ufCRM = [Enum].Parse(GetType(TS_uf), dr("ufcrm")),
                        .ufCRMSpecified = True
                    }
                Else
                    ' A header line is followed by one indented line per failed check. If no row
                    ' is found, Medico stays Nothing and no message is added.
                    aMsg &= "-Confira as informações do Médico emitente do ASO:" & vbCrLf
                    If dr("nome").ToString().Trim.Length < 2 Then aMsg &= "  -Nome do Médico." & vbCrLf
                    If dr("crm").ToString().Trim.Length < 1 Then aMsg &= "  -CRM do Médico." & vbCrLf
                    If dr("crm").ToString().Trim.Length > 8 Then aMsg &= "  -CRM do Médico pode conter no Maximo 8 caracter." & vbCrLf
                    If dr("ufcrm").ToString().Length <> 2 Then aMsg &= "  -UF de Expedição do CRM." & vbCrLf
                End If
            End If
        End Using

        Return Medico
    End Function

    Private Function GetRespMonit() As eSocialEvtMonitExMedOcupRespMonit
        Dim RespMonit As eSocialEvtMonitExMedOcupRespMonit = Nothing

        Dim Consulta As String = "SELECT nome, cpf, crm, ufcrm" & vbCrLf &
            "FROM public.medicos WHERE codmedico = " & S2220.CodigoRespMonit

        Using dr = AbreReader(Consulta, Conn)
            If dr.Read Then
                ' The responsible doctor is optional: a missing row or empty name returns Nothing
                ' silently. Unlike GetMedico, this check trims the UF and places no upper limit on
                ' the CRM length.
                If dr("nome").ToString().Trim <> "" Then
                    Dim Ok As Boolean = True
                    If dr("nome").ToString().Trim.Length < 2 Then
                        aMsg &= "-Verifique o Nome do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                        Ok = False
                    End If
                    If dr("crm").ToString().Trim.Length < 1 Then
                        aMsg &= "-Verifique o CRM do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                        Ok = False
                    End If
                    If dr("ufcrm").ToString().Trim.Length <> 2 Then
                        aMsg &= "-Verifique o UF de Expedição do CRM do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                        Ok = False
                    End If
                    If Ok Then
                        RespMonit = New eSocialEvtMonitExMedOcupRespMonit With {
                            .nmResp = RemoverAcentos(dr("nome").ToString().Trim),
                            .nrCRM = RemoverAcentos(dr("crm").ToString().Trim),
                            .ufCRM = [Enum].Parse(GetType(TS_uf), dr("ufcrm"))
                        }
                        ' The CPF is reduced by SoNro and sent only when something remains.
                        If SoNro(dr("cpf").ToString().Trim) <> "" Then
                            RespMonit.cpfResp = SoNro(dr("cpf").ToString().Trim)
                        End If
                    End If
                End If
            End If
        End Using

        Return RespMonit
    End Function

End Class
