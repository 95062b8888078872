Namespace WsPrConsultarLoteEventos
''' <summary>
''' The contract for the batch-result query service. ConfigurationName is the key that a client
''' endpoint entry in the application configuration must name as its contract, so renaming it breaks
''' the link to that entry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0", ConfigurationName:="WsPrConsultarLoteEventos.ServicoConsultarLoteEventos")>  _
Public Interface ServicoConsultarLoteEventos
    
    ''' <summary>
    ''' Action and ReplyAction are sent and matched as SOAP action headers. The server dispatches on
    ''' them, so both strings must match the service's published values exactly.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0/ServicoConsultarLoteEventos/ConsultarLoteEventos", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0/ServicoConsultarLoteEventos/ConsultarLoteEventosResponse")>  _
    Function ConsultarLoteEventos(ByVal request As RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosRequest) As RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosResponse
End Interface

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarLoteEventos", WrapperNamespace:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0", IsWrapped:=true)>  _
Partial Public Class ConsultarLoteEventosRequest
    
    ''' <summary>
    ''' IsWrapped=True places this element inside a ConsultarLoteEventos wrapper in the wrapper
    ''' namespace, under a child named consulta. The XElement passed in becomes that child's
    ''' content.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0", Order:=0)>  _
    Public consulta As System.Xml.Linq.XElement
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarLoteEventosResponse", WrapperNamespace:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0", IsWrapped:=true)>  _
Partial Public Class ConsultarLoteEventosResponse
    
    ''' <summary>
    ''' Filled from the ConsultarLoteEventosResult child of the response wrapper. It is left Nothing
    ''' when the reply carries no such child.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessam"& _ 
        "ento/v1_1_0", Order:=0)>  _
    Public ConsultarLoteEventosResult As System.Xml.Linq.XElement
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Partial Public Class ServicoConsultarLoteEventosClient
    Inherits System.ServiceModel.ClientBase(Of RalvaNia.WsPrConsultarLoteEventos.ServicoConsultarLoteEventos)
    Implements RalvaNia.WsPrConsultarLoteEventos.ServicoConsultarLoteEventos
    
    ''' <summary>
    ''' The parameterless ClientBase constructor looks up the endpoint in configuration by the
    ''' contract's ConfigurationName. It throws when no endpoint matches, or when more than one
    ''' does.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The explicit implementation of the interface method. It forwards the request message
    ''' unchanged to the channel that ClientBase opened for the configured endpoint.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function RalvaNia_WsPrConsultarLoteEventos_ServicoConsultarLoteEventos_ConsultarLoteEventos(ByVal request As RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosRequest) As RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosResponse Implements RalvaNia.WsPrConsultarLoteEventos.ServicoConsultarLoteEventos.ConsultarLoteEventos
        Return MyBase.Channel.ConsultarLoteEventos(request)
    End Function
    
    ''' <summary>
    ''' Wraps a bare XElement into the request message, invokes the service, and unwraps the result
    ''' element, so callers never touch the message classes.
    ''' </summary>
    Public Function ConsultarLoteEventos(ByVal consulta As System.Xml.Linq.XElement) As System.Xml.Linq.XElement
        Dim inValue As RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosRequest = New RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosRequest()
        inValue.consulta = consulta
        ' The cast sends the call to the interface member, that is, the channel-forwarding
        ' function above, and not to this XElement overload. The call is handed to
        ' ChamadaServico.SemContexto as a lambda, and that method returns the response.
        Dim retVal As RalvaNia.WsPrConsultarLoteEventos.ConsultarLoteEventosResponse = ChamadaServico.SemContexto(Function() CType(Me,RalvaNia.WsPrConsultarLoteEventos.ServicoConsultarLoteEventos).ConsultarLoteEventos(inValue))
        ' Returns only the body element. It is Nothing if the response had no result child.
        Return retVal.ConsultarLoteEventosResult
    End Function
End Class
End Namespace
