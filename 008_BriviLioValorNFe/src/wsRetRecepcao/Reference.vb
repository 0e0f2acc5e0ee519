Imports System.ServiceModel
Imports System.Xml

Namespace wsRetRecepcao

    ''' <summary>
    ''' Contract of the NFeRetAutorizacao4 service of the NF-e 4.00 layout: the document goes in nfeDadosMsg and
    ''' the reply comes back in nfeResultMsg, both in the service's wsdl namespace.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRetAutorizacao4", ConfigurationName:="wsRetRecepcao.NFeRetAutorizacao4Soap")>
    Public Interface NFeRetAutorizacao4Soap
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRetAutorizacao4/nfeRetAutorizacaoLote", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeRetAutorizacaoLote(ByVal request As nfeRetAutorizacaoLoteRequest) As nfeRetAutorizacaoLoteResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeRetAutorizacaoLoteRequest
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRetAutorizacao4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRetAutorizacao4")>
        Public nfeDadosMsg As XmlNode
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeRetAutorizacaoLoteResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRetAutorizacao4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeRetAutorizacao4")>
        Public nfeResultMsg As XmlNode
    End Class

    ''' <summary>
    ''' SOAP 1.2 client of NFeRetAutorizacao4. Built without arguments, it takes its address from the setting
    ''' named "NFeRetAutorizacao4" (see EnderecoWS); WS builds it with the SEFAZ address of the UF.
    ''' </summary>
    Public Class NFeRetAutorizacao4SoapClient
        Inherits ClientBase(Of NFeRetAutorizacao4Soap)
        Implements NFeRetAutorizacao4Soap

        Public Sub New()
            Me.New(EnderecoWS.Endereco("NFeRetAutorizacao4"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(EnderecoWS.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Function NFeRetAutorizacao4Soap_nfeRetAutorizacaoLote(ByVal request As nfeRetAutorizacaoLoteRequest) As nfeRetAutorizacaoLoteResponse Implements NFeRetAutorizacao4Soap.nfeRetAutorizacaoLote
            Return MyBase.Channel.nfeRetAutorizacaoLote(request)
        End Function

        ''' <summary>
        ''' Sends the document and returns the reply document (the content of nfeResultMsg).
        ''' </summary>
        Public Function nfeRetAutorizacaoLote(ByVal nfeDadosMsg As XmlNode) As XmlNode
            Dim inValue As New nfeRetAutorizacaoLoteRequest()
            inValue.nfeDadosMsg = EnderecoWS.Corpo(nfeDadosMsg)
            Return CType(Me, NFeRetAutorizacao4Soap).nfeRetAutorizacaoLote(inValue).nfeResultMsg
        End Function
    End Class
End Namespace
