Namespace WsPrEnviarLoteEventos
''' <summary>
''' The contract for the batch-submission service. Its ConfigurationName is what a configuration
''' endpoint entry must cite for the parameterless constructor below to find it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0", ConfigurationName:="WsPrEnviarLoteEventos.ServicoEnviarLoteEventos")>  _
Public Interface ServicoEnviarLoteEventos
    
    ''' <summary>
    ''' The SOAP action and reply action that the server dispatches on. Any change has to match the
    ''' service's own values, or the request is rejected or misrouted.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0/ServicoEnviarLoteE"& _ 
        "ventos/EnviarLoteEventos", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0/ServicoEnviarLoteE"& _ 
        "ventos/EnviarLoteEventosResponse")>  _
    Function EnviarLoteEventos(ByVal request As RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosRequest) As RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosResponse
End Interface

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="EnviarLoteEventos", WrapperNamespace:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0", IsWrapped:=true)>  _
Partial Public Class EnviarLoteEventosRequest
    
    ''' <summary>
    ''' With the wrapped message contract, the XElement is sent as a loteEventos child inside an
    ''' EnviarLoteEventos wrapper, both in the v1_1_0 service namespace.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0", Order:=0)>  _
    Public loteEventos As System.Xml.Linq.XElement
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="EnviarLoteEventosResponse", WrapperNamespace:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0", IsWrapped:=true)>  _
Partial Public Class EnviarLoteEventosResponse
    
    ''' <summary>
    ''' Read from the EnviarLoteEventosResult child of the reply wrapper. It is Nothing if that
    ''' child is absent.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/v1_1_0", Order:=0)>  _
    Public EnviarLoteEventosResult As System.Xml.Linq.XElement
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Partial Public Class ServicoEnviarLoteEventosClient
    Inherits System.ServiceModel.ClientBase(Of RalvaNia.WsPrEnviarLoteEventos.ServicoEnviarLoteEventos)
    Implements RalvaNia.WsPrEnviarLoteEventos.ServicoEnviarLoteEventos
    
    ''' <summary>
    ''' Uses the endpoint that configuration registers for this contract. ClientBase throws if there
    ''' is none, or if there are several and none is chosen.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The explicit interface implementation. It passes the message contract to the ClientBase
    ''' channel, which performs the actual SOAP exchange.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function RalvaNia_WsPrEnviarLoteEventos_ServicoEnviarLoteEventos_EnviarLoteEventos(ByVal request As RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosRequest) As RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosResponse Implements RalvaNia.WsPrEnviarLoteEventos.ServicoEnviarLoteEventos.EnviarLoteEventos
        Return MyBase.Channel.EnviarLoteEventos(request)
    End Function
    
    ''' <summary>
    ''' The convenience entry point. The caller supplies the batch as an XElement and gets back the
    ''' reply body as an XElement.
    ''' </summary>
    Public Function EnviarLoteEventos(ByVal loteEventos As System.Xml.Linq.XElement) As System.Xml.Linq.XElement
        Dim inValue As RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosRequest = New RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosRequest()
        inValue.loteEventos = loteEventos
        ' Casting Me to the interface binds to the channel call above instead of this overload.
        ' The lambda then runs inside ChamadaServico.SemContexto, whose return value is the
        ' response message.
        Dim retVal As RalvaNia.WsPrEnviarLoteEventos.EnviarLoteEventosResponse = ChamadaServico.SemContexto(Function() CType(Me,RalvaNia.WsPrEnviarLoteEventos.ServicoEnviarLoteEventos).EnviarLoteEventos(inValue))
        ' Only the result element leaves this method. The message wrapper is discarded.
        Return retVal.EnviarLoteEventosResult
    End Function
End Class
End Namespace
