' Provides a WCF client for the NF-e protocol consultation SOAP service, built on ClientBase over
' the NFeConsultaProtocolo4Soap contract. Each constructor picks an endpoint, either from
' configuration by name or from an explicit binding and address. A call goes from the public
' nfeConsultaNF, which wraps the XML payload in a request object, through the explicit interface
' implementation to the channel. The response is then unwrapped to its result node. Unlike the
' other service clients here, this one sends no nfeCabecMsg header.
Option Strict On
Option Explicit On


Namespace wsConsulta
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class NFeConsultaProtocolo4SoapClient
        Inherits System.ServiceModel.ClientBase(Of BriviLio.ValorNFe.wsConsulta.NFeConsultaProtocolo4Soap)
        Implements BriviLio.ValorNFe.wsConsulta.NFeConsultaProtocolo4Soap
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function wsConsulta_NFeConsultaProtocolo4Soap_nfeConsultaNF(ByVal request As BriviLio.ValorNFe.wsConsulta.nfeConsultaNFRequest) As BriviLio.ValorNFe.wsConsulta.nfeConsultaNFResponse Implements BriviLio.ValorNFe.wsConsulta.NFeConsultaProtocolo4Soap.nfeConsultaNF
            Return MyBase.Channel.nfeConsultaNF(request)
        End Function
        
        Public Function nfeConsultaNF(ByVal nfeDadosMsg As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim inValue As BriviLio.ValorNFe.wsConsulta.nfeConsultaNFRequest = New BriviLio.ValorNFe.wsConsulta.nfeConsultaNFRequest()
            inValue.nfeDadosMsg = nfeDadosMsg
            ' Casting Me to the contract interface is what routes the call to the explicit
            ' implementation above rather than back into this overload.
            Dim retVal As BriviLio.ValorNFe.wsConsulta.nfeConsultaNFResponse = CType(Me,BriviLio.ValorNFe.wsConsulta.NFeConsultaProtocolo4Soap).nfeConsultaNF(inValue)
            Return retVal.nfeResultMsg
        End Function
    End Class
End Namespace
