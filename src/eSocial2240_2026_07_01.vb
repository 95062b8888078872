Namespace eSocial2240_2026_07_01

    ''' <summary>
    ''' The root type for the exposure-to-risk-agents event. Element order follows field order.
    ''' </summary>
    <XmlRoot([Namespace]:="http://www.esocial.gov.br/schema/evt/evtExpRisco/v_S_01_03_00", IsNullable:=False)>
    Public Class eSocial
        Public evtExpRisco As eSocialEvtExpRisco
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRisco
        Public ideEvento As T_ideEvento_trab
        Public ideEmpregador As T_ideEmpregador
        Public ideVinculo As T_ideVinculo_sst
        Public infoExpRisco As eSocialEvtExpRiscoInfoExpRisco
        <XmlAttribute(DataType:="ID")>
        Public Id As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRisco
        ''' <summary>
        ''' Always written. dtFimCondicao just below appears only when dtFimCondicaoSpecified is
        ''' True.
        ''' </summary>
        <XmlElement(DataType:="date")>
        Public dtIniCondicao As Date
        <XmlElement(DataType:="date")>
        Public dtFimCondicao As Date
        <XmlIgnore>
        Public dtFimCondicaoSpecified As Boolean
        ''' <summary>
        ''' infoAmb, agNoc and respReg are arrays written as repeated same-named elements without a
        ''' wrapper. Nothing or empty arrays emit nothing.
        ''' </summary>
        <XmlElement>
        Public infoAmb As eSocialEvtExpRiscoInfoExpRiscoInfoAmb()
        Public infoAtiv As eSocialEvtExpRiscoInfoExpRiscoInfoAtiv
        <XmlElement>
        Public agNoc As eSocialEvtExpRiscoInfoExpRiscoAgNoc()
        <XmlElement>
        Public respReg As eSocialEvtExpRiscoInfoExpRiscoRespReg()
        Public obs As eSocialEvtExpRiscoInfoExpRiscoObs
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoInfoAmb
        Public localAmb As Byte
        Public dscSetor As String
        Public tpInsc As Byte
        Public nrInsc As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoInfoAtiv
        Public dscAtivDes As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoAgNoc
        Public codAgNoc As String
        Public dscAgNoc As String
        ''' <summary>
        ''' tpAval, intConc, limTol and unMed each appear only when their own Specified flag is
        ''' True.
        ''' </summary>
        Public tpAval As Byte
        <XmlIgnore>
        Public tpAvalSpecified As Boolean
        ''' <summary>
        ''' Decimal is written as invariant text, for example 12.5 is written as "12.5" whatever the
        ''' machine's culture.
        ''' </summary>
        Public intConc As Decimal
        <XmlIgnore>
        Public intConcSpecified As Boolean
        Public limTol As Decimal
        <XmlIgnore>
        Public limTolSpecified As Boolean
        Public unMed As Byte
        <XmlIgnore>
        Public unMedSpecified As Boolean
        Public tecMedicao As String
        Public nrProcJud As String
        Public epcEpi As eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpi
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpi
        ''' <summary>
        ''' Always written, with no Specified flag. An unset value is 0.
        ''' </summary>
        Public utilizEPC As Byte
        ''' <summary>
        ''' Emitted only when eficEpcSpecified is True. eficEpi follows the same rule with its own
        ''' flag.
        ''' </summary>
        Public eficEpc As TS_sim_nao
        <XmlIgnore>
        Public eficEpcSpecified As Boolean
        Public utilizEPI As Byte
        Public eficEpi As TS_sim_nao
        <XmlIgnore>
        Public eficEpiSpecified As Boolean
        ''' <summary>
        ''' Each epi item becomes a repeated epi element under epcEpi.
        ''' </summary>
        <XmlElement>
        Public epi As eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi()
        Public epiCompl As eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpiCompl
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpi
        Public docAval As String
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoAgNocEpcEpiEpiCompl
        ''' <summary>
        ''' None of the six answers here has a Specified flag. Each is always written, and an
        ''' unassigned one goes out as S.
        ''' </summary>
        Public medProtecao As TS_sim_nao
        Public condFuncto As TS_sim_nao
        Public usoInint As TS_sim_nao
        Public przValid As TS_sim_nao
        Public periodicTroca As TS_sim_nao
        Public higienizacao As TS_sim_nao
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoRespReg
        Public cpfResp As String
        ''' <summary>
        ''' ideOC and ufOC are omitted unless their Specified flags are set.
        ''' </summary>
        Public ideOC As Byte
        <XmlIgnore>
        Public ideOCSpecified As Boolean
        Public dscOC As String
        Public nrOC As String
        Public ufOC As TS_uf
        <XmlIgnore>
        Public ufOCSpecified As Boolean
    End Class

    <XmlType(AnonymousType:=True)>
    Public Class eSocialEvtExpRiscoInfoExpRiscoObs
        Public obsCompl As String
    End Class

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
        ''' Must be set before serializing, because XmlSerializer throws on the undefined zero
        ''' value.
        ''' </summary>
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
    End Enum

    Public Enum TS_procEmi
        <XmlEnum("1")> Item1 = 1
    End Enum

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
        [TO]
    End Enum

End Namespace
