Imports System.ServiceModel
Imports System.Xml

Namespace wsInutilizacao

    ''' <summary>
    ''' Contract of the NFeInutilizacao4 service of the NF-e 4.00 layout: the document goes in nfeDadosMsg and
    ''' the reply comes back in nfeResultMsg, both in the service's wsdl namespace.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeInutilizacao4", ConfigurationName:="wsInutilizacao.NFeInutilizacao4Soap")>
    Public Interface NFeInutilizacao4Soap
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeInutilizacao4/nfeInutilizacaoNF", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeInutilizacaoNF(ByVal request As nfeInutilizacaoNFRequest) As nfeInutilizacaoNFResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeInutilizacaoNFRequest
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeInutilizacao4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeInutilizacao4")>
        Public nfeDadosMsg As XmlNode
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeInutilizacaoNFResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeInutilizacao4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeInutilizacao4")>
        Public nfeResultMsg As XmlNode
    End Class

    ''' <summary>
    ''' SOAP 1.2 client of NFeInutilizacao4. Built without arguments, it takes its address from the setting
    ''' named "NFeInutilizacao4" (see EnderecoWS); WS builds it with the SEFAZ address of the UF.
    ''' </summary>
    Public Class NFeInutilizacao4SoapClient
        Inherits ClientBase(Of NFeInutilizacao4Soap)
        Implements NFeInutilizacao4Soap

        Public Sub New()
            Me.New(EnderecoWS.Endereco("NFeInutilizacao4"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(EnderecoWS.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Function NFeInutilizacao4Soap_nfeInutilizacaoNF(ByVal request As nfeInutilizacaoNFRequest) As nfeInutilizacaoNFResponse Implements NFeInutilizacao4Soap.nfeInutilizacaoNF
            Return MyBase.Channel.nfeInutilizacaoNF(request)
        End Function

        ''' <summary>
        ''' Sends the document and returns the reply document (the content of nfeResultMsg).
        ''' </summary>
        Public Function nfeInutilizacaoNF(ByVal nfeDadosMsg As XmlNode) As XmlNode
            Dim inValue As New nfeInutilizacaoNFRequest()
            inValue.nfeDadosMsg = EnderecoWS.Corpo(nfeDadosMsg)
            Return CType(Me, NFeInutilizacao4Soap).nfeInutilizacaoNF(inValue).nfeResultMsg
        End Function
    End Class
End Namespace
