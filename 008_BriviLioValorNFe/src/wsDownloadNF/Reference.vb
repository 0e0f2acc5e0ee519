' Provides a WCF client for the NF-e download service and its nfeCabecMsg SOAP header. The header
' class serializes cUF and versaoDados in a fixed element order, keeps any extra attributes and
' raises PropertyChanged from each setter. NfeDownloadNFSoap12Client is built on ClientBase over
' the NfeDownloadNFSoap12 contract. Its public nfeDownloadNF packs the header and XML payload into
' a request and calls the explicit contract implementation, which passes it to the channel. It
' then returns the result node and hands the response header back through the ByRef parameter.
Option Strict On
Option Explicit On


Namespace wsDownloadNF
    
    ''' <summary>
    ''' This header type shares its members with the registration query's nfeCabecMsg, but its
    ''' XmlType namespace differs, so the two classes are not interchangeable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2556.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeDownloadNF")>  _
    Public Class nfeCabecMsg
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private cUFField As String
        
        Private versaoDadosField As String
        
        ''' <summary>
        ''' Extra attributes on the header element that match no declared property are kept here, so
        ''' they are written back out unchanged.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        ''' <summary>
        ''' Order 0 places cUF first in the header element, ahead of versaoDados at order 1.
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
        ''' PropertyChanged is raised on every set, including assignments of an unchanged value and
        ''' of Nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class NfeDownloadNFSoap12Client
        Inherits System.ServiceModel.ClientBase(Of BriviLio.ValorNFe.wsDownloadNF.NfeDownloadNFSoap12)
        Implements BriviLio.ValorNFe.wsDownloadNF.NfeDownloadNFSoap12
        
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
        Function nfeDownloadNF(ByVal request As BriviLio.ValorNFe.wsDownloadNF.nfeDownloadNFRequest) As BriviLio.ValorNFe.wsDownloadNF.nfeDownloadNFResponse Implements BriviLio.ValorNFe.wsDownloadNF.NfeDownloadNFSoap12.nfeDownloadNF
            Return MyBase.Channel.nfeDownloadNF(request)
        End Function
        
        ''' <summary>
        ''' The header goes in with the request and comes back replaced by the response header, so a
        ''' caller reusing it for a later call sends what the service returned.
        ''' </summary>
        Public Function nfeDownloadNF(ByRef nfeCabecMsg As BriviLio.ValorNFe.wsDownloadNF.nfeCabecMsg, ByVal nfeDadosMsg As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim inValue As BriviLio.ValorNFe.wsDownloadNF.nfeDownloadNFRequest = New BriviLio.ValorNFe.wsDownloadNF.nfeDownloadNFRequest()
            inValue.nfeCabecMsg = nfeCabecMsg
            inValue.nfeDadosMsg = nfeDadosMsg
            ' The cast to the contract interface sends the call through the explicit nfeDownloadNF
            ' implementation and on to the channel.
            Dim retVal As BriviLio.ValorNFe.wsDownloadNF.nfeDownloadNFResponse = CType(Me,BriviLio.ValorNFe.wsDownloadNF.NfeDownloadNFSoap12).nfeDownloadNF(inValue)
            nfeCabecMsg = retVal.nfeCabecMsg
            Return retVal.nfeDownloadNFResult
        End Function
    End Class
End Namespace
