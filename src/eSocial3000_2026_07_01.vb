Namespace eSocial3000_2026_07_01

    ''' <summary>
    ''' The root type for the exclusion event.
    ''' </summary>
    <XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/evt/evtExclusao/v_S_01_03_00", IsNullable:=False)>
    Public Class eSocial
        Public evtExclusao As eSocialEvtExclusao
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExclusao
        ''' <summary>
        ''' This identification type has no indRetif or nrRecibo: only environment, emission process
        ''' and version.
        ''' </summary>
        Public ideEvento As T_ideEvento_exclusao
        Public ideEmpregador As T_ideEmpregador_exclusao
        Public infoExclusao As eSocialEvtExclusaoInfoExclusao
        <XmlAttribute(DataType:="ID")>
        Public Id As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExclusaoInfoExclusao
        ''' <summary>
        ''' Written as plain text. No enum restricts the value.
        ''' </summary>
        Public tpEvento As String
        Public nrRecEvt As String
        ''' <summary>
        ''' Omitted when Nothing.
        ''' </summary>
        Public ideTrabalhador As eSocialEvtExclusaoInfoExclusaoIdeTrabalhador
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExclusaoInfoExclusaoIdeTrabalhador
        Public cpfTrab As String
    End Class

    Public Class T_ideEvento_exclusao
        Public tpAmb As Byte
        Public procEmi As TS_procEmi
        Public verProc As String
    End Class

    Public Class T_ideEmpregador_exclusao
        Public tpInsc As Byte
        Public nrInsc As String
    End Class

    Public Enum TS_procEmi
        ''' <summary>
        ''' The only member is 1, so an unset procEmi (0) makes serialization fail.
        ''' </summary>
        <XmlEnum("1")> Item1 = 1
    End Enum

End Namespace
