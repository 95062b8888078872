' Stand-in for eSocial's batch web service (EnviarLoteEventos and ConsultarLoteEventos), which
' can't be reached here. Plain SOAP 1.1 over HTTP on 127.0.0.1, the port from the command line.
' A sent lot is kept in memory under a new protocol number; querying that protocol answers the lot
' as processed, each event with 201, a new receipt number and the SHA-256 (Base64) of its XML when
' it carries a ds:Signature, or 401 with an occurrence when it does not. An unknown protocol gets
' status 501 with an occurrence.
Module Servidor

    ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ReadOnly Ds As XNamespace = "http://www.w3.org/2000/09/xmldsig#"
    ReadOnly Envio As XNamespace = "http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1"
    ReadOnly Consulta As XNamespace = "http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0"
    ReadOnly RetEnvio As XNamespace = "http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0"
    ReadOnly RetProc As XNamespace = "http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0"
    ReadOnly RetEvento As XNamespace = "http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1"
    ReadOnly SvEnvio As XNamespace = "http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0"
    ReadOnly SvConsulta As XNamespace = "http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessamento/v1_1_0"

    ReadOnly Lotes As New Dictionary(Of String, Tuple(Of Date, List(Of XElement)))
    Dim Protocolos, Recibos As Integer

    Sub Main(args As String())
        Dim ouvinte As New HttpListener()
        ' Listens over plain HTTP without TLS or a client certificate, whereas the real eSocial
        ' service requires HTTPS with the employer's certificate.
        ouvinte.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        ouvinte.Start()
        Do
            Dim c = ouvinte.GetContext()
            Dim operacao = XDocument.Load(c.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
            Dim corpo = If(operacao.Name.LocalName = "EnviarLoteEventos", Enviar(operacao), Consultar(operacao))
            Dim bytes = Text.Encoding.UTF8.GetBytes(New XElement(Soap + "Envelope", New XElement(Soap + "Body", corpo)).ToString(SaveOptions.DisableFormatting))
            c.Response.ContentType = "text/xml; charset=utf-8"
            c.Response.OutputStream.Write(bytes, 0, bytes.Length)
            c.Response.Close()
        Loop
    End Sub

    Function Enviar(operacao As XElement) As XElement
        Protocolos += 1
        Dim protocolo = "1.2." & Now.ToString("yyyyMM") & "." & Protocolos.ToString("D19")
        Dim recepcao = Now
        Lotes(protocolo) = Tuple.Create(recepcao, operacao.Descendants(Envio + "evento").ToList())
        Return New XElement(SvEnvio + "EnviarLoteEventosResponse", New XElement(SvEnvio + "EnviarLoteEventosResult",
            New XElement(RetEnvio + "eSocial", New XElement(RetEnvio + "retornoEnvioLoteEventos",
                Status(RetEnvio, 201, "Lote Recebido com Sucesso.", Nothing),
                New XElement(RetEnvio + "dadosRecepcaoLote",
                    New XElement(RetEnvio + "dhRecepcao", recepcao.ToString("s")),
                    New XElement(RetEnvio + "protocoloEnvio", protocolo))))))
    End Function

    Function Consultar(operacao As XElement) As XElement
        Dim protocolo = operacao.Descendants(Consulta + "protocoloEnvio").First().Value
        Dim retorno As New XElement(RetProc + "retornoProcessamentoLoteEventos")
        If Not Lotes.ContainsKey(protocolo) Then
            retorno.Add(Status(RetProc, 501, "Solicitação de consulta incorreta.", Ocorrencia(RetProc, 501, "Protocolo de envio inexistente.", "protocoloEnvio")))
        Else
            Dim lote = Lotes(protocolo)
            ' A lot is reported as processed as soon as it is stored. The real service can also
            ' answer that a lot is still waiting to be processed.
            retorno.Add(Status(RetProc, 201, "Lote processado com sucesso.", Nothing),
                New XElement(RetProc + "dadosRecepcaoLote",
                    New XElement(RetProc + "dhRecepcao", lote.Item1.ToString("s")),
                    New XElement(RetProc + "protocoloEnvio", protocolo)),
                New XElement(RetProc + "retornoEventos", lote.Item2.Select(Function(ev) RetornoEvento(ev))))
        End If
        Return New XElement(SvConsulta + "ConsultarLoteEventosResponse", New XElement(SvConsulta + "ConsultarLoteEventosResult",
            New XElement(RetProc + "eSocial", retorno)))
    End Function

    Function RetornoEvento(evento As XElement) As XElement
        Dim id = evento.Attribute("Id").Value
        Dim documento = evento.Elements().First()
        Dim resultado As New XElement(RetEvento + "retornoEvento", New XAttribute("Id", id))
        ' Checks only that a ds:Signature child is present and never verifies it, unlike the real
        ' service, which validates the signature and the event's schema.
        If documento.Elements(Ds + "Signature").Any() Then
            Recibos += 1
            Dim hash = Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(documento.ToString(SaveOptions.DisableFormatting))))
            resultado.Add(New XElement(RetEvento + "processamento",
                    New XElement(RetEvento + "cdResposta", 201),
                    New XElement(RetEvento + "descResposta", "Sucesso.")),
                New XElement(RetEvento + "recibo",
                    New XElement(RetEvento + "nrRecibo", "1.1." & Recibos.ToString("D19")),
                    New XElement(RetEvento + "hash", hash)))
        Else
            resultado.Add(New XElement(RetEvento + "processamento",
                New XElement(RetEvento + "cdResposta", 401),
                New XElement(RetEvento + "descResposta", "Evento com erro."),
                Ocorrencia(RetEvento, 401, "Evento sem assinatura digital.", "/eSocial/Signature")))
        End If
        Return New XElement(RetProc + "evento", New XAttribute("Id", id),
            New XElement(RetProc + "retornoEvento", New XElement(RetEvento + "eSocial", resultado)))
    End Function

    Function Status(ns As XNamespace, codigo As Integer, descricao As String, ocorrencias As XElement) As XElement
        Return New XElement(ns + "status", New XElement(ns + "cdResposta", codigo), New XElement(ns + "descResposta", descricao), ocorrencias)
    End Function

    Function Ocorrencia(ns As XNamespace, codigo As Integer, descricao As String, localizacao As String) As XElement
        Return New XElement(ns + "ocorrencias", New XElement(ns + "ocorrencia",
            New XElement(ns + "tipo", 1),
            New XElement(ns + "codigo", codigo),
            New XElement(ns + "descricao", descricao),
            New XElement(ns + "localizacao", localizacao)))
    End Function

End Module
