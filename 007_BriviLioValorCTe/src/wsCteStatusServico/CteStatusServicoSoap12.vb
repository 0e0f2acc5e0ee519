' Defines the SOAP 1.2 contract a WCF client uses to ask the CT-e status service for its state:
' one operation sends a request wrapper and returns a response wrapper, both serialized with
' XmlSerializer.
Option Strict On
Option Explicit On


Namespace wsCteStatusServico
    
    ''' <summary>
    ''' Endpoint entries in the application configuration must name this contract by its
    ''' ConfigurationName value to bind to it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico", ConfigurationName:="wsCteStatusServico.CteStatusServicoSoap12")>  _
    Public Interface CteStatusServicoSoap12
        
        ''' <summary>
        ''' ReplyAction "*" leaves the reply's action unchecked. SupportFaults makes fault details
        ''' deserialize through XmlSerializer as well.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.portalfiscal.inf.br/cte/wsdl/CteStatusServico/cteStatusServicoCT", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cteStatusServicoCT(ByVal request As BriviLio.ValorCTe.wsCteStatusServico.cteStatusServicoCTRequest) As BriviLio.ValorCTe.wsCteStatusServico.cteStatusServicoCTResponse
    End Interface
    
End Namespace
