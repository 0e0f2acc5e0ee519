' Defines the WCF contract through which a client channel makes one synchronous request/response
' call to the CteInutilizacao service.
Option Strict On
Option Explicit On


Namespace wsCteInutilizacao
    
    ''' <summary>
    ''' ConfigurationName must equal the contract value in the client endpoint configuration, or no
    ''' endpoint is found.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao", ConfigurationName:="wsCteInutilizacao.CteInutilizacaoSoap12")>  _
    Public Interface CteInutilizacaoSoap12
        
        ''' <summary>
        ''' ReplyAction "*" accepts any reply action. SupportFaults sends faults, as well as bodies,
        ''' through XmlSerializer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.portalfiscal.inf.br/cte/wsdl/CteInutilizacao/cteInutilizacaoCT", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function cteInutilizacaoCT(ByVal request As BriviLio.ValorCTe.wsCteInutilizacao.cteInutilizacaoCTRequest) As BriviLio.ValorCTe.wsCteInutilizacao.cteInutilizacaoCTResponse
    End Interface
    
End Namespace
