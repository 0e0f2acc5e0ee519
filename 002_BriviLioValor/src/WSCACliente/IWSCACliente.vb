' Declares a WCF service contract whose operations take either a file in a RemoteFileInfo request,
' or XML text plus a password. Each operation appears twice: a blocking method and a
' Task-returning Async method. Both carry the same Action and ReplyAction, so they map to one
' operation on the wire and a caller may use either. The ConfigurationName is the value an
' endpoint's contract setting in the application configuration must match.
Imports System.ServiceModel

Namespace WSCACliente

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     ServiceContract(ConfigurationName:="WSCACliente.IWSCACliente")>
    Public Interface IWSCACliente

        ''' <summary>
        ''' The service dispatches by the Action and ReplyAction strings, so changing either one
        ''' breaks matching with the remote operation.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IWSCACliente/WSEnviaArquivoCliente", ReplyAction:="http://tempuri.org/IWSCACliente/WSEnviaArquivoClienteResponse")>
        Function WSEnviaArquivoCliente(ByVal request As RemoteFileInfo) As Mensagem

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/WSEnviaArquivoCliente", ReplyAction:="http://tempuri.org/IWSCACliente/WSEnviaArquivoClienteResponse")>
        Function WSEnviaArquivoClienteAsync(ByVal request As RemoteFileInfo) As System.Threading.Tasks.Task(Of Mensagem)

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/WSEnviaArquivoVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/WSEnviaArquivoVendaClienteResponse")>
        Function WSEnviaArquivoVendaCliente(ByVal request As RemoteFileInfo) As MensagemRetorno

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/WSEnviaArquivoVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/WSEnviaArquivoVendaClienteResponse")>
        Function WSEnviaArquivoVendaClienteAsync(ByVal request As RemoteFileInfo) As System.Threading.Tasks.Task(Of MensagemRetorno)

        ''' <summary>
        ''' Identifies the sender by an establishment String and a password, and returns the reply
        ''' as a plain String. The file operations, by contrast, return Mensagem or MensagemRetorno.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IWSCACliente/WSEnviaXMLVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/WSEnviaXMLVendaClienteResponse")>
        Function WSEnviaXMLVendaCliente(ByVal sEstabelecimento As String, ByVal sSenha As String, ByVal sDadosXML As String) As String

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/WSEnviaXMLVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/WSEnviaXMLVendaClienteResponse")>
        Function WSEnviaXMLVendaClienteAsync(ByVal sEstabelecimento As String, ByVal sSenha As String, ByVal sDadosXML As String) As System.Threading.Tasks.Task(Of String)

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/ArquivoVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/ArquivoVendaClienteResponse")>
        Function ArquivoVendaCliente(ByVal request As RemoteFileInfo) As MensagemRetorno

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/ArquivoVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/ArquivoVendaClienteResponse")>
        Function ArquivoVendaClienteAsync(ByVal request As RemoteFileInfo) As System.Threading.Tasks.Task(Of MensagemRetorno)

        ''' <summary>
        ''' Same shape as WSEnviaXMLVendaCliente, except the sender is an Integer idEmpresa instead
        ''' of an establishment String.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IWSCACliente/XmlVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/XmlVendaClienteResponse")>
        Function XmlVendaCliente(ByVal idEmpresa As Integer, ByVal sSenha As String, ByVal sDadosXML As String) As String

        <OperationContract(Action:="http://tempuri.org/IWSCACliente/XmlVendaCliente", ReplyAction:="http://tempuri.org/IWSCACliente/XmlVendaClienteResponse")>
        Function XmlVendaClienteAsync(ByVal idEmpresa As Integer, ByVal sSenha As String, ByVal sDadosXML As String) As System.Threading.Tasks.Task(Of String)

    End Interface

End Namespace
