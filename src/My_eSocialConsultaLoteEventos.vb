' Asks the eSocial web service how a previously sent event batch was processed, identified by its
' protocol, and records the answer. A query object holding only the protocol is serialized to XML
' and sent through one of two service clients, chosen by the certificate's environment code. The
' reply is deserialized and walked twice: once at batch level for status, occurrences and
' reception data, then once per returned event, whose own XML is deserialized again. The results
' go into an envelope record with one envelopeEvento per event, and updateProcessamento is called
' on it only after all events have been added.
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Xml.Serialization


Public Class My_eSocialConsultaLoteEventos

    ''' <summary>
    ''' Asks the service how the batch with this protocol was processed and stores the result.
    ''' Returns True only when the batch status code is in 200..299 and the result was stored. Any
    ''' exception is shown in a message box instead of being thrown, and gives False.
    ''' </summary>
    Public Shared Function ConsultaLoteEventos(ByVal Protocolo As String, ByVal Certificado As Certificado) As Boolean
        ' Starts False so that every path reaching the Catch, and any reply outside 200..299,
        ' returns False.
        Dim lSucesso As Boolean = False
        Try
            ' This list is assigned to the envelope before the per-event loop below adds its
            ' entries.
            Dim Eventos As New List(Of envelopeEvento)
            Dim _eSocial As New eSocialConsultaLoteEventos.eSocial, _consultaLoteEventos As New eSocialConsultaLoteEventos.TConsultaLoteEventos

            '------------------- Criação do Objeto XML --------------------------- 
            _eSocial.consultaLoteEventos = _consultaLoteEventos
            ' The protocol is the only value the request carries.
            _consultaLoteEventos.protocoloEnvio = Protocolo
            Dim oXML = _eSocial.ToXElement
            Dim xmlServi As XElement

            ' ======== Seleção do Servidor ( Produção ou Homologação) =======
            Dim Servi As Object
            ' Only environment codes 1 and 2 are accepted; any other value throws here, before any
            ' network call is made.
            If Certificado.TpAmb = 1 Then
                Servi = New RalvaNia.WsConsultarLoteEventos.ServicoConsultarLoteEventosClient
            ElseIf Certificado.TpAmb = 2 Then
                Servi = New RalvaNia.WsPrConsultarLoteEventos.ServicoConsultarLoteEventosClient
            Else
                Throw New Exception("Ambiente de envio invalido. tpAmb = " & CInt(Certificado.TpAmb))
            End If

            ' This sets the protocol for the whole process through ServicePointManager, so later
            ' connections use TLS 1.2 as well.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            ' Servi is declared As Object, so the members used in the With block are resolved by
            ' late binding at run time, and Using disposes the client once Close has run.
            Using Servi
                With Servi
                    ' The client certificate has to be set before the call so that it is presented
                    ' when the request is made.
                    .ClientCredentials.ClientCertificate.Certificate = Certificado.Cert
                    xmlServi = .ConsultarLoteEventos(oXML)
                    .Close()
                End With
            End Using
            ' xmlServi is kept as it arrived so the raw reply can be stored in processamento_xml.
            Dim ConsultaResponse = xmlServi.FromXElement(Of eSocialRetornoProcessamentoLoteEventos.eSocial)


            ' The local time and the argument protocol are only defaults, and the reception data
            ' below replaces both when the reply has it; the estimated time stays 0 and the
            ' occurrences stay empty unless the reply supplies them.
            Dim logoEnvio As New envelope With {
                .protocolo = Protocolo,
                .processamento_datahora = Now,
                .processamento_codstatus = ConsultaResponse.retornoProcessamentoLoteEventos.status.cdResposta,
                .processamento_dscstatus = ConsultaResponse.retornoProcessamentoLoteEventos.status.descResposta,
                .processamento_tempo_estimado_conclusao = 0,
                .processamento_ocorrencias = "",
                .processamento_xml = xmlServi.ToString,
                .Eventos = Eventos
            }

            ' This judges only the batch status, not the individual events. For example, 201 gives
            ' True and 300 gives False. An exception thrown later turns it back to False.
            lSucesso = (logoEnvio.processamento_codstatus > 199 AndAlso logoEnvio.processamento_codstatus < 300)
            Dim sDescricaoRetorno = String.Empty
            sDescricaoRetorno &= "Status: "
            sDescricaoRetorno &= ConsultaResponse.retornoProcessamentoLoteEventos.status.cdResposta.ToString()
            sDescricaoRetorno &= " - "
            sDescricaoRetorno &= ConsultaResponse.retornoProcessamentoLoteEventos.status.descResposta

            ' The estimate is used only when its Specified flag is set, which is how XmlSerializer
            ' marks an optional value type as present.
            If (ConsultaResponse.retornoProcessamentoLoteEventos.status.tempoEstimadoConclusaoSpecified) Then
                sDescricaoRetorno &= "Tempo Estimado Conclusao: " & ConsultaResponse.retornoProcessamentoLoteEventos.status.tempoEstimadoConclusao
                logoEnvio.processamento_tempo_estimado_conclusao = ConsultaResponse.retornoProcessamentoLoteEventos.status.tempoEstimadoConclusao
            End If

            If Not IsNothing(ConsultaResponse.retornoProcessamentoLoteEventos.status.ocorrencias) Then
                Dim ocorrencias = String.Empty
                ' Each occurrence becomes a text block with its type spelled out: tipo 1 gives "1
                ' - Erro", 2 gives "2 - Advertência", and any other value, for example 3, gives "3
                ' - Desconhecido.".
                For Each item In ConsultaResponse.retornoProcessamentoLoteEventos.status.ocorrencias
                    Dim tpOcorrencia As String
                    Select Case item.tipo
                        Case 1
                            tpOcorrencia = "1 - Erro"
                        Case 2
                            tpOcorrencia = "2 - Advertência"
                        Case Else
                            tpOcorrencia = item.tipo.ToString() & " - Desconhecido."
                    End Select
                    ocorrencias &= vbNewLine & "Ocorrencia: " & item.codigo.ToString() & " - " & item.descricao & vbNewLine & "Tipo: " & tpOcorrencia & vbNewLine & "Localização: " & item.localizacao & vbNewLine
                Next
                sDescricaoRetorno &= ocorrencias
                ' Trim removes the newline that opens the first block and the one that closes the
                ' last block before the text is stored.
                logoEnvio.processamento_ocorrencias = ocorrencias.Trim
            End If

            ' When reception data is present, the server's reception time and protocol overwrite
            ' the defaults set above.
            If Not IsNothing(ConsultaResponse.retornoProcessamentoLoteEventos.dadosRecepcaoLote) Then
                sDescricaoRetorno &= vbNewLine & "Protocolo: " & ConsultaResponse.retornoProcessamentoLoteEventos.dadosRecepcaoLote.protocoloEnvio & vbNewLine & "Data Hora: " & ConsultaResponse.retornoProcessamentoLoteEventos.dadosRecepcaoLote.dhRecepcao & vbNewLine
                logoEnvio.processamento_datahora = ConsultaResponse.retornoProcessamentoLoteEventos.dadosRecepcaoLote.dhRecepcao
                logoEnvio.protocolo = ConsultaResponse.retornoProcessamentoLoteEventos.dadosRecepcaoLote.protocoloEnvio
            End If

            If Not IsNothing(ConsultaResponse.retornoProcessamentoLoteEventos.retornoEventos) Then
                For Each retornoEvento In ConsultaResponse.retornoProcessamentoLoteEventos.retornoEventos.evento
                    ' Each event's result comes back as embedded XML, so its OuterXml is
                    ' deserialized a second time to reach processamento and recibo.
                    Dim retornoProcessamento = retornoEvento.retornoEvento.OuterXml.DeserializeObject(Of eSocialRetornoEvento.eSocial)().retornoEvento
                    Dim ocorrencias = String.Empty
                    ' This stays empty when the event has no receipt, so nrrecibo is stored as an
                    ' empty string.
                    Dim recibo = String.Empty
                    sDescricaoRetorno &= vbNewLine & "ID: " & retornoProcessamento.Id & vbNewLine &
                    "Processamento: " & retornoProcessamento.processamento.cdResposta.ToString() & " - " & retornoProcessamento.processamento.descResposta

                    If Not IsNothing(retornoProcessamento.processamento.ocorrencias) Then
                        For Each item In retornoProcessamento.processamento.ocorrencias
                            Dim tpOcorrencia As String
                            Select Case item.tipo
                                Case 1
                                    tpOcorrencia = "1 - Erro"
                                Case 2
                                    tpOcorrencia = "2 - Advertência"
                                Case Else
                                    tpOcorrencia = item.tipo.ToString() & " - Desconhecido."
                            End Select
                            ' Unlike the batch-level loop, no newline follows each block, so Trim
                            ' only has the leading newline to remove.
                            ocorrencias &= vbNewLine & "Ocorrencia: " & item.codigo.ToString() & " - " & item.descricao & vbNewLine & "Tipo: " & tpOcorrencia & vbNewLine & "Localização: " & item.localizacao
                        Next
                        sDescricaoRetorno &= ocorrencias
                    End If

                    If Not IsNothing(retornoProcessamento.recibo) Then
                        sDescricaoRetorno &= vbNewLine & "Nr. Recibo: " & retornoProcessamento.recibo.nrRecibo & vbNewLine & "Hash: " & retornoProcessamento.recibo.hash & vbNewLine & "Contrato? "
                        recibo = retornoProcessamento.recibo.nrRecibo
                    End If

                    ' Each record keeps the event's status, its trimmed occurrences, the receipt
                    ' number and the event's raw result XML.
                    Dim logoEvento As New envelopeEvento With {
                        .id = retornoProcessamento.Id,
                        .codstatus = retornoProcessamento.processamento.cdResposta,
                        .dscstatus = retornoProcessamento.processamento.descResposta,
                        .ocorrencias = ocorrencias.Trim,
                        .nrrecibo = recibo,
                        .RetornoEventoXml = retornoEvento.retornoEvento.OuterXml
                    }
                    Eventos.Add(logoEvento)

                Next
            End If
            ' This runs last so the envelope already holds every event record when processing is
            ' stored.
            logoEnvio.updateProcessamento()

        Catch ex As Exception
            lSucesso = False
            ' Errors are shown to the user here and are not passed on to the caller.
            MsgBox(ex.Message)
        End Try
        Return lSucesso
    End Function



End Class
