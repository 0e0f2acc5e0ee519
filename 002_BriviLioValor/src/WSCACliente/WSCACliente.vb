' Client-side WCF proxy types for a file-sending service. ErroArquivo is a data contract that
' carries a text and an integer per error entry, and MensagemRetorno is a wrapped message contract
' that bundles a numeric code, a message text and an array of those errors. WSCAClienteClient
' derives from ClientBase and implements IWSCACliente by forwarding every operation to
' MyBase.Channel. Each stream operation also has a convenience overload that builds a
' RemoteFileInfo from loose arguments, calls the request form through the interface, and unpacks
' the reply into a return value and ByRef outputs. The only state is what ClientBase holds.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace WSCACliente
''' <summary>
''' The DataContract Name and Namespace fix the wire element name independent of the class name.
''' IExtensibleDataObject lets elements this class does not know survive a deserialize and
''' re-serialize round trip. INotifyPropertyChanged lets bound UI react when the setters change a
''' value.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ErroArquivo", [Namespace]:="http://schemas.datacontract.org/2004/07/WSCACliente"),  _
 System.SerializableAttribute()>  _
Public Class ErroArquivo
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' This field is excluded from formatter serialization under the Serializable attribute. The
    ''' DataContractSerializer still fills and reads it through the ExtensionData property.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets formatter-serialized data that lacks this field still deserialize,
    ''' leaving it Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ErroField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LinhaField As Integer
    
    ''' <summary>
    ''' The property is hidden from property grids. The serializer parks unrecognized elements here
    ''' so they are written back out on the next serialization.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Erro() As String
        Get
            Return Me.ErroField
        End Get
        Set
            ' This is a reference comparison, not a text comparison. Assigning a different string
            ' instance with the same text still counts as a change and raises the event. Assigning
            ' the same instance, or Nothing over Nothing, raises nothing.
            If (Object.ReferenceEquals(Me.ErroField, value) <> true) Then
                Me.ErroField = value
                Me.RaisePropertyChanged("Erro")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Linha() As Integer
        Get
            Return Me.LinhaField
        End Get
        Set
            ' This is a value comparison. Setting Linha to 5 when it already holds 5 raises
            ' nothing, while changing 5 to 6 raises PropertyChanged with "Linha".
            If (Me.LinhaField.Equals(value) <> true) Then
                Me.LinhaField = value
                Me.RaisePropertyChanged("Linha")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Only the Erro and Linha setters raise this event, and only when the stored value actually
    ''' changes.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so no null check is needed. The method
    ''' is Protected, so subclasses can raise the event for their own properties.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' IsWrapped makes the SOAP body a single MensagemRetorno element in the tempuri namespace. The
''' Order values on the members fix the child sequence as Codigo, Mensagem, XMLErros.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="MensagemRetorno", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class MensagemRetorno
    
    ''' <summary>
    ''' Codigo is the body member at position 0. It becomes the return value of the unpacking
    ''' overloads in WSCAClienteClient.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
    Public Codigo As Integer
    
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
    Public Mensagem As String
    
    ''' <summary>
    ''' Errors travel as the third body element, an array of ErroArquivo data contracts.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
    Public XMLErros() As BriviLio.Valor.WSCACliente.ErroArquivo
    
    ''' <summary>
    ''' This constructor leaves the defaults in place: Codigo 0, and Mensagem and XMLErros Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Each field simply takes the argument, so the array is shared with the caller rather than
    ''' cloned.
    ''' </summary>
    Public Sub New(ByVal Codigo As Integer, ByVal Mensagem As String, ByVal XMLErros() As BriviLio.Valor.WSCACliente.ErroArquivo)
        MyBase.New
        Me.Codigo = Codigo
        Me.Mensagem = Mensagem
        Me.XMLErros = XMLErros
    End Sub
End Class

''' <summary>
''' ClientBase owns the channel, and each interface method here is a one-line pass-through to
''' MyBase.Channel. The extra overloads only reshape the arguments and the results.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class WSCAClienteClient
    Inherits System.ServiceModel.ClientBase(Of BriviLio.Valor.WSCACliente.IWSCACliente)
    Implements BriviLio.Valor.WSCACliente.IWSCACliente
    
    ''' <summary>
    ''' With no arguments, ClientBase takes the endpoint from configuration. The overloads below
    ''' choose a named client endpoint, override its address, or supply binding and address without
    ''' any configuration.
    ''' </summary>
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
    ''' EditorBrowsable Advanced hides this request-object form from IntelliSense by default,
    ''' steering callers to the loose-argument overload below.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Function WSEnviaArquivoCliente(ByVal request As BriviLio.Valor.WSCACliente.RemoteFileInfo) As BriviLio.Valor.WSCACliente.Mensagem Implements BriviLio.Valor.WSCACliente.IWSCACliente.WSEnviaArquivoCliente
        Return MyBase.Channel.WSEnviaArquivoCliente(request)
    End Function
    
    ''' <summary>
    ''' This overload fills a new RemoteFileInfo, sends it, and returns only the reply's Msg. The
    ''' stream is not closed here, so the caller still owns it and must dispose it after the call
    ''' returns.
    ''' </summary>
    Public Function WSEnviaArquivoCliente(ByVal Estabelecimento As String, ByVal FileName As String, ByVal Length As Long, ByVal Senha As String, ByVal FileByteStream As System.IO.Stream) As String
        Dim inValue As BriviLio.Valor.WSCACliente.RemoteFileInfo = New BriviLio.Valor.WSCACliente.RemoteFileInfo()
        inValue.Estabelecimento = Estabelecimento
        inValue.FileName = FileName
        inValue.Length = Length
        inValue.Senha = Senha
        inValue.FileByteStream = FileByteStream
        ' The interface cast routes the call to the single-argument implementation above, which
        ' forwards it to the channel.
        Dim retVal As BriviLio.Valor.WSCACliente.Mensagem = CType(Me,BriviLio.Valor.WSCACliente.IWSCACliente).WSEnviaArquivoCliente(inValue)
        Return retVal.Msg
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Function WSEnviaArquivoClienteAsync(ByVal request As BriviLio.Valor.WSCACliente.RemoteFileInfo) As System.Threading.Tasks.Task(Of BriviLio.Valor.WSCACliente.Mensagem) Implements BriviLio.Valor.WSCACliente.IWSCACliente.WSEnviaArquivoClienteAsync
        Return MyBase.Channel.WSEnviaArquivoClienteAsync(request)
    End Function
    
    ''' <summary>
    ''' Unlike the synchronous overload, this one returns the whole Mensagem task rather than just
    ''' Msg. Because the request holds only a reference to FileByteStream, the caller must keep the
    ''' stream open until the task completes.
    ''' </summary>
    Public Function WSEnviaArquivoClienteAsync(ByVal Estabelecimento As String, ByVal FileName As String, ByVal Length As Long, ByVal Senha As String, ByVal FileByteStream As System.IO.Stream) As System.Threading.Tasks.Task(Of BriviLio.Valor.WSCACliente.Mensagem)
        Dim inValue As BriviLio.Valor.WSCACliente.RemoteFileInfo = New BriviLio.Valor.WSCACliente.RemoteFileInfo()
        inValue.Estabelecimento = Estabelecimento
        inValue.FileName = FileName
        inValue.Length = Length
        inValue.Senha = Senha
        inValue.FileByteStream = FileByteStream
        Return CType(Me,BriviLio.Valor.WSCACliente.IWSCACliente).WSEnviaArquivoClienteAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Function WSEnviaArquivoVendaCliente(ByVal request As BriviLio.Valor.WSCACliente.RemoteFileInfo) As BriviLio.Valor.WSCACliente.MensagemRetorno Implements BriviLio.Valor.WSCACliente.IWSCACliente.WSEnviaArquivoVendaCliente
        Return MyBase.Channel.WSEnviaArquivoVendaCliente(request)
    End Function
    
    ''' <summary>
    ''' This overload unpacks MensagemRetorno into ByRef outputs. For example, a reply with Codigo
    ''' 3, Mensagem "x" and two errors returns 3, sets Mensagem to "x", and sets XMLErros to that
    ''' same two-element array.
    ''' </summary>
    Public Function WSEnviaArquivoVendaCliente(ByVal Estabelecimento As String, ByVal FileName As String, ByVal Length As Long, ByVal Senha As String, ByVal FileByteStream As System.IO.Stream, <System.Runtime.InteropServices.OutAttribute()> ByRef Mensagem As String, <System.Runtime.InteropServices.OutAttribute()> ByRef XMLErros() As BriviLio.Valor.WSCACliente.ErroArquivo) As Integer
        Dim inValue As BriviLio.Valor.WSCACliente.RemoteFileInfo = New BriviLio.Valor.WSCACliente.RemoteFileInfo()
        inValue.Estabelecimento = Estabelecimento
        inValue.FileName = FileName
        inValue.Length = Length
        inValue.Senha = Senha
        inValue.FileByteStream = FileByteStream
        Dim retVal As BriviLio.Valor.WSCACliente.MensagemRetorno = CType(Me,BriviLio.Valor.WSCACliente.IWSCACliente).WSEnviaArquivoVendaCliente(inValue)
        Mensagem = retVal.Mensagem
        XMLErros = retVal.XMLErros
        Return retVal.Codigo
    End Function
    
    ''' <summary>
    ''' This is the only form offered: the request object is passed straight through, and the task
    ''' is not unpacked.
    ''' </summary>
    Public Function WSEnviaArquivoVendaClienteAsync(ByVal request As BriviLio.Valor.WSCACliente.RemoteFileInfo) As System.Threading.Tasks.Task(Of BriviLio.Valor.WSCACliente.MensagemRetorno) Implements BriviLio.Valor.WSCACliente.IWSCACliente.WSEnviaArquivoVendaClienteAsync
        Return MyBase.Channel.WSEnviaArquivoVendaClienteAsync(request)
    End Function
    
    ''' <summary>
    ''' Plain string parameters go straight to the channel, with no request object or reply
    ''' unpacking involved.
    ''' </summary>
    Public Function WSEnviaXMLVendaCliente(ByVal sEstabelecimento As String, ByVal sSenha As String, ByVal sDadosXML As String) As String Implements BriviLio.Valor.WSCACliente.IWSCACliente.WSEnviaXMLVendaCliente
        Return MyBase.Channel.WSEnviaXMLVendaCliente(sEstabelecimento, sSenha, sDadosXML)
    End Function
    
    ''' <summary>
    ''' The channel's task is returned as is, and it yields the service's string reply.
    ''' </summary>
    Public Function WSEnviaXMLVendaClienteAsync(ByVal sEstabelecimento As String, ByVal sSenha As String, ByVal sDadosXML As String) As System.Threading.Tasks.Task(Of String) Implements BriviLio.Valor.WSCACliente.IWSCACliente.WSEnviaXMLVendaClienteAsync
        Return MyBase.Channel.WSEnviaXMLVendaClienteAsync(sEstabelecimento, sSenha, sDadosXML)
    End Function
    
    ''' <summary>
    ''' This operation has the same request and reply contracts as WSEnviaArquivoVendaCliente, but
    ''' it targets a different service operation.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Function ArquivoVendaCliente(ByVal request As BriviLio.Valor.WSCACliente.RemoteFileInfo) As BriviLio.Valor.WSCACliente.MensagemRetorno Implements BriviLio.Valor.WSCACliente.IWSCACliente.ArquivoVendaCliente
        Return MyBase.Channel.ArquivoVendaCliente(request)
    End Function
    
    ''' <summary>
    ''' This mirrors the WSEnviaArquivoVendaCliente overload: it builds the request, calls
    ''' ArquivoVendaCliente through the interface, and returns Codigo with Mensagem and XMLErros
    ''' passed back out.
    ''' </summary>
    Public Function ArquivoVendaCliente(ByVal Estabelecimento As String, ByVal FileName As String, ByVal Length As Long, ByVal Senha As String, ByVal FileByteStream As System.IO.Stream, <System.Runtime.InteropServices.OutAttribute()> ByRef Mensagem As String, <System.Runtime.InteropServices.OutAttribute()> ByRef XMLErros() As BriviLio.Valor.WSCACliente.ErroArquivo) As Integer
        Dim inValue As BriviLio.Valor.WSCACliente.RemoteFileInfo = New BriviLio.Valor.WSCACliente.RemoteFileInfo()
        inValue.Estabelecimento = Estabelecimento
        inValue.FileName = FileName
        inValue.Length = Length
        inValue.Senha = Senha
        inValue.FileByteStream = FileByteStream
        Dim retVal As BriviLio.Valor.WSCACliente.MensagemRetorno = CType(Me,BriviLio.Valor.WSCACliente.IWSCACliente).ArquivoVendaCliente(inValue)
        Mensagem = retVal.Mensagem
        XMLErros = retVal.XMLErros
        Return retVal.Codigo
    End Function
    
    ''' <summary>
    ''' The raw MensagemRetorno task is returned, so the caller reads Codigo, Mensagem and XMLErros
    ''' from the task's result.
    ''' </summary>
    Public Function ArquivoVendaClienteAsync(ByVal request As BriviLio.Valor.WSCACliente.RemoteFileInfo) As System.Threading.Tasks.Task(Of BriviLio.Valor.WSCACliente.MensagemRetorno) Implements BriviLio.Valor.WSCACliente.IWSCACliente.ArquivoVendaClienteAsync
        Return MyBase.Channel.ArquivoVendaClienteAsync(request)
    End Function
    
    ''' <summary>
    ''' This operation identifies the sender by an Integer idEmpresa, where WSEnviaXMLVendaCliente
    ''' takes a string estabelecimento. The other two arguments go through unchanged.
    ''' </summary>
    Public Function XmlVendaCliente(ByVal idEmpresa As Integer, ByVal sSenha As String, ByVal sDadosXML As String) As String Implements BriviLio.Valor.WSCACliente.IWSCACliente.XmlVendaCliente
        Return MyBase.Channel.XmlVendaCliente(idEmpresa, sSenha, sDadosXML)
    End Function
    
    ''' <summary>
    ''' This is the asynchronous form of XmlVendaCliente, forwarding the same three arguments and
    ''' returning the channel's task of string.
    ''' </summary>
    Public Function XmlVendaClienteAsync(ByVal idEmpresa As Integer, ByVal sSenha As String, ByVal sDadosXML As String) As System.Threading.Tasks.Task(Of String) Implements BriviLio.Valor.WSCACliente.IWSCACliente.XmlVendaClienteAsync
        Return MyBase.Channel.XmlVendaClienteAsync(idEmpresa, sSenha, sDadosXML)
    End Function
End Class
End Namespace
