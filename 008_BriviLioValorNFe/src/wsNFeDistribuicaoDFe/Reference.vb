' Message contracts and client for the DF-e distribution operation. Unlike the other services,
' both messages are wrapped: the request body is an nfeDistDFeInteresse element holding
' nfeDadosMsg, and the reply is an nfeDistDFeInteresseResponse holding the result. The client's
' public overload takes and returns LINQ XElement and converts to and from the XmlNode the
' contracts use, going through the explicit interface method that calls the WCF channel.
Imports System.ServiceModel
Imports System.Xml

Namespace wsNFeDistribuicaoDFe

    ''' <summary>
    ''' Contract of the national DF-e distribution service: distDFeInt goes inside nfeDadosMsg of the
    ''' nfeDistDFeInteresse element, retDistDFeInt comes back in nfeDistDFeInteresseResult.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe", ConfigurationName:="wsNFeDistribuicaoDFe.NFeDistribuicaoDFeSoap")>
    Public Interface NFeDistribuicaoDFeSoap
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe/nfeDistDFeInteresse", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeDistDFeInteresse(ByVal request As nfeDistDFeInteresseRequest) As nfeDistDFeInteresseResponse
    End Interface

    ''' <summary>
    ''' IsWrapped with WrapperName puts nfeDadosMsg inside an nfeDistDFeInteresse element instead of
    ''' making it the body element.
    ''' </summary>
    <MessageContract(WrapperName:="nfeDistDFeInteresse", WrapperNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe", IsWrapped:=True)>
    Public Class nfeDistDFeInteresseRequest
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe")>
        Public nfeDadosMsg As XmlNode
    End Class

    <MessageContract(WrapperName:="nfeDistDFeInteresseResponse", WrapperNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe", IsWrapped:=True)>
    Public Class nfeDistDFeInteresseResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe")>
        Public nfeDistDFeInteresseResult As XmlNode
    End Class

    ''' <summary>
    ''' SOAP 1.2 client of NFeDistribuicaoDFe. Built without arguments, it takes its address from the
    ''' setting named "NFeDistribuicaoDFe" (see EnderecoWS); WS builds it with the national address.
    ''' </summary>
    Public Class NFeDistribuicaoDFeSoapClient
        Inherits ClientBase(Of NFeDistribuicaoDFeSoap)
        Implements NFeDistribuicaoDFeSoap

        Public Sub New()
            ' Chains to the private constructor so the binding is derived from the resolved
            ' address.
            Me.New(EnderecoWS.Endereco("NFeDistribuicaoDFe"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            ' Address and binding both come from EnderecoWS, so they stay matched.
            MyBase.New(EnderecoWS.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            ' Here the caller supplies both, and EnderecoWS is not used.
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' The implementation has its own name so that the public nfeDistDFeInteresse overload
        ''' taking XElement can keep the operation's name.
        ''' </summary>
        Function NFeDistribuicaoDFeSoap_nfeDistDFeInteresse(ByVal request As nfeDistDFeInteresseRequest) As nfeDistDFeInteresseResponse Implements NFeDistribuicaoDFeSoap.nfeDistDFeInteresse
            Return MyBase.Channel.nfeDistDFeInteresse(request)
        End Function

        ''' <summary>
        ''' Sends distDFeInt and returns retDistDFeInt, both as XElement.
        ''' </summary>
        Public Function nfeDistDFeInteresse(ByVal nfeDadosMsg As XElement) As XElement
            Dim Documento As New XmlDocument()
            ' The XElement is copied into a new XmlDocument because the contract member is an
            ' XmlNode; DocumentElement then gives the distDFeInt root rather than the document
            ' node.
            Documento.Load(nfeDadosMsg.CreateReader())
            Dim inValue As New nfeDistDFeInteresseRequest()
            inValue.nfeDadosMsg = Documento.DocumentElement
            ' Casting to the interface routes the call through the explicit implementation above,
            ' which sends it on the channel.
            Dim Resultado As XmlNode = CType(Me, NFeDistribuicaoDFeSoap).nfeDistDFeInteresse(inValue).nfeDistDFeInteresseResult
            ' A reply without the result element returns Nothing instead of throwing.
            If Resultado Is Nothing Then Return Nothing
            ' OuterXml carries the namespace declarations, so parsing it rebuilds the
            ' retDistDFeInt element with its namespace intact.
            Return XElement.Parse(Resultado.OuterXml)
        End Function
    End Class
End Namespace
