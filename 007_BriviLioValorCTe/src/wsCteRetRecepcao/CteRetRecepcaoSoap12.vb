' Declares the WCF contract for calling cteRetRecepcao with one request message and receiving its
' response synchronously.
Option Strict On
Option Explicit On


Namespace wsCteRetRecepcao
    
    ''' <summary>
    ''' The client endpoint configuration must reference this exact ConfigurationName.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao", ConfigurationName:="wsCteRetRecepcao.CteRetRecepcaoSoap12")>  _
    Public Interface CteRetRecepcaoSoap12
        
        ''' <summary>
        ''' XmlSerializerFormat with SupportFaults serializes the request, the response and faults
        ''' through XmlSerializer. ReplyAction "*" matches any reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.portalfiscal.inf.br/cte/wsdl/CteRetRecepcao/cteRetRecepcao", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cteRetRecepcao(ByVal request As BriviLio.ValorCTe.wsCteRetRecepcao.cteRetRecepcaoRequest) As BriviLio.ValorCTe.wsCteRetRecepcao.cteRetRecepcaoResponse
    End Interface
    
End Namespace
