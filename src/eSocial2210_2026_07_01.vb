Namespace eSocial2210_2026_07_01

    ''' <summary>
    ''' The root type for the accident-report event. XmlSerializer writes field names as element
    ''' names, in declaration order, so reordering fields changes the XML order.
    ''' </summary>
    <XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/evt/evtCAT/v_S_01_03_00", IsNullable:=False)>
    Public Class eSocial
        Public evtCAT As eSocialEvtCAT
    End Class

    ''' <summary>
    ''' AnonymousType marks this as an inline type of its parent element, not a named schema type.
    ''' </summary>
    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCAT
        Public ideEvento As T_ideEvento_trab
        Public ideEmpregador As T_ideEmpregador
        Public ideVinculo As T_ideVinculo_sst
        Public cat As eSocialEvtCATCat
        ''' <summary>
        ''' Written as an attribute of evtCAT rather than as a child element.
        ''' </summary>
        <XmlAttribute(DataType:="ID")>
        Public Id As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCat
        ''' <summary>
        ''' DataType "date" writes only the yyyy-MM-dd part. Any time of day in the Date is dropped.
        ''' </summary>
        <XmlElement(DataType:="date")>
        Public dtAcid As Date
        ''' <summary>
        ''' Value-type members without a matching Specified flag are always written. An unset Byte
        ''' goes out as 0.
        ''' </summary>
        Public tpAcid As Byte
        Public hrAcid As String
        Public hrsTrabAntesAcid As String
        Public tpCat As Byte
        ''' <summary>
        ''' Enum members are written by name, S or N. There is no Specified flag, so the element is
        ''' always present, and an unset field goes out as S, the enum's zero value.
        ''' </summary>
        Public indCatObito As TS_sim_nao
        <XmlElement(DataType:="date")>
        Public dtObito As Date
        <XmlIgnore>
        Public dtObitoSpecified As Boolean
        Public indComunPolicia As TS_sim_nao
        ''' <summary>
        ''' Always written. If the caller never assigns it, the element carries 0.
        ''' </summary>
        Public codSitGeradora As Integer
        Public iniciatCAT As Byte
        Public obsCAT As String
        <XmlElement(DataType:="date")>
        Public ultDiaTrab As Date
        <XmlIgnore>
        Public ultDiaTrabSpecified As Boolean
        Public houveAfast As TS_sim_nao
        <XmlIgnore>
        Public houveAfastSpecified As Boolean
        ''' <summary>
        ''' Reference-type members left Nothing are simply omitted from the output.
        ''' </summary>
        Public localAcidente As eSocialEvtCATCatLocalAcidente
        Public parteAtingida As eSocialEvtCATCatParteAtingida
        Public agenteCausador As eSocialEvtCATCatAgenteCausador
        Public atestado As eSocialEvtCATCatAtestado
        Public catOrigem As eSocialEvtCATCatCatOrigem
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatLocalAcidente
        Public tpLocal As Byte
        Public dscLocal As String
        Public tpLograd As String
        Public dscLograd As String
        Public nrLograd As String
        Public complemento As String
        Public bairro As String
        Public cep As String
        Public codMunic As Integer
        <XmlIgnore>
        Public codMunicSpecified As Boolean
        ''' <summary>
        ''' Emitted only when ufSpecified is True. Left at default, it holds AC, the first member.
        ''' </summary>
        Public uf As TS_uf
        <XmlIgnore>
        Public ufSpecified As Boolean
        Public pais As String
        Public codPostal As String
        Public ideLocalAcid As eSocialEvtCATCatLocalAcidenteIdeLocalAcid
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatLocalAcidenteIdeLocalAcid
        Public tpInsc As Byte
        Public nrInsc As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatParteAtingida
        Public codParteAting As Integer
        Public lateralidade As Byte
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatAgenteCausador
        Public codAgntCausador As Integer
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatAtestado
        <XmlElement(DataType:="date")>
        Public dtAtendimento As Date
        Public hrAtendimento As String
        Public indInternacao As TS_sim_nao
        Public durTrat As Short
        Public indAfast As TS_sim_nao
        Public dscLesao As Integer
        Public dscCompLesao As String
        Public diagProvavel As String
        Public codCID As String
        Public observacao As String
        Public emitente As eSocialEvtCATCatAtestadoEmitente
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatAtestadoEmitente
        Public nmEmit As String
        Public ideOC As Byte
        Public nrOC As String
        Public ufOC As TS_uf
        <XmlIgnore>
        Public ufOCSpecified As Boolean
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtCATCatCatOrigem
        Public nrRecCatOrig As String
    End Class

    ''' <summary>
    ''' A named type shared by several members. Each event namespace declares its own copy of it.
    ''' </summary>
    Public Class T_ideEvento_trab
        ''' <summary>
        ''' XmlSerializer throws on enum values that have no member. The default 0 is not 1 or 2, so
        ''' this field must be set before serializing.
        ''' </summary>
        Public indRetif As TS_indRetif
        Public nrRecibo As String
        Public tpAmb As Byte
        ''' <summary>
        ''' Same rule as indRetif. Only 1 is defined, so a zero default makes serialization fail.
        ''' </summary>
        Public procEmi As TS_procEmi
        Public verProc As String
    End Class

    Public Class T_ideEmpregador
        Public tpInsc As Byte
        Public nrInsc As String
    End Class

    Public Class T_ideVinculo_sst
        Public cpfTrab As String
        Public matricula As String
        Public codCateg As String
    End Class

    Public Enum TS_indRetif
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
    End Enum

    Public Enum TS_procEmi
        <XmlEnum("1")> Item1 = 1
    End Enum

    ''' <summary>
    ''' Member names are the text written, so renaming them changes the XML.
    ''' </summary>
    Public Enum TS_sim_nao
        S
        N
    End Enum

    Public Enum TS_uf
        AC
        AL
        AM
        AP
        BA
        CE
        DF
        ES
        GO
        MA
        MG
        MS
        MT
        PA
        PB
        PE
        PI
        PR
        RJ
        RN
        RO
        RR
        RS
        SC
        SE
        SP
        ''' <summary>
        ''' Bracketed because TO is a Visual Basic keyword. It is still serialized as "TO".
        ''' </summary>
        [TO]
    End Enum

End Namespace
