' Builds, optionally signs and validates the eSocial S-2221 (toxicological exam) event XML for one
' stored record. S2221 loads the record by id, then GetDadosFuncionario fills the employer and
' worker fields from the database, and only then can EvtToxic assemble the nested parts, because
' they read those fields and the record. Certificado must be set before EvtToxic runs, since
' IdeEvento takes the environment from it. The serialized document stays in the public oDoc. On
' any failure oDoc is cleared and a file newly created at the event's path is removed.
Imports System.IO
Imports System.Xml

Public Class My_eSocial2221
    ''' <summary>
    ''' Record loaded by S2221; it supplies the exam data and the receipt number that decides
    ''' whether the event is a rectification.
    ''' </summary>
    Private eSocial_s2221 As Models.Esocial_s2221

    ''' <summary>
    ''' Filled from the last row GetDadosFuncionario reads; if the query returns no row they keep
    ''' their previous values.
    ''' </summary>
    Private tpInsc As Int16
    Private nrInsc As String
    Private nome As String
    Private cpfTrab As String
    Private matricula As String
    Private codCateg As Int16
    Private Certificado As Certificado
    Public oDoc As XmlDocument

    ''' <summary>
    ''' The Id is derived from tpInsc and nrInsc, so this must run after GetDadosFuncionario.
    ''' </summary>
    Private Function EvtToxic() As eSocial2221_2026_07_01.eSocialEvtToxic
        Return New eSocial2221_2026_07_01.eSocialEvtToxic With {
            .Id = Biblioteca.IDeSocial(tpInsc, nrInsc),
            .ideEvento = IdeEvento(),
            .ideEmpregador = IdeEmpregador(),
            .ideVinculo = IdeVinculo(),
            .toxicologico = Toxicologico()
        }
    End Function

    Private Function IdeEvento() As eSocial2221_2026_07_01.T_ideEvento_trab_PJ_sem_simplificado
        Dim _IdeEvento = New eSocial2221_2026_07_01.T_ideEvento_trab_PJ_sem_simplificado With {
            .tpAmb = Certificado.TpAmb,
            .procEmi = eSocial2221_2026_07_01.TS_procEmi.Item1,
            .verProc = "2.4.02"
        }
        ' With no stored receipt the event goes out as a new one. With a receipt it rectifies the
        ' event that receipt identifies, and the receipt itself is sent alongside.
        If String.IsNullOrWhiteSpace(eSocial_s2221.Nrrecibo) Then
            _IdeEvento.indRetif = eSocial2221_2026_07_01.TS_indRetif.Item1
        Else
            _IdeEvento.indRetif = eSocial2221_2026_07_01.TS_indRetif.Item2
            _IdeEvento.nrRecibo = eSocial_s2221.Nrrecibo
        End If
        Return _IdeEvento
    End Function

    Private Function IdeEmpregador() As eSocial2221_2026_07_01.T_ideEmpregador
        Return New eSocial2221_2026_07_01.T_ideEmpregador With {
            .tpInsc = tpInsc,
            .nrInsc = nrInsc
        }
    End Function

    Private Function IdeVinculo() As eSocial2221_2026_07_01.eSocialEvtToxicIdeVinculo
        Dim _IdeVinculo = New eSocial2221_2026_07_01.eSocialEvtToxicIdeVinculo With {
            .cpfTrab = cpfTrab
        }

        ' A worker without a matricula, including one whose column is null, makes the whole build
        ' throw; S2221 catches the exception, clears oDoc and rethrows it.
        If String.IsNullOrWhiteSpace(matricula) Then
            Throw New Exception("Evento 2221 (Toxicológico) aceita somente matrícula. Preencha a matrícula.")
        Else
            _IdeVinculo.matricula = matricula
        End If

        Return _IdeVinculo
    End Function

    Private Function Toxicologico() As eSocial2221_2026_07_01.eSocialEvtToxicToxicologico
        Dim _Toxicologico = New eSocial2221_2026_07_01.eSocialEvtToxicToxicologico With {
            .dtExame = eSocial_s2221.Dtexame,
            .cnpjLab = eSocial_s2221.Cnpjlab,
            .codSeqExame = Biblioteca.RemoverAcentos(eSocial_s2221.Codseqexame),
            .nmMed = Biblioteca.RemoverAcentos(eSocial_s2221.Nmmed)
        }
        ' The CRM fields are optional and are set only when present. ufCRMSpecified makes the
        ' serializer emit ufCRM. Enum.Parse is case-sensitive here, so Ufcrm must match a TS_uf
        ' member name exactly or it throws.
        If Not String.IsNullOrWhiteSpace(eSocial_s2221.Nrcrm) Then _Toxicologico.nrCRM = Biblioteca.RemoverAcentos(eSocial_s2221.Nrcrm)
        If Not String.IsNullOrWhiteSpace(eSocial_s2221.Ufcrm) Then
            _Toxicologico.ufCRMSpecified = True
            _Toxicologico.ufCRM = System.Enum.Parse(GetType(eSocial2221_2026_07_01.TS_uf), eSocial_s2221.Ufcrm)
        End If

        Return _Toxicologico
    End Function

    Public Async Function S2221(id As Integer, PathSalvaXML As String, AssinaXML As Boolean, Certificado As Certificado) As Task(Of Boolean)
        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        Try
            Me.Certificado = Certificado
            eSocial_s2221 = Await Models.Esocial_s2221.GetItemAsync(id)

            Await GetDadosFuncionario()

            ' The path is built from data read by GetDadosFuncionario, so it must follow that
            ' call. It combines the nrInsc folder with the current year-month, the CPF and the
            ' name.
            PathSalvaXML = Path.Combine(PathSalvaXML, nrInsc, "S-2221-" & Format(Now, "yyyyMM") & "-env-esocial-evtToxic-" & cpfTrab & "-" & nome & ".xml")
            ArquivoAnterior = File.Exists(PathSalvaXML)

            Dim obj As New eSocial2221_2026_07_01.eSocial With {
                .evtToxic = EvtToxic()
            }

            If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
            End If

            oDoc = Biblioteca.SerializeToXmlDocument(obj, "http://www.esocial.gov.br/schema/evt/evtToxic/v_S_01_03_00")

            ' Signing happens before validation, so the validator sees the signed document.
            If AssinaXML Then Assinatura.AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)

            Dim oValidarXML As New ValidarXML
            ' The path goes to the validator. The catch block treats a file at that path as this
            ' run's output unless it existed beforehand.
            Return oValidarXML.ValidarXmlDocument(oDoc, PathSalvaXML, $"C:\Recursos\Quavetix\eSocial\XSD\evtToxic.xsd", AssinaXML)
        Catch ex As Exception
            oDoc = Nothing
            ' A failure to delete the file is swallowed so that the original exception is the one
            ' rethrown.
            Try
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then File.Delete(PathSalvaXML)
            Catch ex2 As Exception

            End Try
            Throw ex
        End Try
    End Function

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

        Try
            Dim _Conn = Await Library.Connection.GetConnAsync()

            Using Cmd = New Devart.Data.PostgreSql.PgSqlCommand(SQL, _Conn)

                Cmd.Parameters.Add(":codfuncionario", Devart.Data.PostgreSql.PgSqlType.Int).Value = eSocial_s2221.Funcionario_id

                Using dr = Await Cmd.ExecuteReaderAsync()
                    While dr.Read()
                        ' Only matricula tolerates null. A firm or patient row missing from the
                        ' LEFT JOINs yields DBNull, and these conversions then throw.
                        tpInsc = dr("tpinsc")
                        nrInsc = Biblioteca.SoNro(dr("nrinsc"))
                        nome = dr("nome")
                        cpfTrab = Biblioteca.SoNro(dr("cpf"))
                        matricula = DB.DBNullToNothing(dr("matricula"))
                        codCateg = dr("codcateg")
                    End While
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
