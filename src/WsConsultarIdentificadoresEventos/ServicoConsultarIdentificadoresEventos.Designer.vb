Namespace WsConsultarIdentificadoresEventos
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1"& _ 
    "_0_0", ConfigurationName:="WsConsultarIdentificadoresEventos.ServicoConsultarIdentificadoresEv"& _ 
    "entos")>  _
Public Interface ServicoConsultarIdentificadoresEventos
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0"& _ 
        "/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTabela", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identifi"& _ 
        "cadores-eventos/v1_0_0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEvent"& _ 
        "osTabelaResponse")>  _
    Function ConsultarIdentificadoresEventosTabela(ByVal request As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaRequest) As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0"& _ 
        "/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTabela", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identifi"& _ 
        "cadores-eventos/v1_0_0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEvent"& _ 
        "osTabelaResponse")>  _
    Function ConsultarIdentificadoresEventosTabelaAsync(ByVal request As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0"& _ 
        "/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTrabalhador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identifi"& _ 
        "cadores-eventos/v1_0_0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEvent"& _ 
        "osTrabalhadorResponse")>  _
    Function ConsultarIdentificadoresEventosTrabalhador(ByVal request As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorRequest) As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0"& _ 
        "/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTrabalhador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identifi"& _ 
        "cadores-eventos/v1_0_0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEvent"& _ 
        "osTrabalhadorResponse")>  _
    Function ConsultarIdentificadoresEventosTrabalhadorAsync(ByVal request As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0"& _ 
        "/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosEmpregador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identifi"& _ 
        "cadores-eventos/v1_0_0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEvent"& _ 
        "osEmpregadorResponse")>  _
    Function ConsultarIdentificadoresEventosEmpregador(ByVal request As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorRequest) As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0"& _ 
        "/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosEmpregador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identifi"& _ 
        "cadores-eventos/v1_0_0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEvent"& _ 
        "osEmpregadorResponse")>  _
    Function ConsultarIdentificadoresEventosEmpregadorAsync(ByVal request As RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorResponse)
    
End Interface
End Namespace
