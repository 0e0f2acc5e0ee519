' Client for the CteRecepcaoEvento operation, whose body is an arbitrary XmlNode.
' cteRecepcaoEvento builds the request message and goes through the interface implementation,
' which forwards header, body, the action NS & "/cteRecepcaoEvento" and NS to CanalSefaz.Enviar.
' The node it returns becomes the response body, and the request header is reused as the response
' header. WSConfiguracao supplies endpoint and binding unless the two-argument constructor is
' used.
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace wsCteRecepcaoEvento

    ''' <summary>
    ''' SOAP header of the CteRecepcaoEvento service: state code and layout version of the data sent.
    ''' </summary>
    <XmlType([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento")>
    Public Class cteCabecMsg
        ''' <summary>
        ''' Order fixes cUF as the first header child and versaoDados as the second.
        ''' </summary>
        <XmlElement(Order:=0)> Public Property cUF As String
        <XmlElement(Order:=1)> Public Property versaoDados As String
    End Class

    ''' <summary>
    ''' Request: cteCabecMsg in the header and the SEFAZ document (cteDadosMsg) in the body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class cteRecepcaoEventoRequest
        ''' <summary>
        ''' Sent as a SOAP header in the CteRecepcaoEvento namespace rather than in the body.
        ''' </summary>
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento", Order:=0)> Public cteDadosMsg As XmlNode

        Public Sub New()
        End Sub

        Public Sub New(ByVal cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode)
            Me.cteCabecMsg = cteCabecMsg
            Me.cteDadosMsg = cteDadosMsg
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class cteRecepcaoEventoResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento", Order:=0)> Public cteRecepcaoEventoResult As XmlNode
    End Class

    ''' <summary>
    ''' Client of the CteRecepcaoEvento service (SOAP 1.2), sending through CanalSefaz. cteRecepcaoEvento(cabec, dados) sends
    ''' the document and returns the answer document, with the answer's header put back in cabec.
    ''' </summary>
    Public Class CteRecepcaoEventoSoap12Client
        Inherits ClientBase(Of CteRecepcaoEventoSoap12)
        Implements CteRecepcaoEventoSoap12

        Private Const NS As String = "http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento"

        Public Sub New()
            Me.New(WSConfiguracao.Endereco("wsCteRecepcaoEvento", "CteRecepcaoEvento"))
        End Sub

        ''' <summary>
        ''' This private constructor exists so the address from New() is computed once and used for
        ''' both binding and endpoint, since Me.New must be a constructor's first statement.
        ''' </summary>
        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(WSConfiguracao.Binding(remoteAddress), remoteAddress)
        End Sub

        ''' <summary>
        ''' Uses the caller's binding and address as given, with no WSConfiguracao lookup.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Implements the interface method privately: callers of the class use cteRecepcaoEvento,
        ''' while calls made through CteRecepcaoEventoSoap12 land here.
        ''' </summary>
        Private Function CteRecepcaoEventoSoap12_cteRecepcaoEvento(ByVal request As cteRecepcaoEventoRequest) As cteRecepcaoEventoResponse Implements CteRecepcaoEventoSoap12.cteRecepcaoEvento
            Dim cabecalho As cteCabecMsg = request.cteCabecMsg
            Dim resultado As XmlNode = CanalSefaz.Enviar(Me, NS & "/cteRecepcaoEvento", NS, cabecalho, request.cteDadosMsg)
            Return New cteRecepcaoEventoResponse With {.cteCabecMsg = cabecalho, .cteRecepcaoEventoResult = resultado}
        End Function

        Public Function cteRecepcaoEvento(ByRef cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode) As XmlNode
            Dim retorno As cteRecepcaoEventoResponse = CteRecepcaoEventoSoap12_cteRecepcaoEvento(New cteRecepcaoEventoRequest(cteCabecMsg, cteDadosMsg))
            ' Copies the response header back through ByRef; it is the request's cabecalho
            ' variable after Enviar, not a header parsed from the reply in this method.
            cteCabecMsg = retorno.cteCabecMsg
            Return retorno.cteRecepcaoEventoResult
        End Function
    End Class

End Namespace
