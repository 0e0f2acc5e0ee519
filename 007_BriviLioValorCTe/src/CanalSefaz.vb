Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Message-level contract the web-service clients send through: any action, the SOAP message as
''' built by CanalSefaz.
''' </summary>
<ServiceContract()>
Public Interface ICanalSefaz
    <OperationContract(Action:="*", ReplyAction:="*")>
    Function Enviar(ByVal Mensagem As Message) As Message
End Interface

''' <summary>
''' One exchange with a SEFAZ web service, on the client's own binding, address and certificate:
''' SOAP 1.2 with the cteCabecMsg header and the document inside cteDadosMsg, both in the service's
''' namespace; the answer's cteCabecMsg is read back into Cabecalho and the document inside the
''' result element is returned. The message is built here because Mono's WCF writes MessageContract
''' headers with the DataContractSerializer and drops the body members' namespace.
''' </summary>
Friend Module CanalSefaz

    Friend Function Enviar(Of T As Class, C As Class)(ByVal Cliente As ClientBase(Of T), ByVal Acao As String, ByVal Ns As String, ByRef Cabecalho As C, ByVal Dados As XmlNode) As XmlNode

        Dim serializador As New XmlSerializer(GetType(C), New XmlRootAttribute("cteCabecMsg") With {.Namespace = Ns})
        Dim cabec As New XmlDocument()
        Using escritor As XmlWriter = cabec.CreateNavigator().AppendChild()
            serializador.Serialize(escritor, Cabecalho)
        End Using

        Dim corpo As New XmlDocument()
        Dim documento As XmlNode = If(TypeOf Dados Is XmlDocument, CType(Dados, XmlDocument).DocumentElement, Dados)
        corpo.AppendChild(corpo.CreateElement("cteDadosMsg", Ns)).AppendChild(corpo.ImportNode(documento, True))

        Dim mensagem As Message = Message.CreateMessage(Cliente.Endpoint.Binding.MessageVersion, Acao, New XmlNodeReader(corpo))
        mensagem.Headers.Add(New CabecalhoSoap(cabec.DocumentElement))

        Dim fabrica As New ChannelFactory(Of ICanalSefaz)(Cliente.Endpoint.Binding, Cliente.Endpoint.Address)
        fabrica.Credentials.ClientCertificate.Certificate = Cliente.ClientCredentials.ClientCertificate.Certificate
        Try
            Dim resposta As Message = fabrica.CreateChannel().Enviar(mensagem)
            If resposta.IsFault Then Throw New FaultException(MessageFault.CreateFault(resposta, Integer.MaxValue), Acao)

            Dim indice As Integer = resposta.Headers.FindHeader("cteCabecMsg", Ns)
            If indice >= 0 Then Cabecalho = CType(serializador.Deserialize(resposta.Headers.GetReaderAtHeader(indice)), C)

            Dim resultado As New XmlDocument()
            Using leitor As XmlDictionaryReader = resposta.GetReaderAtBodyContents()
                resultado.AppendChild(resultado.ReadNode(leitor))
            End Using
            Return resultado.DocumentElement.SelectSingleNode("*")
        Finally
            fabrica.Abort()
        End Try

    End Function

    ''' <summary>
    ''' A SOAP header written from the serialized cteCabecMsg element.
    ''' </summary>
    Private Class CabecalhoSoap
        Inherits MessageHeader

        Private ReadOnly Conteudo As XmlElement

        Public Sub New(ByVal Conteudo As XmlElement)
            Me.Conteudo = Conteudo
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return Conteudo.LocalName
            End Get
        End Property

        Public Overrides ReadOnly Property [Namespace] As String
            Get
                Return Conteudo.NamespaceURI
            End Get
        End Property

        Protected Overrides Sub OnWriteHeaderContents(ByVal writer As XmlDictionaryWriter, ByVal messageVersion As MessageVersion)
            For Each no As XmlNode In Conteudo.ChildNodes
                no.WriteTo(writer)
            Next
        End Sub
    End Class

End Module
