' Calls the CteRetRecepcao operation: cteRetRecepcao turns a header and an XmlNode into a
' cteRetRecepcaoRequest. The private interface method sends them via CanalSefaz.Enviar with the
' action NS & "/cteRetRecepcao", and the returned node and the header come back through a
' cteRetRecepcaoResponse. Without arguments, the constructor takes endpoint and binding from
' WSConfiguracao.
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace wsCteRetRecepcao

    ''' <summary>
    ''' SOAP header of the CteRetRecepcao service: state code and layout version of the data sent.
    ''' </summary>
    <XmlType([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao")>
    Public Class cteCabecMsg
        ''' <summary>
        ''' Element order within the header is fixed: cUF, then versaoDados.
        ''' </summary>
        <XmlElement(Order:=0)> Public Property cUF As String
        <XmlElement(Order:=1)> Public Property versaoDados As String
    End Class

    ''' <summary>
    ''' Request: cteCabecMsg in the header and the SEFAZ document (cteDadosMsg) in the body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class cteRetRecepcaoRequest
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao")> Public cteCabecMsg As cteCabecMsg
        ''' <summary>
        ''' With IsWrapped False, the node becomes the SOAP body content directly.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao", Order:=0)> Public cteDadosMsg As XmlNode

        Public Sub New()
        End Sub

        Public Sub New(ByVal cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode)
            Me.cteCabecMsg = cteCabecMsg
            Me.cteDadosMsg = cteDadosMsg
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class cteRetRecepcaoResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao")> Public cteCabecMsg As cteCabecMsg
        ''' <summary>
        ''' Holds the reply body exactly as Enviar returned it.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao", Order:=0)> Public cteRetRecepcaoResult As XmlNode
    End Class

    ''' <summary>
    ''' Client of the CteRetRecepcao service (SOAP 1.2), sending through CanalSefaz. cteRetRecepcao(cabec, dados) sends
    ''' the document and returns the answer document, with the answer's header put back in cabec.
    ''' </summary>
    Public Class CteRetRecepcaoSoap12Client
        Inherits ClientBase(Of CteRetRecepcaoSoap12)
        Implements CteRetRecepcaoSoap12

        Private Const NS As String = "http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao"

        Public Sub New()
            Me.New(WSConfiguracao.Endereco("wsCteRetRecepcao", "CteRetRecepcao"))
        End Sub

        ''' <summary>
        ''' Chained from New() because Me.New has to be the first statement; this lets a single
        ''' address drive both the binding lookup and the endpoint.
        ''' </summary>
        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(WSConfiguracao.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Does not go through ClientBase's Channel; the client itself is passed to Enviar,
        ''' together with NS as the message namespace.
        ''' </summary>
        Private Function CteRetRecepcaoSoap12_cteRetRecepcao(ByVal request As cteRetRecepcaoRequest) As cteRetRecepcaoResponse Implements CteRetRecepcaoSoap12.cteRetRecepcao
            Dim cabecalho As cteCabecMsg = request.cteCabecMsg
            Dim resultado As XmlNode = CanalSefaz.Enviar(Me, NS & "/cteRetRecepcao", NS, cabecalho, request.cteDadosMsg)
            ' The response header is the same cabecalho variable, so nothing from the reply header
            ' is read in this method.
            Return New cteRetRecepcaoResponse With {.cteCabecMsg = cabecalho, .cteRetRecepcaoResult = resultado}
        End Function

        Public Function cteRetRecepcao(ByRef cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode) As XmlNode
            Dim retorno As cteRetRecepcaoResponse = CteRetRecepcaoSoap12_cteRetRecepcao(New cteRetRecepcaoRequest(cteCabecMsg, cteDadosMsg))
            ' Assigning back through ByRef gives the caller that header reference after the call.
            cteCabecMsg = retorno.cteCabecMsg
            Return retorno.cteRetRecepcaoResult
        End Function
    End Class

End Namespace
