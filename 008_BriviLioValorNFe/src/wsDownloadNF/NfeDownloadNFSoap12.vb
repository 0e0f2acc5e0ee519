' Message contracts for the nfeDownloadNF operation of NfeDownloadNF. The body is unwrapped, so
' nfeDadosMsg and nfeDownloadNFResult are the body elements directly, and nfeCabecMsg is carried
' as a SOAP header in both directions. Assigning nfeDadosMsg stores the node that EnderecoWS.Corpo
' returns, so a whole XmlDocument or its root can be given. The reply element is what
' XML.TRetDownloadNFe maps.
Imports System.ServiceModel
Imports System.Xml

Namespace wsDownloadNF

    ''' <summary>
    ''' Contract of NfeDownloadNF: the header nfeCabecMsg travels both ways, the document goes in nfeDadosMsg
    ''' and the reply comes back in nfeDownloadNFResult.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF", ConfigurationName:="wsDownloadNF.NfeDownloadNFSoap12")>
    Public Interface NfeDownloadNFSoap12
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF/nfeDownloadNF", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeDownloadNF(ByVal request As nfeDownloadNFRequest) As nfeDownloadNFResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeDownloadNFRequest
        Private nfeDadosMsgField As XmlNode

        ''' <summary>
        ''' Sent as a SOAP header in the wsdl namespace, separate from the document in the body.
        ''' </summary>
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF")>
        Public nfeCabecMsg As nfeCabecMsg

        ''' <summary>
        ''' A whole XmlDocument is kept as its root element (see EnderecoWS.Corpo).
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF")>
        Public Property nfeDadosMsg As XmlNode
            Get
                Return nfeDadosMsgField
            End Get
            Set(value As XmlNode)
                ' The getter returns the Corpo result, which is the node that is serialized.
                nfeDadosMsgField = EnderecoWS.Corpo(value)
            End Set
        End Property
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeDownloadNFResponse
        <MessageHeader([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF")>
        Public nfeCabecMsg As nfeCabecMsg

        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF")>
        Public nfeDownloadNFResult As XmlNode
    End Class
End Namespace
