Namespace eSocialRetornoProcessamentoLoteEventos

    ''' <summary>
    ''' The batch-processing result, in the retornoProcessamento v1_3_0 namespace.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0"),
     XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0", IsNullable:=False)>
    Public Class eSocial
        Public Property retornoProcessamentoLoteEventos As TRetornoProcessamentoLoteEventos
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0")>
    Public Class TRetornoProcessamentoLoteEventos
        Public Property status As TStatus
        Public Property dadosRecepcaoLote As TDadosRecepcaoLote
        Public Property retornoEventos As TRetornoEventos
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0")>
    Public Class TStatus
        Public Property cdResposta As UShort
        Public Property descResposta As String
        ''' <summary>
        ''' On read, XmlSerializer sets tempoEstimadoConclusaoSpecified to True only when the
        ''' element is present. Otherwise the value stays 0, so test the flag before using it.
        ''' </summary>
        Public Property tempoEstimadoConclusao As Integer
        <XmlIgnore()>
        Public Property tempoEstimadoConclusaoSpecified As Boolean
        ''' <summary>
        ''' An ocorrencias wrapper with ocorrencia items. The property is Nothing when the wrapper
        ''' is missing.
        ''' </summary>
        <XmlArrayItem("ocorrencia", IsNullable:=False)>
        Public Property ocorrencias As TOcorrencia()
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0")>
    Public Class TOcorrencia
        Public Property codigo As Integer
        Public Property descricao As String
        Public Property tipo As Byte
        Public Property localizacao As String
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0")>
    Public Class TDadosRecepcaoLote
        ''' <summary>
        ''' Parsed as an xs:dateTime.
        ''' </summary>
        Public Property dhRecepcao As Date
        Public Property protocoloEnvio As String
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0")>
    Public Class TRetornoEventos
        ''' <summary>
        ''' One item per repeated evento element under retornoEventos. The property is Nothing when
        ''' there are none.
        ''' </summary>
        <XmlElement("evento")>
        Public Property evento As TEvento()
    End Class

    ''' <summary>
    ''' Being a plain XmlElement member, retornoEvento holds the element inside the retornoEvento
    ''' wrapper: the event's own eSocial result, read apart as eSocialRetornoEvento.
    ''' </summary>
    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/retornoProcessamento/v1_3_0")>
    Public Class TEvento
        Public Property retornoEvento As Xml.XmlElement
    End Class

End Namespace
