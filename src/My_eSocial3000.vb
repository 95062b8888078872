' Builds, optionally signs and validates an eSocial S-3000 exclusion event, which cancels an event
' sent earlier by citing its receipt number. GetEvento reads the employer, worker, event type and
' receipt through either of two link tables: one leads to S-2240 records and the other to exam
' (ASO) rows. GeraEvento stores that result and the certificate in fields that GetEvtExclusao
' reads, so they must be set before that call. It then serializes, signs and validates the
' document. All of this runs inside a transaction on the shared connection. The document is
' returned through the ByRef oDoc.
Imports System.IO
Imports System.Xml

Public Class My_eSocial3000
    ''' <summary>
    ''' Set on every GeraEvento call. GetEvtExclusao depends on it being loaded first.
    ''' </summary>
    Private Evento As S3000
    Private Certificado As Certificado
    ''' <summary>
    ''' Reset to empty on every call. Any non-empty value aborts generation once the output path is
    ''' known.
    ''' </summary>
    Private aMsg As String
    Private NrInsc As String

    Private Class S3000
        Public Property tpInsc As Short
        Public Property nrInsc As String
        Public Property tpEvento As Short
        Public Property nrRecEvt As String
        Public Property Nome As String
        Public Property CPF As String

        ''' <summary>
        ''' UNION drops duplicate rows across both link tables. Only the first row is read, and with
        ''' no ORDER BY which branch supplies it is not fixed. Returns Nothing when neither table
        ''' links the code.
        ''' </summary>
        Public Shared Function GetEvento(_Codigo As Integer) As S3000
            Dim obj As S3000 = Nothing

            Dim SQL As String = "SELECT fir.cgccpfcnpj, fir.cgc, e.tpevento, e.nrrecibo, p.nome, p.cic
FROM esocial.s3000_s2240 l
LEFT JOIN esocial.s3000 e ON e.codigo = l.codigo_s3000
LEFT JOIN esocial.esocial_s2240 es ON es.codigo = l.codigo_esocial_s2240
LEFT JOIN public.funcionarios fun ON fun.codfuncionario = es.codfuncionario
LEFT JOIN public.firmas fir ON fir.codfirma = fun.codfirma
LEFT JOIN public.pacientes p ON p.codpaci = fun.codpaci
WHERE l.codigo_s3000 = " & _Codigo & "

UNION

SELECT fir.cgccpfcnpj, fir.cgc, e.tpevento, e.nrrecibo, p.nome, p.cic
FROM esocial.s3000_s2220 l
LEFT JOIN esocial.s3000 e ON e.codigo = l.codigo_s3000
LEFT JOIN public.asos a ON a.codaso = l.codaso
LEFT JOIN public.firmas fir ON fir.codfirma = a.codfirma
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
WHERE l.codigo_s3000 = " & _Codigo

            Using dr As Devart.Data.PostgreSql.PgSqlDataReader = Database.AbreReader(SQL, Database.Conn)
                If dr.Read Then
                    ' All columns are converted directly. A null receipt, type or name coming from
                    ' the LEFT JOINs throws here.
                    obj = New S3000 With {
                        .tpInsc = dr("cgccpfcnpj"),
                        .nrInsc = Biblioteca.SoNro(dr("cgc")),
                        .tpEvento = dr("tpevento"),
                        .nrRecEvt = dr("nrrecibo"),
                        .Nome = dr("nome"),
                        .CPF = Biblioteca.SoNro(dr("cic"))
                    }
                End If
            End Using

            Return obj
        End Function
    End Class

    Public Function GeraEvento(Codigo As Integer, PathSalvaXML As String, AssinaXML As Boolean, _Certificado As Certificado, Optional ByRef oDoc As XmlDocument = Nothing) As Boolean
        ' Starts as True, but the validator's result replaces it on success and the catch sets
        ' False.
        GeraEvento = True

        ' A file already at the event's path is an earlier event's (same worker, month and receipt); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        ' Commit happens whenever no exception is thrown, including when the validator returns
        ' False. Any exception rolls back.
        Using Transaction As Devart.Data.PostgreSql.PgSqlTransaction = Database.Conn.BeginTransaction
            Try
                Evento = S3000.GetEvento(Codigo)
                If IsNothing(Evento) Then Throw New Exception("S-3000 não encontrado.")
                aMsg = ""
                Certificado = _Certificado
                Dim obj As New eSocial3000_2026_07_01.eSocial With {
                    .evtExclusao = GetEvtExclusao()
                }

                ' Including the receipt keeps exclusions of different events for the same worker
                ' and month in separate files.
                PathSalvaXML = Path.Combine(PathSalvaXML, Evento.nrInsc, "S-3000-" & Format(Now, "yyyyMM") & "-env-esocial-evtExclusao-" & Evento.CPF & "-" & Evento.Nome & "-Recibo-" & Evento.nrRecEvt & ".xml")
                ArquivoAnterior = File.Exists(PathSalvaXML)
                ' This is checked after the path is set; the catch block leaves a file that was
                ' already at that path.
                If aMsg <> "" Then Throw New Exception(aMsg)

                If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
                End If

                oDoc = Biblioteca.SerializeToXmlDocument(obj, "http://www.esocial.gov.br/schema/evt/evtExclusao/v_S_01_03_00")

                If AssinaXML Then Assinatura.AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)

                Dim oValidarXML As New ValidarXML
                GeraEvento = oValidarXML.ValidarXmlDocument(oDoc, PathSalvaXML, $"C:\Recursos\Quavetix\eSocial\XSD\evtExclusao.xsd", AssinaXML)

                Transaction.Commit()
            Catch ex As Exception
                Transaction.Rollback()
                ' Clears the caller's ByRef document so that a failed run returns none.
                oDoc = Nothing
                GeraEvento = False
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then File.Delete(PathSalvaXML)
                Throw ex
            End Try
        End Using
    End Function

    Private Function GetEvtExclusao() As eSocial3000_2026_07_01.eSocialEvtExclusao
        Dim _eSocialEvtExclusao As New eSocial3000_2026_07_01.eSocialEvtExclusao

        ' Copied into the class field as well as used for the Id and the employer block.
        NrInsc = Evento.nrInsc

        _eSocialEvtExclusao.Id = Biblioteca.IDeSocial(Evento.tpInsc, NrInsc)

        _eSocialEvtExclusao.ideEvento = New eSocial3000_2026_07_01.T_ideEvento_exclusao With {
            .tpAmb = Certificado.TpAmb,
            .procEmi = eSocial3000_2026_07_01.TS_procEmi.Item1,
            .verProc = "2.4.02"
        }

        _eSocialEvtExclusao.ideEmpregador = New eSocial3000_2026_07_01.T_ideEmpregador_exclusao With {
            .tpInsc = Evento.tpInsc,
            .nrInsc = NrInsc
        }

        _eSocialEvtExclusao.infoExclusao = New eSocial3000_2026_07_01.eSocialEvtExclusaoInfoExclusao With {
            .tpEvento = "S-" & Evento.tpEvento,
            .nrRecEvt = Evento.nrRecEvt,
            .ideTrabalhador = New eSocial3000_2026_07_01.eSocialEvtExclusaoInfoExclusaoIdeTrabalhador With {
                .cpfTrab = Evento.CPF
            }
        }

        Return _eSocialEvtExclusao
    End Function
End Class
