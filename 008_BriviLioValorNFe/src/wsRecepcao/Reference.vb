Imports System.ServiceModel
Imports System.Xml

Namespace wsRecepcao

    ''' <summary>
    ''' Contract of the NFeAutorizacao4 service of the NF-e 4.00 layout: the document goes in nfeDadosMsg and
    ''' the reply comes back in nfeResultMsg, both in the service's wsdl namespace.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4", ConfigurationName:="wsRecepcao.NFeAutorizacao4Soap")>
    Public Interface NFeAutorizacao4Soap
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4/nfeAutorizacaoLote", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeAutorizacaoLote(ByVal request As nfeAutorizacaoLoteRequest) As nfeAutorizacaoLoteResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeAutorizacaoLoteRequest
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4")>
        Public nfeDadosMsg As XmlNode
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeAutorizacaoLoteResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeAutorizacao4")>
        Public nfeResultMsg As XmlNode
    End Class

    ''' <summary>
    ''' SOAP 1.2 client of NFeAutorizacao4. Built without arguments, it takes its address from the setting
    ''' named "NFeAutorizacao4" (see EnderecoWS); WS builds it with the SEFAZ address of the UF.
    ''' </summary>
    Public Class NFeAutorizacao4SoapClient
        Inherits ClientBase(Of NFeAutorizacao4Soap)
        Implements NFeAutorizacao4Soap

        Public Sub New()
            Me.New(EnderecoWS.Endereco("NFeAutorizacao4"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(EnderecoWS.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Function NFeAutorizacao4Soap_nfeAutorizacaoLote(ByVal request As nfeAutorizacaoLoteRequest) As nfeAutorizacaoLoteResponse Implements NFeAutorizacao4Soap.nfeAutorizacaoLote
            Return MyBase.Channel.nfeAutorizacaoLote(request)
        End Function

        ''' <summary>
        ''' Sends the document and returns the reply document (the content of nfeResultMsg).
        ''' </summary>
        Public Function nfeAutorizacaoLote(ByVal nfeDadosMsg As XmlNode) As XmlNode
            Dim inValue As New nfeAutorizacaoLoteRequest()
            inValue.nfeDadosMsg = EnderecoWS.Corpo(nfeDadosMsg)
            Return CType(Me, NFeAutorizacao4Soap).nfeAutorizacaoLote(inValue).nfeResultMsg
        End Function
    End Class
End Namespace
