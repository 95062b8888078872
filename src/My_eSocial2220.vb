' Builds an eSocial S-2220 monitoring event (evtMonit) for one ASO from two PostgreSQL queries,
' then serializes it, optionally signs it, and validates it against an XSD, returning the
' validation result. S2220 opens a transaction on the shared Conn and reads the ASO header through
' Get_SQL_ASO. It then reads the ASO's exam lines through Get_SQL_ASO_Exames and fills the
' generated schema objects, collecting missing-data messages in Msg. Only when no message was
' collected is the output directory created and the document serialized; the target file path is
' handed to the validator. On any exception the transaction is rolled back, oDoc is cleared, a
' file is deleted only if this call created it, and the exception is rethrown.
Imports System.IO
Imports System.Xml
Imports Devart.Data.PostgreSql
Imports RalvaNia.eSocial2220_2026_07_01

Public Class My_eSocial2220

    ''' <summary>
    ''' When a.codfirma is null the employer, registration, category and result flags come from
    ''' asos_particular_firma_funcionario; otherwise they come from firmas and funcionarios. If an
    ''' esocial_s2240 row exists for the employee, its registration and category win. The
    ''' responsible doctor is found through esoc_s1020 by company and lotação. Several matching
    ''' S-2240 rows yield several result rows, and S2220 reads only the first.
    ''' </summary>
    Private Shared Function Get_SQL_ASO(ByVal Codigo_Aso As Integer) As String
        Return "SELECT
    CASE WHEN a.codfirma ISNULL THEN par.tpinsc::VARCHAR ELSE f.cgccpfcnpj END AS cgccpfcnpj,
    CASE WHEN a.codfirma ISNULL THEN par.nrinsc ELSE f.cgc END AS cgc,
    p.cic,
    p.nome as nomepaciente,
    t.esocial as tipo,
    a.apto,
    a.finalizado as data,
    a.esocial,
    m.cpf as cpfm,
    m.crm,
    m.ufcrm,
    m.nome,
    mr.cpf as cpfr,
    mr.nome as nomer,
    mr.crm as crmr,
    mr.ufcrm as ufcrmr,
    CASE WHEN a.codfirma ISNULL THEN par.matricula ELSE
    CASE WHEN e.codfuncionario ISNULL THEN 
    	fu.matricula
    ELSE    
    	e.idevinculo_matricula
    END END AS idevinculo_matricula,
    CASE WHEN a.codfirma ISNULL THEN par.codigo_categoria_trabalhador ELSE
    CASE WHEN e.codfuncionario ISNULL THEN 
    	fu.codigo_categoria_trabalhador
    ELSE
    	e.idevinculo_codcateg
    END END AS idevinculo_codcateg,
    CASE WHEN a.codfirma ISNULL THEN par.resultado_aso_esocial ELSE fu.resultado_aso_esocial END AS resultado_aso_esocial,
    CASE WHEN a.codfirma ISNULL THEN par.resultado_exame_esocial ELSE fu.resultado_exame_esocial END AS resultado_exame_esocial
FROM public.asos a 
LEFT JOIN public.firmas f ON a.codfirma = f.codfirma 
LEFT JOIN public.pacientes p ON a.codpaciente = p.codpaci 
LEFT JOIN public.funcionarios fu ON a.codfuncionario = fu.codfuncionario 
LEFT JOIN public.tpaso t ON a.codtpaso = t.codtpaso 
LEFT JOIN public.medicos m ON a.codmedex = m.codmedico 
LEFT JOIN public.esoc_s1020 es ON a.codfirma = es.codfirma AND a.codlotacao = es.codlotacao 
LEFT JOIN public.medicos mr ON es.codmedico = mr.codmedico 
LEFT JOIN esocial.esocial_s2240 e ON e.codfuncionario = a.codfuncionario
LEFT JOIN public.asos_particular_firma_funcionario par ON par.codaso = a.codaso 
WHERE a.codaso = " & Codigo_Aso
    End Function

    ''' <summary>
    ''' The inner join drops exam lines with no matching tpexame row. Lines that were not performed
    ''' are still returned, and the caller filters them out on realizado.
    ''' </summary>
    Private Shared Function Get_SQL_ASO_Exames(ByVal Codigo_Aso As Integer) As String
        Return "SELECT c.*,
    t.esocial,
    t.esocial_obsproc,
    t.nome
FROM corpoasos c JOIN tpexame t ON c.codtpexame = t.codtpexame
WHERE c.codaso = " & Codigo_Aso
    End Function

    ''' <summary>
    ''' Returns the schema validation result. Missing data raises an exception instead, after
    ''' rolling back; a file that was already at the output path stays.
    ''' </summary>
    Shared Function S2220(ByVal Codigo_Aso As Integer, ByVal PathSalvaXML As String, ByVal AssinaXML As Boolean, ByVal Certificado As Certificado, Optional ByRef oDoc As Xml.XmlDocument = Nothing) As Boolean
        ' Overwritten by the validator's result, and set to False in the catch before the rethrow.
        S2220 = True
        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        ' Both readers and the scalar command run on Conn inside this transaction. Commit happens
        ' only after validation returns; any exception rolls back.
        Using oTr As PgSqlTransaction = Conn.BeginTransaction
            Try
                Dim oesocial As New eSocial
                Dim evtMonit As New eSocialEvtMonit
                Dim exMedOcup As New eSocialEvtMonitExMedOcup
                Dim Aso As New eSocialEvtMonitExMedOcupAso
                oesocial.evtMonit = evtMonit

                Dim Msg As String = ""

                ' Only the first row is used. When there is no row, Msg is replaced by a single
                ' generic message, which the check after this block throws.
                Using xASO As PgSqlDataReader = AbreReader(Get_SQL_ASO(Codigo_Aso), Conn)
                    If xASO.Read() Then
                        Dim Insc As String = xASO("cgc")
                        evtMonit.Id = IDeSocial(xASO("cgccpfcnpj"), Insc)
                        evtMonit.ideEvento = New T_ideEvento_trab With {
                            .tpAmb = Certificado.TpAmb,
                            .procEmi = TS_procEmi.Item1,
                            .verProc = "2.4.02"
                        }
                        ' A blank esocial column marks an original event (Item1). A stored receipt
                        ' marks Item2, and that receipt is attached as nrRecibo with accents
                        ' removed.
                        If xASO("esocial").ToString.Trim = "" Then
                            evtMonit.ideEvento.indRetif = TS_indRetif.Item1
                        Else
                            evtMonit.ideEvento.indRetif = TS_indRetif.Item2
                            evtMonit.ideEvento.nrRecibo = RemoverAcentos(xASO("esocial").ToString.Trim)
                        End If

                        evtMonit.ideEmpregador = New T_ideEmpregador With {
                            .tpInsc = xASO("cgccpfcnpj").ToString.Trim,
                            .nrInsc = Insc
                        }
                        evtMonit.ideVinculo = New T_ideVinculo_sst With {
                            .cpfTrab = SoNro(xASO("cic").ToString.Trim)
                        }
                        ' At least one of registration or category is required. When one is
                        ' present, only the non-blank or non-zero values are set, so either may be
                        ' left out of the XML.
                        If String.IsNullOrWhiteSpace(xASO("idevinculo_matricula").ToString) AndAlso xASO("idevinculo_codcateg") = 0 Then
                            Msg &= "-Preencha a Matricula ou a Categoria do Funcionario." & vbCrLf
                        Else
                            If xASO("idevinculo_matricula").ToString.Trim <> "" Then
                                evtMonit.ideVinculo.matricula = xASO("idevinculo_matricula").ToString.Trim
                            End If
                            If xASO("idevinculo_codcateg") <> 0 Then
                                evtMonit.ideVinculo.codCateg = SoNro(xASO("idevinculo_codcateg").ToString.Trim)
                            End If
                        End If
                        evtMonit.exMedOcup = exMedOcup
                        ' A missing type only adds a message. A missing completion date, checked
                        ' next, throws at once and discards every message collected so far.
                        If IsDBNull(xASO("tipo")) Then
                            Msg &= "-Preencha o Tipo do ASO Opcupacional." & vbCrLf
                        Else
                            exMedOcup.tpExameOcup = xASO("tipo")
                        End If
                        exMedOcup.aso = Aso
                        If IsDBNull(xASO("data")) Then
                            Throw New System.Exception("Esta faltando a data que foi finalizado o ASO. Vá em Resultados e preencha o campo.")
                        Else
                            Aso.dtAso = xASO("data")
                        End If
                        ' apto True maps to 1 and False to 2.
                        Aso.resAso = CType(IIf(xASO("apto"), 1, 2), SByte)
                        Aso.resAsoSpecified = xASO("resultado_aso_esocial") ' O Unico Elemento que tem Specified que é Nillable

                        ' Starts as an empty array; Add grows it by one for each performed exam.
                        Dim ListaExames(-1) As eSocialEvtMonitExMedOcupAsoExame

                        Using xExames As PgSqlDataReader = AbreReader(Get_SQL_ASO_Exames(Codigo_Aso), Conn)
                            While xExames.Read
                                If xExames("realizado") Then
                                    ' procRealizado is left-padded to four characters, so code 281
                                    ' becomes "0281". indResultSpecified comes from the ASO-level
                                    ' flag, so it is the same for every exam of this ASO.
                                    Dim xExame As New eSocialEvtMonitExMedOcupAsoExame With {
                                        .dtExm = xExames("data"),
                                        .procRealizado = xExames("esocial").ToString.PadLeft(4, "0"),
                                        .indResult = xExames("resultado"),
                                        .indResultSpecified = xASO("resultado_exame_esocial")
                                    }
                                    If Not String.IsNullOrWhiteSpace(xExames("esocial_obsproc").ToString) Then
                                        xExame.obsProc = RemoverAcentos(xExames("esocial_obsproc").ToString)
                                    End If
                                    If Not IsDBNull(xExames("esocial")) Then
                                        ' For code 281, ordExame is 1 only when this exam's date
                                        ' equals the earliest date of any performed 281 exam
                                        ' across all ASOs of the same patient. For example, a
                                        ' later return-to-work exam by the same patient gets 2.
                                        ' The comparison is full DateTime equality, so time parts
                                        ' matter.
                                        Select Case xExames("esocial")
                                            Case 281 ' 0281 	RETORNO AO TRABALHO 	Deve ser utilizado quando o exame tiver correspondência com as atividades de RETORNO AO TRABALHO (ATO DECM N.º 001/2017).
                                                xExame.ordExameSpecified = True
                                                Dim dtAux As New DateTime
                                                Dim sqlPrimeiroRetorno As String = "
SELECT c.data FROM asos a
LEFT JOIN corpoasos c ON c.codaso = a.codaso
LEFT JOIN tpexame e ON e.codtpexame = c.codtpexame
WHERE c.realizado AND e.esocial = 281 AND a.codpaciente = (
SELECT codpaciente FROM asos WHERE codaso = " & Codigo_Aso & ")
ORDER BY c.data, c.codaso LIMIT 1"
                                                Using Cmd As New PgSqlCommand(sqlPrimeiroRetorno, Conn)
                                                    dtAux = Cmd.ExecuteScalar
                                                End Using
                                                If xExame.dtExm = dtAux Then
                                                    xExame.ordExame = 1
                                                Else
                                                    xExame.ordExame = 2
                                                End If
                                            Case Else
                                                xExame.ordExameSpecified = False
                                        End Select
                                    Else
                                        xExame.ordExameSpecified = False
                                    End If
                                    Add(ListaExames, xExame)

                                    ' This check runs after Add, so an exam with a blank code
                                    ' still enters the list, padded to "0000". The message it adds
                                    ' then stops the event before serialization.
                                    If xExames("esocial").ToString.Trim = "" Then
                                        Msg &= "-Preencha o Código do procedimento Realizado: " & xExames("nome").ToString.Trim & "." & vbCrLf
                                    End If
                                End If
                            End While
                        End Using
                        ' No performed exams, including the case where every line has realizado
                        ' false, adds a message.
                        If ListaExames.Length < 1 Then
                            Msg &= "-Não existem exames realizados." & vbCrLf
                        End If
                        Aso.exame = ListaExames
                        ' The issuing doctor needs a trimmed name of at least 2 characters, a
                        ' trimmed CRM of 1 to 8 characters, and an untrimmed UF of exactly 2
                        ' characters. Only when all of these pass is medico built; otherwise one
                        ' detail line is added for each failing field. Enum.Parse throws when the
                        ' UF is not a TS_uf member name, and that lands in the catch.
                        If Not xASO("nome").ToString.Trim.Length > 1 OrElse Not xASO("crm").ToString.Trim.Length > 0 OrElse Not xASO("crm").ToString.Trim.Length < 9 OrElse Not xASO("ufcrm").ToString.Length = 2 Then
                            Msg &= "-Confira as informações do Médico emitente do ASO:" & vbCrLf
                            If xASO("nome").ToString.Trim.Length < 2 Then
                                Msg &= "  -Nome do Médico." & vbCrLf
                            End If
                            If xASO("crm").ToString.Trim.Length < 1 Then
                                Msg &= "  -CRM do Médico." & vbCrLf
                            End If
                            If xASO("crm").ToString.Trim.Length > 8 Then
                                Msg &= "  -CRM do Médico pode conter no Maximo 8 caracter." & vbCrLf
                            End If
                            If Not xASO("ufcrm").ToString.Length = 2 Then
                                Msg &= "  -UF de Expedição do CRM." & vbCrLf
                            End If
                        Else
                            Aso.medico = New eSocialEvtMonitExMedOcupAsoMedico With {
                                .nmMed = RemoverAcentos(xASO("nome").ToString.Trim),
                                .nrCRM = RemoverAcentos(xASO("crm").ToString.Trim),
                                .ufCRM = [Enum].Parse(GetType(TS_uf), xASO("ufcrm")),
                                .ufCRMSpecified = True
                            }
                        End If


                        ' The PCMSO coordinator is optional and is checked only when a name is
                        ' present. Unlike the issuing doctor, the CRM has no length cap and the UF
                        ' is trimmed before the length test. cpfResp is set only when digits
                        ' remain after SoNro.
                        If xASO("nomer").ToString.Trim <> "" Then
                            Dim ok As Boolean = True
                            If Not xASO("nomer").ToString.Trim.Length > 1 Then
                                Msg &= "-Verifique o Nome do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                                ok = False
                            End If
                            If xASO("crmr").ToString.Trim.Length < 1 Then
                                Msg &= "-Verifique o CRM do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                                ok = False
                            End If
                            If xASO("ufcrmr").ToString.Trim.Length <> 2 Then
                                Msg &= "-Verifique o UF de Expedição do CRM do Médico Responsável/Coordenador do PCMSO." & vbCrLf
                                ok = False
                            End If
                            If ok Then
                                exMedOcup.respMonit = New eSocialEvtMonitExMedOcupRespMonit With {
                                    .nmResp = RemoverAcentos(xASO("nomer").ToString.Trim),
                                    .nrCRM = RemoverAcentos(xASO("crmr").ToString.Trim),
                                    .ufCRM = [Enum].Parse(GetType(TS_uf), xASO("ufcrmr"))
                                }
                                If SoNro(xASO("cpfr").ToString.Trim) <> "" Then
                                    exMedOcup.respMonit.cpfResp = SoNro(xASO("cpfr").ToString.Trim)
                                End If
                            End If
                        End If

                        ' The path is the base folder, then a folder of the CNPJ/CPF digits, then
                        ' a file name. That name carries the current month, the worker's CPF and
                        ' the patient's name, so two ASOs for the same worker in the same month
                        ' map to the same file.
                        PathSalvaXML = Path.Combine(PathSalvaXML, SoNro(xASO("cgc").ToString.Trim), "S-2220-" & Format(Now, "yyyyMM") & "-env-esocial-evtMonit-" & evtMonit.ideVinculo.cpfTrab & "-" & xASO("nomepaciente").ToString.Trim & ".xml")
                        ' Recorded before anything writes the file, so the catch can tell whether
                        ' the file predates this call.
                        ArquivoAnterior = File.Exists(PathSalvaXML)
                    Else
                        Msg = "Não foi possível criar Arquivo para o eSocial"
                    End If
                End Using

                ' All collected problems are raised together as one exception, one per line.
                If Msg <> "" Then
                    Throw New System.Exception(Msg)
                End If

                ' Reached only when no data problem was found, so nothing is created on the file
                ' system for incomplete ASOs.
                If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))

                oDoc = SerializeToXmlDocument(oesocial, "http://www.esocial.gov.br/schema/evt/evtMonit/v_S_01_03_00")

                ' Signing happens before validation, so the validator receives the signed document
                ' along with the AssinaXML flag.
                If AssinaXML Then
                    AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)
                End If
                Dim Valida As New ValidarXML
                ' A False validation result is returned normally and the transaction is still
                ' committed; only exceptions roll back.
                S2220 = Valida.ValidarXmlDocument(oDoc, PathSalvaXML, "C:\Recursos\Quavetix\eSocial\XSD\evtMonit.xsd", AssinaXML)

                oTr.Commit()
            Catch ex As Exception
                ' oDoc is cleared so the ByRef caller never receives a partial document. The file
                ' is deleted only when it did not exist before this call.
                oTr.Rollback()
                oDoc = Nothing
                S2220 = False
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then File.Delete(PathSalvaXML)
                Throw ex
            End Try
        End Using

    End Function

End Class
