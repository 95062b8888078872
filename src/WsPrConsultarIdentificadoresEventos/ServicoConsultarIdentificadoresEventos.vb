Option Strict On
Option Explicit On

'''<summary>
'''Cliente de Serviço de Teste
'''</summary>
Namespace WsPrConsultarIdentificadoresEventos
''' <summary>
''' The Namespace value and every Action and ReplyAction string are matched by the remote service
''' and by WCF when pairing replies with requests. Changing a single character, including case,
''' targets an operation that does not exist there.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0", ConfigurationName:="WsPrConsultarIdentificadoresEventos.ServicoConsultarIdentificadoresEventos")>  _
Public Interface ServicoConsultarIdentificadoresEventos
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'ConsultarIdentificadoresEventosTabela'.
    '''Este serviço é responsável pela função de consulta de identificadores de eventos relacionados a tabelas.
    ''' O serviço aceita a carga das tabelas de:
    ''' Natureza de Rubrica
    ''' Rubrica
    ''' Responsável pela Informação da Folha de Pagamento
    ''' Tabela de órgãos públicos e judiciários
    ''' Tabela das empresas ‘vigiadas’
    ''' Tabelas referentes ao esocial como as seguintes:
    ''' Caracterização do FGTS
    ''' Classificação Tributária do Contribuinte
    ''' Contato Responsável pela Informação
    ''' Estabelecimento
    ''' Identificação FPAS Informado sobre Processo
    ''' Irrf
    ''' Modalidade de guia de recolhimento de FGTS
    ''' Identificação da pessoa responsável pelo preen
    ''' Tabela de informação do recolhimento de tribut
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0/Servi"& _
        "coConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTabela", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_"& _
        "0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTabelaRe"& _
        "sponse")>  _
    Function ConsultarIdentificadoresEventosTabela(ByVal request As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaRequest) As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaResponse
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'ConsultarIdentificadoresEventosTabela'.
    '''Este serviço é responsável pela função de consulta de identificadores de eventos relacionados a tabelas.
    ''' O serviço aceita a carga das tabelas de:
    ''' Natureza de Rubrica
    ''' Rubrica
    ''' Responsável pela Informação da Folha de Pagamento
    ''' Tabela de órgãos públicos e judiciários
    ''' Tabela das empresas ‘vigiadas’
    ''' Tabelas referentes ao esocial como as seguintes:
    ''' Caracterização do FGTS
    ''' Classificação Tributária do Contribuinte
    ''' Contato Responsável pela Informação
    ''' Estabelecimento
    ''' Identificação FPAS Informado sobre Processo
    ''' Irrf
    ''' Modalidade de guia de recolhimento de FGTS
    ''' Identificação da pessoa responsável pelo preen
    ''' Tabela de informação do recolhimento de tribut
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0/Servi"& _
        "coConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTabela", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_"& _
        "0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTabelaRe"& _
        "sponse")>  _
    Function ConsultarIdentificadoresEventosTabelaAsync(ByVal request As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTabelaResponse)
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'ConsultarIdentificadoresEventosTrabalhador'.
    '''Este serviço é responsável pela função de consulta de identificadores de eventos relacionados a tabelas.
    ''' O serviço aceita a carga das tabelas de:
    ''' Estágio
    ''' Trabalhador
    ''' Trabalhadores não Informados pelo Empregador - Tomador/Dono da Obra
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0/Servi"& _
        "coConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTrabalhador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_"& _
        "0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTrabalhad"& _
        "orResponse")>  _
    Function ConsultarIdentificadoresEventosTrabalhador(ByVal request As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorRequest) As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorResponse
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'ConsultarIdentificadoresEventosTrabalhador'.
    '''Este serviço é responsável pela função de consulta de identificadores de eventos relacionados a tabelas.
    ''' O serviço aceita a carga das tabelas de:
    ''' Estágio
    ''' Trabalhador
    ''' Trabalhadores não Informados pelo Empregador - Tomador/Dono da Obra
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0/Servi"& _
        "coConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTrabalhador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_"& _
        "0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosTrabalhad"& _
        "orResponse")>  _
    Function ConsultarIdentificadoresEventosTrabalhadorAsync(ByVal request As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosTrabalhadorResponse)
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'ConsultarIdentificadoresEventosEmpregador'.
    '''Este serviço é responsável pela função de consulta de identificadores de eventos relacionados a tabelas.
    ''' O serviço aceita a carga das tabelas de:
    ''' Informações do Empregador ou Contribuinte
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0/Servi"& _
        "coConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosEmpregador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_"& _
        "0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosEmpregado"& _
        "rResponse")>  _
    Function ConsultarIdentificadoresEventosEmpregador(ByVal request As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorRequest) As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorResponse
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'ConsultarIdentificadoresEventosEmpregador'.
    '''Este serviço é responsável pela função de consulta de identificadores de eventos relacionados a tabelas.
    ''' O serviço aceita a carga das tabelas de:
    ''' Informações do Empregador ou Contribuinte
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_0/Servi"& _
        "coConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosEmpregador", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/consulta/identificadores-eventos/v1_0_"& _
        "0/ServicoConsultarIdentificadoresEventos/ConsultarIdentificadoresEventosEmpregado"& _
        "rResponse")>  _
    Function ConsultarIdentificadoresEventosEmpregadorAsync(ByVal request As RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsPrConsultarIdentificadoresEventos.ConsultarIdentificadoresEventosEmpregadorResponse)
End Interface
End Namespace
