' Sends eSocial event documents to the web service, grouping them into one batch per employer
' registration number. A first pass reads the employer type and number and the document Id from
' each XmlDocument, and maps the numeric event code to the name of the element that holds the Id.
' Each document is appended to its employer's group, along with an envelopeEvento record. A second
' pass builds and sends one batch per group and reads the reply. When the reply has reception
' data, it records an envelope through insertEnvio, and it shows a combined report at the end.
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Serialization


Public Class My_eSocialEnvioLoteEventos


    ''' <summary>
    ''' Each ListDoc item is accessed late-bound and must expose Doc (an XmlDocument), Evento (a
    ''' numeric event code) and Codigo.
    ''' </summary>
    Public Shared Sub EnviarLoteEventos(ByRef ListDoc As List(Of Object), ByRef Certificado As Certificado, ByVal Avulso As Boolean)
        Try
            ' Each entry is an anonymous object with tpInsc, nrInsc, Eventos and envelopeEventos,
            ' one per distinct nrInsc.
            Dim lista = New List(Of Object)
            For Each item In ListDoc
                ' ---------- Monta a Rz√ò ---------------
                Dim _tpEvento As String
                Dim doc = CType(item.Doc, XmlDocument)
                Dim nrInsc As String = ""
                ' The defaults apply when a document has no ideEmpregador; if it has several, the
                ' last one read wins.
                Dim tpInsc As SByte = 1
                Dim id As String = ""


                ' ----------- Tipo de Inscrição e Identificador do Empregador -------------
                For Each tag As XmlNode In doc.GetElementsByTagName("ideEmpregador")
                    tpInsc = CSByte(tag("tpInsc").InnerText)
                    nrInsc = tag("nrInsc").InnerText
                Next


                ' Only codes 2210, 2220, 2221, 2240 and 3000 are accepted; any other code throws
                ' during this first pass, so no batch is sent at all.
                Select Case item.Evento
                    Case 2210
                        _tpEvento = "evtCAT"
                    Case 2220
                        _tpEvento = "evtMonit"
                    Case 2221
                        _tpEvento = "evtToxic"
                    Case 2240
                        _tpEvento = "evtExpRisco"
                    Case 3000
                        _tpEvento = "evtExclusao"
                    Case Else
                        Throw New Exception("Evento incorreto. " & item.Evento)
                End Select

                ' ----------- Loga o Id do document  -------------
                For Each tag As XmlNode In doc.GetElementsByTagName(_tpEvento)
                    ' If several elements match, the Id of the last one is kept; id stays empty if
                    ' none matches.
                    id = tag.Attributes("Id").Value
                Next

                ' Grouping is by nrInsc alone, so two documents with nrInsc "X" share one batch,
                ' and that batch keeps the tpInsc of the first one.
                Dim EnvelopeEmpresa = lista.Find(Function(x) x.nrInsc = nrInsc)
                If IsNothing(EnvelopeEmpresa) Then
                    ' Evento(-1) declares a zero-length array as the group's starting event list.
                    Dim Evento(-1) As eSocialEnvioLoteEventos.TArquivoEsocial
                    Dim Envelope_Eventos As New List(Of envelopeEvento)
                    EnvelopeEmpresa = New With {.tpInsc = tpInsc, .nrInsc = nrInsc, .Eventos = Evento, .envelopeEventos = Envelope_Eventos}
                    lista.Add(EnvelopeEmpresa)
                End If
                Extensions.Add(EnvelopeEmpresa.Eventos, New eSocialEnvioLoteEventos.TArquivoEsocial With {.Id = id, .Any = doc.DocumentElement})

                ' ----------- Update_envelope_Evento -------------
                Dim logoEvento As New envelopeEvento With {
                .tipo_evento = item.Evento,
                .codigo = item.Codigo,
                .id = id,
                .EventoXML = doc.OuterXml
                }
                EnvelopeEmpresa.envelopeEventos.Add(logoEvento)

            Next

            Dim log = String.Empty

            ' One web service call is made per employer group, in the order the groups were first
            ' seen.
            For Each item In lista

                Dim tpInscItem As SByte = item.tpInsc
                Dim nrInscItem As String = item.nrInsc


                ' The batch always uses grupo 2, the employer comes from the group and the
                ' transmitter from the certificate.
                Dim _eSocial As New eSocialEnvioLoteEventos.eSocial With {.envioLoteEventos = New eSocialEnvioLoteEventos.TEnvioLoteEventos With {
                                                                              .grupo = 2,
                                                                              .ideEmpregador = New eSocialEnvioLoteEventos.TIdeEmpregador With {.tpInsc = tpInscItem, .nrInsc = nrInscItem},
                                                                              .ideTransmissor = New eSocialEnvioLoteEventos.TIdeTransmissor() With {.tpInsc = CType(Certificado.TpInsc, SByte), .nrInsc = Certificado.NrInsc},
                                                                              .eventos = New eSocialEnvioLoteEventos.eSocialEnvioLoteEventosEventos With {.evento = item.Eventos}
                                                                              }
                                                                                      }
                '------------------- Criação do Objeto XML --------------------------- 
                Dim oXML = _eSocial.ToXElement()

                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

                ' ======== Seleção do Servidor ( Produção ou Homologação) =======                

                Dim xmlServi As XElement

                'Criação do serviço aqui
                Dim Servi As Object

                ' An invalid environment code throws while the first group is handled, before
                ' anything is sent.
                If Certificado.TpAmb = 1 Then
                    Servi = New RalvaNia.WsEnviarLoteEventos.ServicoEnviarLoteEventosClient
                ElseIf Certificado.TpAmb = 2 Then
                    Servi = New RalvaNia.WsPrEnviarLoteEventos.ServicoEnviarLoteEventosClient
                Else
                    Throw New Exception("Ambiente de envio invalido. tpAmb = " & CInt(Certificado.TpAmb))
                End If

                ' Add the credentials to the request to send with them.
                Using Servi
                    With Servi
                        .ClientCredentials.ClientCertificate.Certificate = Certificado.Cert
                        xmlServi = .EnviarLoteEventos(oXML)
                        .Close()
                    End With
                End Using


                Dim response = xmlServi.FromXElement(Of eSocialRetornoEnvioLoteEventos.eSocial)

                Dim RetornoEnvioLoteEventos = response.retornoEnvioLoteEventos

                Dim sDescricaoRetorno As String = String.Empty
                Dim sOcorrencias As String = String.Empty

                ' Occurrences are appended after this status line, and the reception data is put
                ' in front of it further down.
                sDescricaoRetorno = "Status: " & RetornoEnvioLoteEventos.status.cdResposta.ToString & " - " & RetornoEnvioLoteEventos.status.descResposta
                If Not IsNothing(RetornoEnvioLoteEventos.status.ocorrencias) Then
                    For Each item2 In RetornoEnvioLoteEventos.status.ocorrencias

                        Dim strTipoOcorrencia As String
                        Select Case item2.tipo
                            Case 1
                                strTipoOcorrencia = "1 - Erro"
                            Case 2
                                strTipoOcorrencia = "2 - Advertência"
                            Case Else
                                strTipoOcorrencia = item2.tipo.ToString() & " - Desconhecido."
                        End Select

                        sOcorrencias &= vbNewLine & "Ocorrencia: " & item2.codigo.ToString() & " - " & item2.descricao & vbNewLine & "Tipo: " & strTipoOcorrencia & vbNewLine & "Localização: " & item2.localizacao & vbNewLine

                    Next


                    sDescricaoRetorno = sDescricaoRetorno & sOcorrencias

                End If

                ' The envelope is recorded only when reception data came back; otherwise the reply
                ' only appears in the report.
                If Not IsNothing(RetornoEnvioLoteEventos.dadosRecepcaoLote) Then
                    sDescricaoRetorno = "Protocolo: " & RetornoEnvioLoteEventos.dadosRecepcaoLote.protocoloEnvio & vbNewLine & "Data Hora: " & RetornoEnvioLoteEventos.dadosRecepcaoLote.dhRecepcao & vbNewLine & sDescricaoRetorno

                    ' The request XML that was sent is stored, not the reply.
                    Dim strXml = oXML.ToString

                    ' ----------- Update_envelope_Envio -------------
                    Dim logoEnvio As New envelope With {
                                    .protocolo = RetornoEnvioLoteEventos.dadosRecepcaoLote.protocoloEnvio,
                                    .envio_datahora = RetornoEnvioLoteEventos.dadosRecepcaoLote.dhRecepcao,
                                    .envio_codstatus = RetornoEnvioLoteEventos.status.cdResposta,
                                    .envio_dscstatus = RetornoEnvioLoteEventos.status.descResposta,
                                    .envio_ocorrencias = sOcorrencias.Trim,
                                    .envio_xml = strXml,
                                    .Eventos = item.envelopeEventos
                                    }
                    ' Avulso is only passed through to insertEnvio and is not used anywhere else
                    ' here.
                    logoEnvio.insertEnvio(Avulso)
                End If
                ' Each group's report is separated from the previous one by a blank line.
                log = log & vbNewLine & vbNewLine & sDescricaoRetorno

            Next
            ' This appears only if every group finished; an exception midway shows only the error,
            ' even though earlier groups were already sent and recorded.
            MsgBox("Envelope(s) enviado(s):" & log)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
