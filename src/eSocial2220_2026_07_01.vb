Namespace eSocial2220_2026_07_01

    ''' <summary>
    ''' The root type for the occupational health-monitoring event. Element order follows the order
    ''' in which fields are declared.
    ''' </summary>
    <XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/evt/evtMonit/v_S_01_03_00", IsNullable:=False)>
    Public Class eSocial
        Public evtMonit As eSocialEvtMonit
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtMonit
        Public ideEvento As T_ideEvento_trab
        Public ideEmpregador As T_ideEmpregador
        Public ideVinculo As T_ideVinculo_sst
        Public exMedOcup As eSocialEvtMonitExMedOcup
        <XmlAttribute(DataType:="ID")>
        Public Id As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtMonitExMedOcup
        Public tpExameOcup As Byte
        Public aso As eSocialEvtMonitExMedOcupAso
        Public respMonit As eSocialEvtMonitExMedOcupRespMonit
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtMonitExMedOcupAso
        <XmlElement(DataType:="date")>
        Public dtAso As Date
        ''' <summary>
        ''' Written only when resAsoSpecified is True. Otherwise it is omitted instead of sending 0.
        ''' </summary>
        Public resAso As Byte
        <XmlIgnore>
        Public resAsoSpecified As Boolean
        ''' <summary>
        ''' XmlElement on an array writes each item as a repeated exame element directly under aso,
        ''' with no wrapper. A Nothing array writes none.
        ''' </summary>
        <XmlElement>
        Public exame As eSocialEvtMonitExMedOcupAsoExame()
        Public medico As eSocialEvtMonitExMedOcupAsoMedico
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtMonitExMedOcupAsoExame
        <XmlElement(DataType:="date")>
        Public dtExm As Date
        Public procRealizado As String
        Public obsProc As String
        ''' <summary>
        ''' ordExame and indResult each need their Specified flag set to True before they appear in
        ''' the output.
        ''' </summary>
        Public ordExame As Byte
        <XmlIgnore>
        Public ordExameSpecified As Boolean
        Public indResult As Byte
        <XmlIgnore>
        Public indResultSpecified As Boolean
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtMonitExMedOcupAsoMedico
        Public nmMed As String
        Public nrCRM As String
        ''' <summary>
        ''' Emitted only with ufCRMSpecified set to True.
        ''' </summary>
        Public ufCRM As TS_uf
        <XmlIgnore>
        Public ufCRMSpecified As Boolean
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtMonitExMedOcupRespMonit
        Public cpfResp As String
        Public nmResp As String
        Public nrCRM As String
        ''' <summary>
        ''' Unlike medico.ufCRM, this field has no Specified flag. It is always written, and goes
        ''' out as AC when unset.
        ''' </summary>
        Public ufCRM As TS_uf
    End Class

    ''' <summary>
    ''' A per-namespace copy of the shared type. It is independent of the identically named classes
    ''' declared for other events.
    ''' </summary>
    Public Class T_ideEvento_trab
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

    Public Class T_ideVinculo_sst
        Public cpfTrab As String
        Public matricula As String
        Public codCateg As String
    End Class

    Public Enum TS_indRetif
        ''' <summary>
        ''' Setting this enum is mandatory: the value 0 has no member, and XmlSerializer rejects it.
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
