Imports System.ServiceModel
Imports System.Xml

Namespace wsStatusServico

    ''' <summary>
    ''' Contract of the NFeStatusServico4 service of the NF-e 4.00 layout: the document goes in nfeDadosMsg and
    ''' the reply comes back in nfeResultMsg, both in the service's wsdl namespace.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeStatusServico4", ConfigurationName:="wsStatusServico.NfeStatusServico4Soap")>
    Public Interface NfeStatusServico4Soap
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeStatusServico4/nfeStatusServicoNF", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeStatusServicoNF(ByVal request As nfeStatusServicoNFRequest) As nfeStatusServicoNFResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeStatusServicoNFRequest
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeStatusServico4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeStatusServico4")>
        Public nfeDadosMsg As XmlNode
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeStatusServicoNFResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeStatusServico4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeStatusServico4")>
        Public nfeResultMsg As XmlNode
    End Class

    ''' <summary>
    ''' SOAP 1.2 client of NFeStatusServico4. Built without arguments, it takes its address from the setting
    ''' named "NFeStatusServico4" (see EnderecoWS); WS builds it with the SEFAZ address of the UF.
    ''' </summary>
    Public Class NfeStatusServico4SoapClient
        Inherits ClientBase(Of NfeStatusServico4Soap)
        Implements NfeStatusServico4Soap

        Public Sub New()
            Me.New(EnderecoWS.Endereco("NFeStatusServico4"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(EnderecoWS.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Function NfeStatusServico4Soap_nfeStatusServicoNF(ByVal request As nfeStatusServicoNFRequest) As nfeStatusServicoNFResponse Implements NfeStatusServico4Soap.nfeStatusServicoNF
            Return MyBase.Channel.nfeStatusServicoNF(request)
        End Function

        ''' <summary>
        ''' Sends the document and returns the reply document (the content of nfeResultMsg).
        ''' </summary>
        Public Function nfeStatusServicoNF(ByVal nfeDadosMsg As XmlNode) As XmlNode
            Dim inValue As New nfeStatusServicoNFRequest()
            inValue.nfeDadosMsg = EnderecoWS.Corpo(nfeDadosMsg)
            Return CType(Me, NfeStatusServico4Soap).nfeStatusServicoNF(inValue).nfeResultMsg
        End Function
    End Class
End Namespace
