Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

<CollectionDefinition("Controlador")>
Public Class ControladorColecao
    Implements ICollectionFixture(Of ControladorBancoFixture)
End Class

''' <summary>
''' The controller database as the program reaches it: stubs/SqlServerStandIn on a free loopback
''' port with the schema and its first rows loaded, reached through the Controlador's own
''' FabricaDeDados with the connection of DSCONEXAOBDBYTEONSQLSERVER moved to that port, and the
''' controller user (Usuario and GrupoUsuario rows) every BP checks its rights with.
''' </summary>
Public Class ControladorBancoFixture
    Implements IDisposable

    Public Const NmUsuario As String = "CONTROLADOR"
    Public Const DsHashSenha As String = "0123456789ABCDEF0123456789ABCDEF"
    Public ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "controlador-testes-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Conexao As String
    Private ReadOnly _servidor As Process

    Public Sub New()
        Directory.CreateDirectory(Pasta)
        Dim livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        Dim Porta As Integer = CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()
        Conexao = FabricaDeDados.ObterConexao().ConnectionString.Replace("127.0.0.1,1433", "127.0.0.1," & Porta) & ";Pooling=false"
        _servidor = IniciarSqlServer(Porta)
        Executar("INSERT INTO GrupoUsuario (IdGrupoUsuario, NmGrupoUsuario, ConexaoAlterar, ConexaoConsultar, ConexaoIncluir, MonitoramentoAlterar, MonitoramentoConsultar, MonitoramentoIncluir) VALUES (1, 'SUPORTE', 1, 1, 1, 1, 1, 1)")
        Executar("INSERT INTO Usuario (IdUsuario, IdGrupoUsuario, NmUsuario, DsHashSenha) VALUES (1, 1, '" & NmUsuario & "', '" & DsHashSenha & "')")
    End Sub

    ''' <summary>
    ''' As the program does at start, the controller's connections come from its FabricaDeDados;
    ''' the user signs in anew (Contexto keeps the last user and group it read).
    ''' </summary>
    Public Sub Preparar()
        Contexto.UsuarioBO = Nothing
        Contexto.GrupoUsuarioBO = Nothing
        BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsConexao) FabricaDeDados.ObterConexao(NmControlador, If(DsConexao = "", Conexao, DsConexao))
    End Sub

    Public Shared Function Usuario() As UsuarioVO
        Return New UsuarioVO() With {.NmUsuario = NmUsuario, .DsSenha = DsHashSenha}
    End Function

    ''' <summary>
    ''' Rows the jobs read but don't write, put in with plain SqlClient.
    ''' </summary>
    Public Sub Executar(ByVal DsComando As String)
        Using cnn As New SqlConnection(Conexao)
            cnn.Open()
            Call New SqlCommand(DsComando, cnn).ExecuteNonQuery()
        End Using
    End Sub

    Public Function Consultar(ByVal DsComando As String) As Object
        Using cnn As New SqlConnection(Conexao)
            cnn.Open()
            Return New SqlCommand(DsComando, cnn).ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _servidor IsNot Nothing Then
            _servidor.Kill()
            _servidor.WaitForExit()
            _servidor.Dispose()
        End If
        Directory.Delete(Pasta, True)
    End Sub

    ''' <summary>
    ''' Loads the schema and its first rows into a new database file, as the README's start
    ''' command does, and serves it on the given port.
    ''' </summary>
    Private Function IniciarSqlServer(ByVal Porta As Integer) As Process
        Dim raiz As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(raiz.FullName, "BriviLio.sln"))
            raiz = raiz.Parent
        Loop
        Dim info As New ProcessStartInfo("dotnet", "stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll --db """ & Path.Combine(Pasta, "banco.db") &
            """ --fresh --load 002_BriviLioValor/sql/BriviLio.sql --load 002_BriviLioValor/sql/DadosIniciais.sql --port " & Porta) With {
            .WorkingDirectory = raiz.FullName, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim processo As Process = Process.Start(info)
        Task.Run(Sub() processo.StandardError.ReadToEnd())
        Do
            Dim linha As String = processo.StandardOutput.ReadLine()
            If linha Is Nothing Then Throw New Exception("O SQL Server de teste não iniciou")
            If linha.Contains("listening") Then
                Task.Run(Sub() processo.StandardOutput.ReadToEnd())
                Return processo
            End If
        Loop
    End Function

End Class
