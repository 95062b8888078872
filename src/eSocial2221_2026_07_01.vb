Namespace eSocial2221_2026_07_01

    ''' <summary>
    ''' The root type for the toxicology-exam event.
    ''' </summary>
    <XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/evt/evtToxic/v_S_01_03_00", IsNullable:=False)>
    Public Class eSocial
        Public evtToxic As eSocialEvtToxic
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtToxic
        Public ideEvento As T_ideEvento_trab_PJ_sem_simplificado
        Public ideEmpregador As T_ideEmpregador
        ''' <summary>
        ''' This event uses its own vinculo type, which carries only cpfTrab and matricula, with no
        ''' codCateg.
        ''' </summary>
        Public ideVinculo As eSocialEvtToxicIdeVinculo
        Public toxicologico As eSocialEvtToxicToxicologico
        <XmlAttribute(DataType:="ID")>
        Public Id As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtToxicIdeVinculo
        Public cpfTrab As String
        Public matricula As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtToxicToxicologico
        ''' <summary>
        ''' Serialized as date only, in yyyy-MM-dd form.
        ''' </summary>
        <XmlElement(DataType:="date")>
        Public dtExame As Date
        Public cnpjLab As String
        Public codSeqExame As String
        Public nmMed As String
        Public nrCRM As String
        ''' <summary>
        ''' Written only when ufCRMSpecified is True. The unset value would be AC.
        ''' </summary>
        Public ufCRM As TS_uf
        <XmlIgnore>
        Public ufCRMSpecified As Boolean
    End Class

    ''' <summary>
    ''' Has the same members as T_ideEvento_trab in the other events, but under a different type
    ''' name.
    ''' </summary>
    Public Class T_ideEvento_trab_PJ_sem_simplificado
        Public indRetif As TS_indRetif
        Public nrRecibo As String
        Public tpAmb As Byte
        Public procEmi As TS_procEmi
        Public verProc As String
    End Class

    Public Class T_ideEmpregador
        Public tpInsc As Byte
        Public nrInsc As String
    End Class

    Public Enum TS_indRetif
        ''' <summary>
        ''' indRetif and procEmi must be assigned. Their zero default matches no member, so
        ''' serialization throws.
        ''' </summary>
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
    End Enum

    Public Enum TS_procEmi
        <XmlEnum("1")> Item1 = 1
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
        [TO]
    End Enum

End Namespace
