Namespace eSocialConsultaLoteEventos

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0"),
     XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0", IsNullable:=False)>
    Public Class eSocial
        Public Property consultaLoteEventos As al
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/lote/eventos/envio/consulta/retornoProcessamento/v1_0_0")>
    Public Class al
        Public Property protocoloEnvio As String
    End Class

End Namespace
