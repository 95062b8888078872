Namespace eSocialEnvioLoteEventos

    ''' <summary>
    ''' The root of the batch document. It declares the v1_1_1 namespace for every nested type.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1"),
     XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1", IsNullable:=False)>
    Public Class eSocial
        Public Property envioLoteEventos As TEnvioLoteEventos
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1")>
    Public Class TEnvioLoteEventos
        Public Property ideEmpregador As TIdeEmpregador
        Public Property ideTransmissor As TIdeTransmissor
        Public Property eventos As eSocialEnvioLoteEventosEventos
        ''' <summary>
        ''' Written as an attribute of envioLoteEventos. As a Byte, it is always present and is 0
        ''' when unset.
        ''' </summary>
        <XmlAttribute()>
        Public Property grupo As Byte
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1")>
    Public Class TIdeEmpregador
        Public Property tpInsc As Byte
        Public Property nrInsc As String
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1")>
    Public Class TIdeTransmissor
        Public Property tpInsc As Byte
        Public Property nrInsc As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1")>
    Public Class eSocialEnvioLoteEventosEventos
        ''' <summary>
        ''' Each array item becomes an evento element directly under eventos. An empty or Nothing
        ''' array writes no evento.
        ''' </summary>
        <XmlElement("evento")>
        Public Property evento As TArquivoEsocial()
    End Class

    ''' <summary>
    ''' Any is the event's whole document element, as signed, placed inside evento.
    ''' </summary>
    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/v1_1_1")>
    Public Class TArquivoEsocial
        ''' <summary>
        ''' XmlAnyElement writes the element as given, keeping its own namespace and content. It is
        ''' never re-serialized through the event classes.
        ''' </summary>
        <XmlAnyElement()>
        Public Property Any As Xml.XmlElement
        ''' <summary>
        ''' Written as an Id attribute on the surrounding evento element.
        ''' </summary>
        <XmlAttribute()>
        Public Property Id As String
    End Class

End Namespace
