Namespace WsConsultarLoteEventos
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProcessame"& _ 
    "nto/v1_1_0", ConfigurationName:="WsConsultarLoteEventos.ServicoConsultarLoteEventos")>  _
Public Interface ServicoConsultarLoteEventos
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProc" & _
        "essamento/v1_1_0/ServicoConsultarLoteEventos/ConsultarLoteEventos", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProc"& _ 
        "essamento/v1_1_0/ServicoConsultarLoteEventos/ConsultarLoteEventosResponse")>  _
    Function ConsultarLoteEventos(ByVal request As RalvaNia.WsConsultarLoteEventos.ConsultarLoteEventosRequest) As RalvaNia.WsConsultarLoteEventos.ConsultarLoteEventosResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProc" & _
        "essamento/v1_1_0/ServicoConsultarLoteEventos/ConsultarLoteEventos", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/lote/eventos/envio/consulta/retornoProc"& _ 
        "essamento/v1_1_0/ServicoConsultarLoteEventos/ConsultarLoteEventosResponse")>  _
    Function ConsultarLoteEventosAsync(ByVal request As RalvaNia.WsConsultarLoteEventos.ConsultarLoteEventosRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsConsultarLoteEventos.ConsultarLoteEventosResponse)
    
End Interface
End Namespace
