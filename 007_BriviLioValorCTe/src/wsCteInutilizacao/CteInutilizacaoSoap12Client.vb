' Sends an XML document to the CteInutilizacao operation and hands back the reply body. The public
' cteInutilizacaoCT wraps header and document in a request message. The private interface method
' passes both to CanalSefaz.Enviar along with this operation's action and namespace, and the
' response message carries the reply node and header back out. The parameterless constructor looks
' up address and binding through WSConfiguracao, while the two-argument one takes them as given.
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace wsCteInutilizacao

    ''' <summary>
    ''' SOAP header of the CteInutilizacao service: state code and layout version of the data sent.
    ''' </summary>
    <XmlType([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao")>
    Public Class cteCabecMsg
        ''' <summary>
        ''' Order pins cUF ahead of versaoDados in the serialized header.
        ''' </summary>
        <XmlElement(Order:=0)> Public Property cUF As String
        <XmlElement(Order:=1)> Public Property versaoDados As String
    End Class

    ''' <summary>
    ''' Request: cteCabecMsg in the header and the SEFAZ document (cteDadosMsg) in the body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class cteInutilizacaoCTRequest
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao")> Public cteCabecMsg As cteCabecMsg
        ''' <summary>
        ''' Not wrapped, so this node sits directly in the SOAP body with no operation element
        ''' around it.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao", Order:=0)> Public cteDadosMsg As XmlNode

        Public Sub New()
        End Sub

        Public Sub New(ByVal cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode)
            Me.cteCabecMsg = cteCabecMsg
            Me.cteDadosMsg = cteDadosMsg
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class cteInutilizacaoCTResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao")> Public cteCabecMsg As cteCabecMsg
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao", Order:=0)> Public cteInutilizacaoCTResult As XmlNode
    End Class

    ''' <summary>
    ''' Client of the CteInutilizacao service (SOAP 1.2), sending through CanalSefaz. cteInutilizacaoCT(cabec, dados) sends
    ''' the document and returns the answer document, with the answer's header put back in cabec.
    ''' </summary>
    Public Class CteInutilizacaoSoap12Client
        Inherits ClientBase(Of CteInutilizacaoSoap12)
        Implements CteInutilizacaoSoap12

        Private Const NS As String = "http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao"

        Public Sub New()
            Me.New(WSConfiguracao.Endereco("wsCteInutilizacao", "CteInutilizacao"))
        End Sub

        ''' <summary>
        ''' VB allows Me.New only as a constructor's first statement, so this private constructor is
        ''' how one looked-up address feeds both WSConfiguracao.Binding and the base constructor.
        ''' </summary>
        Private Sub New(ByVal remoteAddress As EndpointAddress)
            MyBase.New(WSConfiguracao.Binding(remoteAddress), remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Private Function CteInutilizacaoSoap12_cteInutilizacaoCT(ByVal request As cteInutilizacaoCTRequest) As cteInutilizacaoCTResponse Implements CteInutilizacaoSoap12.cteInutilizacaoCT
            Dim cabecalho As cteCabecMsg = request.cteCabecMsg
            ' The SOAP action is NS plus "/cteInutilizacaoCT"; the client itself, not ClientBase's
            ' Channel, is given to Enviar.
            Dim resultado As XmlNode = CanalSefaz.Enviar(Me, NS & "/cteInutilizacaoCT", NS, cabecalho, request.cteDadosMsg)
            Return New cteInutilizacaoCTResponse With {.cteCabecMsg = cabecalho, .cteInutilizacaoCTResult = resultado}
        End Function

        Public Function cteInutilizacaoCT(ByRef cteCabecMsg As cteCabecMsg, ByVal cteDadosMsg As XmlNode) As XmlNode
            Dim retorno As cteInutilizacaoCTResponse = CteInutilizacaoSoap12_cteInutilizacaoCT(New cteInutilizacaoCTRequest(cteCabecMsg, cteDadosMsg))
            ' Writes back the header that the response took from cabecalho; this method reads no
            ' header from the reply itself.
            cteCabecMsg = retorno.cteCabecMsg
            Return retorno.cteInutilizacaoCTResult
        End Function
    End Class

End Namespace
