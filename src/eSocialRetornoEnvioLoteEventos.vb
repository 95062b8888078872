Namespace eSocialRetornoEnvioLoteEventos

    ''' <summary>
    ''' The reply to a batch submission. It is read with XmlSerializer in the retornoEnvio v1_1_0
    ''' namespace.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0"),
     XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0", IsNullable:=False)>
    Public Class eSocial
        Public Property retornoEnvioLoteEventos As TRetornoEnvioLoteEventos
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0")>
    Public Class TRetornoEnvioLoteEventos
        Public Property status As TStatus
        Public Property dadosRecepcaoLote As TDadosRecepcaoLote
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0")>
    Public Class TStatus
        ''' <summary>
        ''' UShort accepts 0 to 65535. A reply value outside that range fails deserialization.
        ''' </summary>
        Public Property cdResposta As UShort
        Public Property descResposta As String
        ''' <summary>
        ''' ocorrencias maps to a wrapper element holding ocorrencia children. When the wrapper is
        ''' absent, the property stays Nothing, so readers must check for Nothing before iterating.
        ''' </summary>
        <XmlArrayItem("ocorrencia", IsNullable:=False)>
        Public Property ocorrencias As TOcorrencia()
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0")>
    Public Class TOcorrencia
        Public Property codigo As Integer
        Public Property descricao As String
        Public Property tipo As Byte
        Public Property localizacao As String
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoEnvio/v1_1_0")>
    Public Class TDadosRecepcaoLote
        ''' <summary>
        ''' Parsed as an xs:dateTime, and any offset in the text is applied to the resulting Date.
        ''' </summary>
        Public Property dhRecepcao As Date
        Public Property protocoloEnvio As String
    End Class

End Namespace
