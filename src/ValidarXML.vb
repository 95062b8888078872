Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' Validation state is kept in instance fields, so one instance must not validate two documents at
''' the same time.
''' </summary>
Public Class ValidarXML
    Private Property falhou As Boolean
    Private Property _AssinaXML As Boolean
    ''' <summary>
    ''' Validates the in-memory document against the schema file and writes it to xmlFilename only
    ''' when it passes. A schema error raises an exception rather than returning False.
    ''' </summary>
    Public Function ValidarXmlDocument(ByRef oDoc As XmlDocument, ByVal xmlFilename As String, ByVal schemaFilename As String, ByVal AssinaXML As Boolean) As Boolean

        _AssinaXML = AssinaXML
        'Direciona o parametro para a propriedade passada durante a instancia da variavel
        Dim settings = New XmlReaderSettings()
            settings.ValidationType = ValidationType.Schema
            Dim schemas As XmlSchemaSet = New XmlSchemaSet
            settings.Schemas = schemas

            'Para que o namespace necessario do XML seja carregado, definir o schema direcionando a variavel de configuracao
            schemas.Add(Nothing, schemaFilename)

            'Adiciona o metodo responsavel pela validacao do xml ao evento de validacao
            AddHandler settings.ValidationEventHandler, AddressOf ValidationEventHandler

            'Cria o "Reader" que faz a varredura das tags no XML
            Dim validator As XmlReader = XmlReader.Create(New XmlNodeReader(oDoc), settings)

            ' Reset on every call because the instance can be reused.
            falhou = False

            ' Exceptions raised by the handler are not XmlException, so they pass through
            ' unwrapped. The reader is still closed.
            Try
                'Faz a varredura do XML
                Do While validator.Read
                Loop
            Catch ex As XmlException
                'erro dentro do xml papai do ceu
                Throw New Exception("Ocorreu um erro critico durante a validação XML." & vbNewLine & ex.Message)
            Finally
                'Fecha sempre o reader apos a sua utilizacao
                validator.Close()
            End Try

            'Neste ponto, caso nao ocorra nenhuma excessao do tipo XMLException ("critica"), a execucao proseguira normalmente
            If Not falhou Then
                ' Overwrites any existing file.
                oDoc.Save(xmlFilename)
            End If
            Return Not falhou
        End Function

        ''' <summary>
        ''' Warnings and errors are treated alike, because Severity is never checked. The first
        ''' reported problem stops validation.
        ''' </summary>
        Private Sub ValidationEventHandler(ByVal sender As Object,
                                           ByVal args As ValidationEventArgs)


            'A mensagem de erro é tratada nesta funcao porque, apesar de desejarmos
            'uma validacao ampla do XML, nao iremos assinar os arquivos no momento, tornando
            'assim o <Signature> NAO obrigatorio.

            'Variavel que indica que o arquivo pode prosseguir da forma que está, sem a assinatura
            Dim OKNoSign As String = "apresenta conteúdo incompleto. Lista de possíveis elementos esperados: 'Signature' no espaço para nome 'http://www.w3.org/2000/09/xmldsig#'."

            If Not _AssinaXML AndAlso args.Message.Contains(OKNoSign) Then
                Exit Sub 'Sai da validacao porque o arquivo nao esta assinado, e a assinatura nao nas propriedades, logo, o arquivo 
                'esta OK dentro do proposto nao assinado.
            End If
            ' The same message as it appears in English. The validator's text follows the language
            ' of the installed .NET Framework, so both wordings must be matched.
            Dim OKNoSign2 As String = "has incomplete content. List of possible elements expected: 'Signature' in namespace 'http://www.w3.org/2000/09/xmldsig#'."


            If Not _AssinaXML AndAlso args.Message.Contains(OKNoSign2) Then
                Exit Sub 'Sai da validacao porque o arquivo nao esta assinado, e a assinatura nao nas propriedades, logo, o arquivo 
                'esta OK dentro do proposto nao assinado.
            End If
            falhou = True
            Throw New Exception("Erros da validação : " & args.Message)
        End Sub


    End Class
