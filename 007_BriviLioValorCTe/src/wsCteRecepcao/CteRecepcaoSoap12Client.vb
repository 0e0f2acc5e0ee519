' Wraps the CteRecepcao operation: a caller passes a cteCabecMsg and an XmlNode to
' cteRecepcaoLote, which builds a cteRecepcaoLoteRequest and calls the interface implementation.
' That method hands the header, the body and the action NS & "/cteRecepcaoLote" to
' CanalSefaz.Enviar, then packs the returned node into a cteRecepcaoLoteResponse. Address and
' binding come from WSConfiguracao unless they are supplied.
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace wsCteRecepcao

    ''' <summary>
    ''' SOAP header of the CteRecepcao service: state code and layout version of the data sent.
    ''' </summary>
    <XmlType([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao")>
    Public Class cteCabecMsg
        ''' <summary>
        ''' Explicit Order keeps cUF before versaoDados when the header is serialized.
        ''' </summary>
        <XmlElement(Order:=0)> Public Property cUF As String
        <XmlElement(Order:=1)> Public Property versaoDados As String
    End Class

    ''' <summary>
    ''' Request: cteCabecMsg in the header and the SEFAZ document (cteDadosMsg) in the body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class cteRecepcaoLoteRequest
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao")> Public cteCabecMsg As cteCabecMsg
        ''' <summary>
        ''' IsWrapped False leaves this node as the body's direct content.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao", Order:=0)> Public cteDadosMsg As XmlNode

        ''' <summary>
        ''' Leaves header and body Nothing until they are assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode)
            Me.cteCabecMsg = cteCabecMsg
            Me.cteDadosMsg = cteDadosMsg
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class cteRecepcaoLoteResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao", Order:=0)> Public cteRecepcaoLoteResult As XmlNode
    End Class

    ''' <summary>
    ''' Client of the CteRecepcao service (SOAP 1.2), sending through CanalSefaz. cteRecepcaoLote(cabec, dados) sends
    ''' the document and returns the answer document, with the answer's header put back in cabec.
    ''' </summary>
    Public Class CteRecepcaoSoap12Client
        Inherits ClientBase(Of CteRecepcaoSoap12)
        Implements CteRecepcaoSoap12

        Private Const NS As String = "http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao"

        ''' <summary>
        ''' The two names select this service's entry in WSConfiguracao; the binding is then derived
        ''' from the returned address.
        ''' </summary>
        Public Sub New()
            Me.New(WSConfiguracao.Endereco("wsCteRecepcao", "CteRecepcao"))
        End Sub

        ''' <summary>
        ''' Needed because Me.New must come first in a constructor: the one address computed above
        ''' reaches both the binding lookup and ClientBase.
        ''' </summary>
        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(WSConfiguracao.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Private Function CteRecepcaoSoap12_cteRecepcaoLote(ByVal request As cteRecepcaoLoteRequest) As cteRecepcaoLoteResponse Implements CteRecepcaoSoap12.cteRecepcaoLote
            Dim cabecalho As cteCabecMsg = request.cteCabecMsg
            Dim resultado As XmlNode = CanalSefaz.Enviar(Me, NS & "/cteRecepcaoLote", NS, cabecalho, request.cteDadosMsg)
            ' No header is taken from the reply here: the response reuses cabecalho, the request's
            ' header variable after Enviar returns.
            Return New cteRecepcaoLoteResponse With {.cteCabecMsg = cabecalho, .cteRecepcaoLoteResult = resultado}
        End Function

        Public Function cteRecepcaoLote(ByRef cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode) As XmlNode
            Dim retorno As cteRecepcaoLoteResponse = CteRecepcaoSoap12_cteRecepcaoLote(New cteRecepcaoLoteRequest(cteCabecMsg, cteDadosMsg))
            ' The ByRef assignment hands that header object back to the caller's variable.
            cteCabecMsg = retorno.cteCabecMsg
            Return retorno.cteRecepcaoLoteResult
        End Function
    End Class

End Namespace
