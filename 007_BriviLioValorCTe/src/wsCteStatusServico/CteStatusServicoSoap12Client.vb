' Queries the CteStatusServico operation: cteStatusServicoCT puts the caller's header and XmlNode
' into a request message and calls the privately implemented interface method. That method
' forwards them to CanalSefaz.Enviar with the action NS & "/cteStatusServicoCT" and turns the
' returned node into the response message. The caller receives the reply body as the return value
' and the header through its ByRef argument. Address and binding come from WSConfiguracao unless
' they are given.
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace wsCteStatusServico

    ''' <summary>
    ''' SOAP header of the CteStatusServico service: state code and layout version of the data sent.
    ''' </summary>
    <XmlType([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico")>
    Public Class cteCabecMsg
        ''' <summary>
        ''' Order guarantees that cUF precedes versaoDados in the header.
        ''' </summary>
        <XmlElement(Order:=0)> Public Property cUF As String
        <XmlElement(Order:=1)> Public Property versaoDados As String
    End Class

    ''' <summary>
    ''' Request: cteCabecMsg in the header and the SEFAZ document (cteDadosMsg) in the body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class cteStatusServicoCTRequest
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico")> Public cteCabecMsg As cteCabecMsg
        ''' <summary>
        ''' Placed unwrapped, directly as the SOAP body's content.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico", Order:=0)> Public cteDadosMsg As XmlNode

        Public Sub New()
        End Sub

        Public Sub New(ByVal cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode)
            Me.cteCabecMsg = cteCabecMsg
            Me.cteDadosMsg = cteDadosMsg
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class cteStatusServicoCTResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico", Order:=0)> Public cteStatusServicoCTResult As XmlNode
    End Class

    ''' <summary>
    ''' Client of the CteStatusServico service (SOAP 1.2), sending through CanalSefaz. cteStatusServicoCT(cabec, dados) sends
    ''' the document and returns the answer document, with the answer's header put back in cabec.
    ''' </summary>
    Public Class CteStatusServicoSoap12Client
        Inherits ClientBase(Of CteStatusServicoSoap12)
        Implements CteStatusServicoSoap12

        Private Const NS As String = "http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico"

        ''' <summary>
        ''' The two names pick this service's configuration, and the binding follows from the
        ''' address found.
        ''' </summary>
        Public Sub New()
            Me.New(WSConfiguracao.Endereco("wsCteStatusServico", "CteStatusServico"))
        End Sub

        ''' <summary>
        ''' A private step that lets one address value, computed before any other statement as VB
        ''' requires of Me.New, reach both the binding lookup and ClientBase.
        ''' </summary>
        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(WSConfiguracao.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Private Function CteStatusServicoSoap12_cteStatusServicoCT(ByVal request As cteStatusServicoCTRequest) As cteStatusServicoCTResponse Implements CteStatusServicoSoap12.cteStatusServicoCT
            Dim cabecalho As cteCabecMsg = request.cteCabecMsg
            ' The client instance and NS go to Enviar; ClientBase's own Channel is not called
            ' here.
            Dim resultado As XmlNode = CanalSefaz.Enviar(Me, NS & "/cteStatusServicoCT", NS, cabecalho, request.cteDadosMsg)
            ' Reuses the request's header variable as the response header instead of reading one
            ' from the reply.
            Return New cteStatusServicoCTResponse With {.cteCabecMsg = cabecalho, .cteStatusServicoCTResult = resultado}
        End Function

        Public Function cteStatusServicoCT(ByRef cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode) As XmlNode
            Dim retorno As cteStatusServicoCTResponse = CteStatusServicoSoap12_cteStatusServicoCT(New cteStatusServicoCTRequest(cteCabecMsg, cteDadosMsg))
            ' Passes that header back to the caller's variable through ByRef.
            cteCabecMsg = retorno.cteCabecMsg
            Return retorno.cteStatusServicoCTResult
        End Function
    End Class

End Namespace
