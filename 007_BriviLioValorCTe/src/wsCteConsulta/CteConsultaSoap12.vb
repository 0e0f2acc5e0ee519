' Declares the WCF contract of the CteConsulta operation, which takes and returns message-contract
' classes whose body is a raw XmlNode.
Option Strict On
Option Explicit On


Namespace wsCteConsulta
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta", ConfigurationName:="wsCteConsulta.CteConsultaSoap12")>  _
    Public Interface CteConsultaSoap12
        
        ''' <summary>
        ''' ReplyAction "*" accepts any reply action, and XmlSerializerFormat routes the messages
        ''' through XmlSerializer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.portalfiscal.inf.br/cte/wsdl/CteConsulta/cteConsultaCT", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cteConsultaCT(ByVal request As BriviLio.ValorCTe.wsCteConsulta.cteConsultaCTRequest) As BriviLio.ValorCTe.wsCteConsulta.cteConsultaCTResponse
    End Interface
    
End Namespace
