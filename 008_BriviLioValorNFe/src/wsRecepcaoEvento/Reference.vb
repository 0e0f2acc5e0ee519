Imports System.ServiceModel
Imports System.Xml

Namespace wsRecepcaoEvento

    ''' <summary>
    ''' Contract of the NFeRecepcaoEvento4 service of the NF-e 4.00 layout: the document goes in nfeDadosMsg and
    ''' the reply comes back in nfeResultMsg, both in the service's wsdl namespace.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4", ConfigurationName:="wsRecepcaoEvento.NFeRecepcaoEvento4Soap")>
    Public Interface NFeRecepcaoEvento4Soap
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4/nfeRecepcaoEvento", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeRecepcaoEvento(ByVal request As nfeRecepcaoEventoRequest) As nfeRecepcaoEventoResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeRecepcaoEventoRequest
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4")>
        Public nfeDadosMsg As XmlNode
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeRecepcaoEventoResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRecepcaoEvento4")>
        Public nfeResultMsg As XmlNode
    End Class

    ''' <summary>
    ''' SOAP 1.2 client of NFeRecepcaoEvento4. Built without arguments, it takes its address from the setting
    ''' named "NFeRecepcaoEvento4" (see EnderecoWS); WS builds it with the SEFAZ address of the UF.
    ''' </summary>
    Public Class NFeRecepcaoEvento4SoapClient
        Inherits ClientBase(Of NFeRecepcaoEvento4Soap)
        Implements NFeRecepcaoEvento4Soap

        Public Sub New()
            Me.New(EnderecoWS.Endereco("NFeRecepcaoEvento4"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(EnderecoWS.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Function NFeRecepcaoEvento4Soap_nfeRecepcaoEvento(ByVal request As nfeRecepcaoEventoRequest) As nfeRecepcaoEventoResponse Implements NFeRecepcaoEvento4Soap.nfeRecepcaoEvento
            Return MyBase.Channel.nfeRecepcaoEvento(request)
        End Function

        ''' <summary>
        ''' Sends the document and returns the reply document (the content of nfeResultMsg).
        ''' </summary>
        Public Function nfeRecepcaoEvento(ByVal nfeDadosMsg As XmlNode) As XmlNode
            Dim inValue As New nfeRecepcaoEventoRequest()
            inValue.nfeDadosMsg = EnderecoWS.Corpo(nfeDadosMsg)
            Return CType(Me, NFeRecepcaoEvento4Soap).nfeRecepcaoEvento(inValue).nfeResultMsg
        End Function
    End Class
End Namespace
