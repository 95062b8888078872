Namespace eSocialConsultaLoteEventos

    ''' <summary>
    ''' The query document. Public read/write properties are serialized just like fields, in
    ''' declaration order.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0"),
     XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0", IsNullable:=False)>
    Public Class eSocial
        Public Property consultaLoteEventos As TConsultaLoteEventos
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0")>
    Public Class TConsultaLoteEventos
        ''' <summary>
        ''' Omitted when Nothing, leaving an empty consultaLoteEventos element.
        ''' </summary>
        Public Property protocoloEnvio As String
    End Class

End Namespace
