Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace wsCteConsulta

    ''' <summary>
    ''' SOAP header of the CteConsulta service: state code and layout version of the data sent.
    ''' </summary>
    <XmlType([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta")>
    Public Class cteCabecMsg
        <XmlElement(Order:=0)> Public Property cUF As String
        <XmlElement(Order:=1)> Public Property versaoDados As String
    End Class

    ''' <summary>
    ''' Request: cteCabecMsg in the header and the SEFAZ document (cteDadosMsg) in the body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class cteConsultaCTRequest
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta", Order:=0)> Public cteDadosMsg As XmlNode

        Public Sub New()
        End Sub

        Public Sub New(ByVal cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode)
            Me.cteCabecMsg = cteCabecMsg
            Me.cteDadosMsg = cteDadosMsg
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class cteConsultaCTResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta", Order:=0)> Public cteConsultaCTResult As XmlNode
    End Class

    ''' <summary>
    ''' Client of the CteConsulta service (SOAP 1.2), sending through CanalSefaz. cteConsultaCT(cabec, dados) sends
    ''' the document and returns the answer document, with the answer's header put back in cabec.
    ''' </summary>
    Public Class CteConsultaSoap12Client
        Inherits ClientBase(Of CteConsultaSoap12)
        Implements CteConsultaSoap12

        Private Const NS As String = "http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta"

        Public Sub New()
            Me.New(WSConfiguracao.Endereco("wsCteConsulta", "CteConsulta"))
        End Sub

        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(WSConfiguracao.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Private Function CteConsultaSoap12_cteConsultaCT(ByVal request As cteConsultaCTRequest) As cteConsultaCTResponse Implements CteConsultaSoap12.cteConsultaCT
            Dim cabecalho As cteCabecMsg = request.cteCabecMsg
            Dim resultado As XmlNode = CanalSefaz.Enviar(Me, NS & "/cteConsultaCT", NS, cabecalho, request.cteDadosMsg)
            Return New cteConsultaCTResponse With {.cteCabecMsg = cabecalho, .cteConsultaCTResult = resultado}
        End Function

        Public Function cteConsultaCT(ByRef cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode) As XmlNode
            Dim retorno As cteConsultaCTResponse = CteConsultaSoap12_cteConsultaCT(New cteConsultaCTRequest(cteCabecMsg, cteDadosMsg))
            cteCabecMsg = retorno.cteCabecMsg
            Return retorno.cteConsultaCTResult
        End Function
    End Class

End Namespace
