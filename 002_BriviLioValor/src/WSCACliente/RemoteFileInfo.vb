' Defines the two WCF message contracts used by the file operations. RemoteFileInfo sends a file
' as a stream and puts the establishment, file name, length and password in SOAP headers under the
' tempuri.org namespace. Mensagem carries a single text reply. Both are wrapped messages, so each
' body sits inside an element named after its wrapper. Each class's second constructor only copies
' its arguments into the public fields.
Imports System.ServiceModel

Namespace WSCACliente

''' <summary>
''' Request of the file operations of IWSCACliente: the establishment, file name, length and password
''' travel as message headers, the file itself as the streamed body.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 MessageContractAttribute(WrapperName:="RemoteFileInfo", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RemoteFileInfo

    <MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Estabelecimento As String

    <MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
    Public FileName As String

    ''' <summary>
    ''' The size goes in a header because the receiving side cannot rely on Stream.Length of a
    ''' streamed body.
    ''' </summary>
    <MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Length As Long

    <MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Senha As String

    ''' <summary>
    ''' This Stream is the only body member, so everything else about the file must travel as a
    ''' header.
    ''' </summary>
    <MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
    Public FileByteStream As System.IO.Stream

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal Estabelecimento As String, ByVal FileName As String, ByVal Length As Long, ByVal Senha As String, ByVal FileByteStream As System.IO.Stream)
        MyBase.New
        Me.Estabelecimento = Estabelecimento
        Me.FileName = FileName
        Me.Length = Length
        Me.Senha = Senha
        Me.FileByteStream = FileByteStream
    End Sub
End Class

''' <summary>
''' Reply of WSEnviaArquivoCliente: one text, Msg.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 MessageContractAttribute(WrapperName:="Mensagem", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class Mensagem

    <MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
    Public Msg As String

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal Msg As String)
        MyBase.New
        Me.Msg = Msg
    End Sub
End Class
End Namespace
