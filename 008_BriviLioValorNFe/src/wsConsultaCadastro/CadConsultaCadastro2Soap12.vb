' Message contracts for the consultaCadastro2 operation of CadConsultaCadastro2. The body is
' unwrapped, so nfeDadosMsg and consultaCadastro2Result are the body elements themselves, while
' nfeCabecMsg travels outside the body as a SOAP header on both the request and the response. The
' request setter passes the document through EnderecoWS.Corpo and keeps that result, and the reply
' document is read from consultaCadastro2Result.
Imports System.ServiceModel
Imports System.Xml

Namespace wsConsultaCadastro

    ''' <summary>
    ''' Contract of CadConsultaCadastro2: the header nfeCabecMsg travels both ways, the document goes in nfeDadosMsg
    ''' and the reply comes back in consultaCadastro2Result.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2", ConfigurationName:="wsConsultaCadastro.CadConsultaCadastro2Soap12")>
    Public Interface CadConsultaCadastro2Soap12
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2/consultaCadastro2", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function consultaCadastro2(ByVal request As consultaCadastro2Request) As consultaCadastro2Response
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class consultaCadastro2Request
        Private nfeDadosMsgField As XmlNode

        ''' <summary>
        ''' The header is a typed nfeCabecMsg serialized into the SOAP header in the wsdl namespace,
        ''' apart from the body document.
        ''' </summary>
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")>
        Public nfeCabecMsg As nfeCabecMsg

        ''' <summary>
        ''' A whole XmlDocument is kept as its root element (see EnderecoWS.Corpo).
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")>
        Public Property nfeDadosMsg As XmlNode
            Get
                Return nfeDadosMsgField
            End Get
            Set(value As XmlNode)
                ' Keeping the Corpo result rather than value means the getter returns exactly what
                ' goes into the body.
                nfeDadosMsgField = EnderecoWS.Corpo(value)
            End Set
        End Property
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class consultaCadastro2Response
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")>
        Public nfeCabecMsg As nfeCabecMsg

        ''' <summary>
        ''' ReplyAction "*" on the operation accepts this reply whatever Action header it carries.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")>
        Public consultaCadastro2Result As XmlNode
    End Class
End Namespace
