' Gives clients the WCF contract for posting a cteRecepcaoEvento request and blocking until the
' typed response returns.
Option Strict On
Option Explicit On


Namespace wsCteRecepcaoEvento
    
    ''' <summary>
    ''' ConfigurationName is the key the client endpoint configuration must use for this contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento", ConfigurationName:="wsCteRecepcaoEvento.CteRecepcaoEventoSoap12")>  _
    Public Interface CteRecepcaoEventoSoap12
        
        ''' <summary>
        ''' The Action value is sent as the SOAP action. ReplyAction "*" accepts any reply, and
        ''' XmlSerializer serializes the messages and faults.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcaoEvento/cteRecepcaoEvento", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cteRecepcaoEvento(ByVal request As BriviLio.ValorCTe.wsCteRecepcaoEvento.cteRecepcaoEventoRequest) As BriviLio.ValorCTe.wsCteRecepcaoEvento.cteRecepcaoEventoResponse
    End Interface
    
End Namespace
