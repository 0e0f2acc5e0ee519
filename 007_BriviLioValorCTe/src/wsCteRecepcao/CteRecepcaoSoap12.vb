' Declares the WCF contract a client channel uses to send a CteRecepcao lote request and wait for
' its response.
Option Strict On
Option Explicit On


Namespace wsCteRecepcao
    
    ''' <summary>
    ''' The endpoint configuration must name this ConfigurationName for the channel to resolve its
    ''' binding.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao", ConfigurationName:="wsCteRecepcao.CteRecepcaoSoap12")>  _
    Public Interface CteRecepcaoSoap12
        
        ''' <summary>
        ''' The whole request object is one message. XmlSerializer handles it, the response and any
        ''' faults.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.portalfiscal.inf.br/cte/wsdl/CteRecepcao/cteRecepcaoLote", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cteRecepcaoLote(ByVal request As BriviLio.ValorCTe.wsCteRecepcao.cteRecepcaoLoteRequest) As BriviLio.ValorCTe.wsCteRecepcao.cteRecepcaoLoteResponse
    End Interface
    
End Namespace
