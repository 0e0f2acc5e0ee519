' Message contracts for the NF-e protocol consult operation. Both messages are unwrapped, so the
' single body member is the nfeDadosMsg or nfeResultMsg element itself, in the service's wsdl
' namespace. The request stores what EnderecoWS.Corpo returns for the assigned node, so reading
' nfeDadosMsg gives the node that is serialized, which is not necessarily the one assigned.
Imports System.ServiceModel
Imports System.Xml

Namespace wsConsulta

    ''' <summary>
    ''' Contract of NFeConsultaProtocolo4: consSitNFe goes in nfeDadosMsg, retConsSitNFe comes back in
    ''' nfeResultMsg.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeConsultaProtocolo4", ConfigurationName:="wsConsulta.NFeConsultaProtocolo4Soap")>
    Public Interface NFeConsultaProtocolo4Soap
        ''' <summary>
        ''' ReplyAction "*" lets WCF accept the reply whatever Action it carries, and
        ''' XmlSerializerFormat makes XmlSerializer handle the XmlNode members and SOAP faults.
        ''' </summary>
        <OperationContract(Action:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeConsultaProtocolo4/nfeConsultaNF", ReplyAction:="*"), XmlSerializerFormat(SupportFaults:=True)>
        Function nfeConsultaNF(ByVal request As nfeConsultaNFRequest) As nfeConsultaNFResponse
    End Interface

    <MessageContract(IsWrapped:=False)>
    Public Class nfeConsultaNFRequest
        Private nfeDadosMsgField As XmlNode

        ''' <summary>
        ''' A whole XmlDocument is kept as its root element (see EnderecoWS.Corpo).
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeConsultaProtocolo4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeConsultaProtocolo4")>
        Public Property nfeDadosMsg As XmlNode
            Get
                Return nfeDadosMsgField
            End Get
            Set(value As XmlNode)
                ' Storing the Corpo result instead of value keeps getter and wire content
                ' identical.
                nfeDadosMsgField = EnderecoWS.Corpo(value)
            End Set
        End Property
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class nfeConsultaNFResponse
        <MessageBodyMember([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeConsultaProtocolo4", Order:=0), System.Xml.Serialization.XmlElement([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NFeConsultaProtocolo4")>
        Public nfeResultMsg As XmlNode
    End Class
End Namespace
