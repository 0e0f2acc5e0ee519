' Provides a WCF client for the taxpayer registration query service, plus the SOAP header type
' that the service exchanges. nfeCabecMsg carries the state code and data version as ordered XML
' elements, and every property setter raises PropertyChanged. CadConsultaCadastro2Soap12Client is
' built on ClientBase and chooses its endpoint from configuration or from an explicit binding and
' address. Its public consultaCadastro2 wraps the header and XML payload into a request and sends
' it through the explicit contract implementation. It then writes the response header back into
' the caller's variable and returns the result node.
Option Strict On
Option Explicit On


Namespace wsConsultaCadastro
    
    ''' <summary>
    ''' The header class is bound to the schema namespace in its XmlType attribute and serialized by
    ''' XmlSerializer. It is marked Serializable, so it can also be copied by binary serialization.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2102.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")>  _
    Public Class nfeCabecMsg
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private cUFField As String
        
        Private versaoDadosField As String
        
        ''' <summary>
        ''' Holds attributes on the header element that match no declared property, so they survive
        ''' a read and a write instead of being dropped.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        ''' <summary>
        ''' Order fixes element sequence in the XML: cUF is written before versaoDados whatever
        ''' order the properties are assigned in.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property cUF() As String
            Get
                Return Me.cUFField
            End Get
            Set
                Me.cUFField = value
                Me.RaisePropertyChanged("cUF")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property versaoDados() As String
            Get
                Return Me.versaoDadosField
            End Get
            Set
                Me.versaoDadosField = value
                Me.RaisePropertyChanged("versaoDados")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
                Me.RaisePropertyChanged("AnyAttr")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each setter calls this even when the new value equals the old one, so listeners see
        ''' every assignment.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class CadConsultaCadastro2Soap12Client
        Inherits System.ServiceModel.ClientBase(Of BriviLio.ValorNFe.wsConsultaCadastro.CadConsultaCadastro2Soap12)
        Implements BriviLio.ValorNFe.wsConsultaCadastro.CadConsultaCadastro2Soap12
        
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
        
        ''' <summary>
        ''' This is the explicit contract member that forwards the wrapped request to the channel.
        ''' The public overload below calls it through an interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function consultaCadastro2(ByVal request As BriviLio.ValorNFe.wsConsultaCadastro.consultaCadastro2Request) As BriviLio.ValorNFe.wsConsultaCadastro.consultaCadastro2Response Implements BriviLio.ValorNFe.wsConsultaCadastro.CadConsultaCadastro2Soap12.consultaCadastro2
            Return MyBase.Channel.consultaCadastro2(request)
        End Function
        
        ''' <summary>
        ''' nfeCabecMsg is ByRef because the method replaces the caller's header object with the one
        ''' returned by the service.
        ''' </summary>
        Public Function consultaCadastro2(ByRef nfeCabecMsg As BriviLio.ValorNFe.wsConsultaCadastro.nfeCabecMsg, ByVal nfeDadosMsg As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim inValue As BriviLio.ValorNFe.wsConsultaCadastro.consultaCadastro2Request = New BriviLio.ValorNFe.wsConsultaCadastro.consultaCadastro2Request()
            inValue.nfeCabecMsg = nfeCabecMsg
            inValue.nfeDadosMsg = nfeDadosMsg
            Dim retVal As BriviLio.ValorNFe.wsConsultaCadastro.consultaCadastro2Response = CType(Me,BriviLio.ValorNFe.wsConsultaCadastro.CadConsultaCadastro2Soap12).consultaCadastro2(inValue)
            ' After this assignment the caller's variable refers to the response header, not the
            ' object it passed in.
            nfeCabecMsg = retVal.nfeCabecMsg
            Return retVal.consultaCadastro2Result
        End Function
    End Class
End Namespace
