Option Strict On
Option Explicit On

'''<summary>
'''Cliente de Serviço de Teste
'''</summary>
Namespace WsPrSolicitarDownloadEventos
''' <summary>
''' This contract and the one in WsSolicitarDownloadEventos declare the same service namespace and
''' the same Action strings, so both reach the same remote operations. They differ only in
''' ConfigurationName and in the .NET namespace of their request and response types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0", ConfigurationName:="WsPrSolicitarDownloadEventos.ServicoSolicitarDownloadEventos")>  _
Public Interface ServicoSolicitarDownloadEventos
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'SolicitarDownloadEventosPorId'.
    '''Este serviço é responsável pela função de solicitação  download de eventos já enviados ao à APPE. A solicitação pode
    '''ser feita unicamente de eventos que tenham sido enviados pelo mesmo empregador/contribuinte titular do Certificado Digital
    '''com o qual deu-se a transmissão da solicitação.
    ''' O resultado do processamento é disponibilizado pela API de Retorno de Consultas.
    ''' Para os casos em que a operação não enfrentou problemas de validação, descritos como válidos, o resultado será a resposta
    '''do serviço acessado no momento da disponibilização conforme o cadastro do Empregador/Contribuinte. Para os casos em
    '''que a operação enfrentou problemas de validação, descritos como inválidos, o resultado será uma mensagem com o código
    '''e descrição dos erros encontrados em um processamento com erro.
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoSolicita"& _
        "rDownloadEventos/SolicitarDownloadEventosPorId", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoS"& _
        "olicitarDownloadEventos/SolicitarDownloadEventosPorIdResponse")>  _
    Function SolicitarDownloadEventosPorId(ByVal request As RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorIdRequest) As RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorIdResponse
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'SolicitarDownloadEventosPorId'.
    '''Este serviço é responsável pela função de solicitação  download de eventos já enviados ao à APPE. A solicitação pode
    '''ser feita unicamente de eventos que tenham sido enviados pelo mesmo empregador/contribuinte titular do Certificado Digital
    '''com o qual deu-se a transmissão da solicitação.
    ''' O resultado do processamento é disponibilizado pela API de Retorno de Consultas.
    ''' Para os casos em que a operação não enfrentou problemas de validação, descritos como válidos, o resultado será a resposta
    '''do serviço acessado no momento da disponibilização conforme o cadastro do Empregador/Contribuinte. Para os casos em
    '''que a operação enfrentou problemas de validação, descritos como inválidos, o resultado será uma mensagem com o código
    '''e descrição dos erros encontrados em um processamento com erro.
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoSolicita"& _
        "rDownloadEventos/SolicitarDownloadEventosPorId", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoS"& _
        "olicitarDownloadEventos/SolicitarDownloadEventosPorIdResponse")>  _
    Function SolicitarDownloadEventosPorIdAsync(ByVal request As RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorIdRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorIdResponse)
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'SolicitarDownloadEventosPorNrRecibo'.
    '''Este serviço é responsável pela função de solicitação download de eventos já enviados ao à APPE a partir do Número
    '''de Recibo informado pelo Empregador/Contribuinte. A solicitação pode ser feita unicamente de eventos que tenham sido
    '''enviados pelo mesmo empregador/contribuinte titular do Certificado Digital com o qual deu-se a transmissão da solicitação.
    ''' O resultado do processamento é disponibilizado pela API de Retorno de Consultas.
    ''' Para os casos em que a operação não enfrentou problemas de validação, descritos como válidos, o resultado será a resposta
    '''do serviço acessado no momento da disponibilização conforme o cadastro do Empregador/Contribuinte. Para os casos em
    '''que a operação enfrentou problemas de validação, descritos como inválidos, o resultado será uma mensagem com o código
    '''e descrição dos erros encontrados em um processamento com erro.
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoSolicita"& _
        "rDownloadEventos/SolicitarDownloadEventosPorNrRecibo", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoS"& _
        "olicitarDownloadEventos/SolicitarDownloadEventosPorNrReciboResponse")>  _
    Function SolicitarDownloadEventosPorNrRecibo(ByVal request As RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorNrReciboRequest) As RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorNrReciboResponse
    
    '''<summary>
    '''Operação relacionada ao serviço Web: 'SolicitarDownloadEventosPorNrRecibo'.
    '''Este serviço é responsável pela função de solicitação download de eventos já enviados ao à APPE a partir do Número
    '''de Recibo informado pelo Empregador/Contribuinte. A solicitação pode ser feita unicamente de eventos que tenham sido
    '''enviados pelo mesmo empregador/contribuinte titular do Certificado Digital com o qual deu-se a transmissão da solicitação.
    ''' O resultado do processamento é disponibilizado pela API de Retorno de Consultas.
    ''' Para os casos em que a operação não enfrentou problemas de validação, descritos como válidos, o resultado será a resposta
    '''do serviço acessado no momento da disponibilização conforme o cadastro do Empregador/Contribuinte. Para os casos em
    '''que a operação enfrentou problemas de validação, descritos como inválidos, o resultado será uma mensagem com o código
    '''e descrição dos erros encontrados em um processamento com erro.
    '''</summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoSolicita"& _
        "rDownloadEventos/SolicitarDownloadEventosPorNrRecibo", ReplyAction:="http://www.esocial.gov.br/servicos/empregador/download/solicitacao/v1_0_0/ServicoS"& _
        "olicitarDownloadEventos/SolicitarDownloadEventosPorNrReciboResponse")>  _
    Function SolicitarDownloadEventosPorNrReciboAsync(ByVal request As RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorNrReciboRequest) As System.Threading.Tasks.Task(Of RalvaNia.WsPrSolicitarDownloadEventos.SolicitarDownloadEventosPorNrReciboResponse)
End Interface
End Namespace
