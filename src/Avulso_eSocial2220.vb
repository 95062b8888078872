' Builds an eSocial S-2220 (evtMonit) event for one ASO record, serializes it under the evtMonit
' namespace, optionally signs it, and passes it to schema validation with a per-employer,
' per-month file path. GeraEvento runs inside a database transaction. It loads the record into
' S2220, stores the certificate, then calls GetEvtMonit, which in turn calls GetExMedOcup,
' GetExames, GetMedico and GetRespMonit. These helpers share the class fields: data problems are
' appended to aMsg instead of thrown, and GetEvtMonit fills CPF and Nome for the file name.
' GeraEvento throws aMsg as one exception after the whole tree is built, so all data problems are
' reported together.
Imports System.IO
Imports System.Xml
Imports Devart.Data.PostgreSql
Imports RalvaNia.eSocial2220_2026_07_01

Public Class Avulso_eSocial2220

    Private S2220 As ClassS2220
    ''' <summary>
    ''' Must be set before GetEvtMonit, which copies its TpAmb into the event; signing later uses
    ''' its Cert and Key.
    ''' </summary>
    Private Certificado As Certificado
    ''' <summary>
    ''' Collects data problems as lines ending in vbCrLf; GeraEvento clears it on each call and
    ''' throws it whole when it is non-empty.
    ''' </summary>
    Private aMsg As String
    Private NrInsc As String
    Private CPF, Nome As String

    Public Function GeraEvento(
                              ByVal Codigo_Aso As Integer,
                              ByVal PathSalvaXML As String,
                              ByVal AssinaXML As Boolean,
                              ByVal _Certificado As Certificado,
                              Optional ByRef oDoc As XmlDocument = Nothing
                          ) As Boolean

        Dim ret As Boolean = True

        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        ' Opened on the shared connection; committed once validation returns and rolled back on
        ' any exception, including the one built from aMsg.
        Using scope As PgSqlTransaction = Database.Conn.BeginTransaction()
            Try

                S2220 = ClassS2220.GetS2220(Codigo_Aso)

                If IsNothing(S2220) Then Throw New Exception("A.S.O. não encontrado.")

                aMsg = ""

                Certificado = _Certificado

                Dim eSocial As New eSocial

                ' Must run before the path is built, because GetEvtMonit is what sets CPF and
                ' Nome.
                eSocial.evtMonit = GetEvtMonit()

                ' Resulting path: caller folder, then a subfolder named by NrInsc, then S-2220-,
                ' the current year and month as yyyyMM, -env-esocial-evtMonit-, the CPF, a hyphen,
                ' the name and .xml.
                PathSalvaXML = Path.Combine(PathSalvaXML, S2220.NrInsc, "S-2220-" & Format(Now, "yyyyMM") & "-env-esocial-evtMonit-" & CPF & "-" & Nome & ".xml")
                ArquivoAnterior = File.Exists(PathSalvaXML)

                ' Thrown only after ArquivoAnterior is known, so the catch keeps a file that
                ' existed before this call.
                If aMsg <> "" Then Throw New Exception(aMsg)

                If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
                End If

                oDoc = SerializeToXmlDocument(eSocial, "http://www.esocial.gov.br/schema/evt/evtMonit/v_S_01_03_00")

                'Início Assinatura XML 
                If AssinaXML Then
                    Call AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)
                End If

                Dim validar As New ValidarXML()

                ' ret is the validator's verdict; a False result still reaches Commit, because
                ' only an exception triggers the rollback.
                ret = validar.ValidarXmlDocument(oDoc, PathSalvaXML, "C:\Recursos\Quavetix\eSocial\XSD\evtMonit.xsd", AssinaXML)

                scope.Commit()

            Catch ex As Exception
                scope.Rollback()
                oDoc = Nothing
                ret = False
                ' When the failure came before the path was built, PathSalvaXML still names the
                ' caller's folder, and File.Exists returns False for a directory, so nothing is
                ' removed.
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then
                    File.Delete(PathSalvaXML)
                End If
                Throw ex
            End Try
        End Using

        Return ret

    End Function

    ''' <summary>
    ''' Maps the loaded record onto the evtMonit tree. A missing registration and category, ASO
    ''' type, exam list or doctor data goes to aMsg rather than being thrown, so the returned object
    ''' can be incomplete until GeraEvento rejects it.
    ''' </summary>
    Private Function GetEvtMonit() As eSocialEvtMonit

        Dim evtMonit As New eSocialEvtMonit

        NrInsc = S2220.NrInsc
        evtMonit.Id = IDeSocial(S2220.TpInsc, NrInsc)

        'identificação Evento
        evtMonit.ideEvento = New T_ideEvento_trab() With {
            .tpAmb = Certificado.TpAmb,
            .procEmi = TS_procEmi.Item1,
            .verProc = "2.4.02"
                               }

        'Identificação de Retificação do Evento  
        If S2220.NrRecibo.Trim() = "" Then
            ' A blank receipt number means an original event (Item1); any other value makes it a
            ' rectification (Item2) that carries that receipt, trimmed and passed through
            ' RemoverAcentos.
            evtMonit.ideEvento.indRetif = TS_indRetif.Item1
        Else
            evtMonit.ideEvento.indRetif = TS_indRetif.Item2
            evtMonit.ideEvento.nrRecibo = RemoverAcentos(S2220.NrRecibo.Trim)
        End If

        'Identificação Empregador-Tomador/Dono da Obra/Contratante/Cedente
        evtMonit.ideEmpregador = New T_ideEmpregador() With {
            .tpInsc = S2220.TpInsc,
            .nrInsc = NrInsc
                                           }

        'Identificação do vínculo

        Dim P As ClassPessoa = ClassPessoa.GetPessoa(S2220.CodigoPessoa)

        Nome = P.Nome
        CPF = P.Cpf

        '--> Trabalhador
        evtMonit.ideVinculo = New T_ideVinculo_sst() With {
            .cpfTrab = CPF
                                        }

        ' At least one of registration or category is required, and both are sent when both are
        ' present. Example: a blank registration with CodCateg 0 only adds a message; a blank
        ' registration with a non-zero CodCateg sends just codCateg.
        If String.IsNullOrWhiteSpace(S2220.Matricula) AndAlso S2220.CodCateg = 0 Then
            aMsg &= "-Preencha a Matricula ou a Categoria do Funcionario." & vbCrLf
        Else
            ' VB's Trim and string comparison treat Nothing as an empty string, so a missing or
            ' blank registration number is skipped here.
            If Trim(S2220.Matricula) <> "" Then evtMonit.ideVinculo.matricula = S2220.Matricula.Trim
            If S2220.CodCateg <> 0 Then evtMonit.ideVinculo.codCateg = S2220.CodCateg
        End If

        Dim Ex_Med_Ocup As eSocialEvtMonitExMedOcup = GetExMedOcup()

        evtMonit.exMedOcup = Ex_Med_Ocup

        'aso
        Dim Aso As New eSocialEvtMonitExMedOcupAso

        ' Aso is attached by reference before its fields are set, so the assignments below still
        ' end up inside evtMonit.
        Ex_Med_Ocup.aso = Aso

        Aso.dtAso = S2220.DtAso
        ' resAso becomes 1 when ResAso is True and 2 otherwise, but it is serialized only when the
        ' ResultadoAso flag is set.
        Aso.resAso = IIf(S2220.ResAso, 1, 2)
        Aso.resAsoSpecified = S2220.ResultadoAso

        Aso.exame = GetExames()

        Dim Medico As eSocialEvtMonitExMedOcupAsoMedico = GetMedico()

        ' Nothing means either there is no doctor row or the row failed the checks; only the
        ' second case has already added to aMsg.
        If Not IsNothing(Medico) Then
            Aso.medico = Medico
        End If


        Dim RespMonit As eSocialEvtMonitExMedOcupRespMonit = GetRespMonit()

        If Not IsNothing(RespMonit) Then
            Ex_Med_Ocup.respMonit = RespMonit
        End If

        Return evtMonit

    End Function

    ''' <summary>
    ''' Looks up tpExameOcup for the record's TipoAso in public.tpaso. A missing or DBNull result
    ''' adds a message and leaves the field at its default.
    ''' </summary>
    Private Function GetExMedOcup() As eSocialEvtMonitExMedOcup

        Dim Ocup As New eSocialEvtMonitExMedOcup

        Dim o = vDados("esocial", "public.tpaso", "codtpaso = " & S2220.TipoAso)

        If IsNothing(o) OrElse IsDBNull(o) Then
            aMsg &= "-Preencha o Tipo do ASO Ocupacional." & vbCrLf
        Else
            Ocup.tpExameOcup = o
        End If

        Return Ocup
    End Function

    ''' <summary>
    ''' Converts each exam of the record into an exam element; if the list ends up empty, a message
    ''' is added but the empty array is still returned.
    ''' </summary>
    Private Function GetExames() As eSocialEvtMonitExMedOcupAsoExame()

        Dim ListaExames As eSocialEvtMonitExMedOcupAsoExame() = {}

        For Each Exame As ClassS2220.Exames In S2220.LstExames

            ' procRealizado is left-padded with zeros to four characters, e.g. 281 becomes "0281"
            ' and 12 becomes "0012". One record-level flag, ResultadoExame, decides for every exam
            ' whether indResult is serialized.
            Dim exam As New eSocialEvtMonitExMedOcupAsoExame() With {
                .dtExm = Exame.DtExm,
                .procRealizado = Exame.ProcRealizado.ToString.PadLeft(4, "0"c),
                .indResult = Exame.IndResult,
                .indResultSpecified = S2220.ResultadoExame
                                                                    }
            If Not String.IsNullOrWhiteSpace(Exame.ObsProc) Then exam.obsProc = RemoverAcentos(Exame.ObsProc)

            ' ordExame is serialized only for procedure code 281; for any other code its Specified
            ' flag is cleared, so the value is left out.
            If Exame.ProcRealizado = 281 Then
                exam.ordExameSpecified = True
                exam.ordExame = Exame.OrdExame
            Else
                exam.ordExameSpecified = False
            End If

            ListaExames.Add(exam)
        Next

        If ListaExames.Length < 1 Then
            aMsg &= "-Não existem exames realizados." & vbCrLf
        End If

        Return ListaExames
    End Function

    ''' <summary>
    ''' Reads the ASO's issuing doctor from public.medicos by CodigoMedico. With no row it returns
    ''' Nothing without a message; with a row that fails the checks it returns Nothing and adds a
    ''' heading plus one line per failed rule.
    ''' </summary>
    Private Function GetMedico() As eSocialEvtMonitExMedOcupAsoMedico

        Dim Med As eSocialEvtMonitExMedOcupAsoMedico = Nothing

        Dim sql As String = "SELECT nome, cpf, crm, ufcrm 
FROM public.medicos WHERE codmedico = " & S2220.CodigoMedico

        Using r As PgSqlDataReader = AbreReader(sql, Database.Conn)
            If r.Read Then

                ' A row is accepted when the trimmed name has at least 2 characters, the trimmed
                ' CRM has 1 to 8 characters and the untrimmed UF has exactly 2. Example: a valid
                ' name, CRM "123456789" and UF "SP" fail only the CRM limit, giving the heading
                ' plus the 8-character line.
                If r("nome").ToString.Trim.Length > 1 AndAlso r("crm").ToString.Trim.Length > 0 AndAlso r("crm").ToString.Trim.Length < 9 AndAlso r("ufcrm").ToString.Length = 2 Then
                    ' Enum.Parse throws when the UF text is not a TS_uf member name, which aborts
                    ' GeraEvento through its catch.
                    Med = New eSocialEvtMonitExMedOcupAsoMedico() _
                    With {
                        .nmMed = RemoverAcentos(r!nome.ToString.Trim),
                        .nrCRM = RemoverAcentos(r!crm.ToString.Trim),
                        .ufCRM = [Enum].Parse(GetType(TS_uf), CStr(r!ufcrm)),
                        .ufCRMSpecified = True
                    }
                Else
                    aMsg &= "-Confira as informações do Médico emitente do ASO:" & vbCrLf
                    If r("nome").ToString.Trim.Length < 2 Then
                        aMsg &= "  -Nome do Médico." & vbCrLf
                    End If
                    If r("crm").ToString.Trim.Length < 1 Then
                        aMsg &= "  -CRM do Médico." & vbCrLf
                    End If
                    If r("crm").ToString.Trim.Length > 8 Then
                        aMsg &= "  -CRM do Médico pode conter no Maximo 8 caracter." & vbCrLf
                    End If
                    If r("ufcrm").ToString.Length <> 2 Then
                        aMsg &= "  -UF de Expedição do CRM." & vbCrLf
                    End If
                End If

            End If
        End Using

        Return Med
    End Function


    ''' <summary>
    ''' Reads the responsible doctor from public.medicos by CodigoRespMonit. No row or a blank name
    ''' returns Nothing without a message. Otherwise every rule is checked, so all failures are
    ''' reported, and the object is built only when all of them pass.
    ''' </summary>
    Private Function GetRespMonit() As eSocialEvtMonitExMedOcupRespMonit

        Dim RespMonit As eSocialEvtMonitExMedOcupRespMonit = Nothing

        Dim sql As String = "SELECT nome, cpf, crm, ufcrm
FROM public.medicos WHERE codmedico = " & S2220.CodigoRespMonit

        Using r As PgSqlDataReader = AbreReader(sql, Database.Conn)
            If r.Read Then

                If r("nome").ToString.Trim <> "" Then

                    Dim Res As Boolean = True

                    If r("nome").ToString.Trim.Length < 2 Then
                        aMsg &= "-Verifique o Nome do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                        Res = False
                    End If

                    If r("crm").ToString.Trim.Length < 1 Then
                        aMsg &= "-Verifique o CRM do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                        Res = False
                    End If

                    ' Unlike GetMedico, this check trims the UF before measuring its length, and
                    ' it places no upper limit on the CRM.
                    If r("ufcrm").ToString.Trim.Length <> 2 Then
                        aMsg &= "-Verifique o UF de Expedição do CRM do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                        Res = False
                    End If

                    If Res Then
                        RespMonit = New eSocialEvtMonitExMedOcupRespMonit() With {
                             .nmResp = RemoverAcentos(r!nome.ToString.Trim),
                             .nrCRM = RemoverAcentos(r!crm.ToString.Trim),
                             .ufCRM = [Enum].Parse(GetType(TS_uf), CStr(r!ufcrm))
                         }

                        ' cpfResp is optional and is set only when SoNro of the trimmed CPF is
                        ' non-empty.
                        If SoNro(r!cpf.ToString.Trim) <> "" Then
                            RespMonit.cpfResp = SoNro(r!cpf.ToString.Trim)
                        End If
                    End If

                End If

            End If


        End Using

        Return RespMonit

    End Function


End Class
