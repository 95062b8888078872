Namespace eSocialRetornoEvento

    ''' <summary>
    ''' The per-event result document, in the retornoEvento v1_2_1 namespace.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1"),
     XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1", IsNullable:=False)>
    Public Class eSocial
        Public Property retornoEvento As TRetornoEvento
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1")>
    Public Class TRetornoEvento
        Public Property processamento As TProcessamento
        Public Property recibo As TRecibo
        ''' <summary>
        ''' Read from an Id attribute on retornoEvento, not from a child element.
        ''' </summary>
        <XmlAttribute()>
        Public Property Id As String
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1")>
    Public Class TProcessamento
        Public Property cdResposta As UShort
        Public Property descResposta As String
        ''' <summary>
        ''' A wrapper element of ocorrencia items. It stays Nothing when the reply has none.
        ''' </summary>
        <XmlArrayItem("ocorrencia", IsNullable:=False)>
        Public Property ocorrencias As TOcorrencia()
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1")>
    Public Class TOcorrencia
        ''' <summary>
        ''' Declared tipo first, unlike the batch-level TOcorrencia types. Declaration order is the
        ''' order used when writing.
        ''' </summary>
        Public Property tipo As Byte
        Public Property codigo As Integer
        Public Property descricao As String
        Public Property localizacao As String
    End Class

    <XmlType([Namespace]:="http://www.esocial.gov.br/schema/evt/retornoEvento/v1_2_1")>
    Public Class TRecibo
        ''' <summary>
        ''' recibo is Nothing when the reply has no recibo element. Check it before reading nrRecibo
        ''' or hash.
        ''' </summary>
        Public Property nrRecibo As String
        Public Property hash As String
    End Class

End Namespace
