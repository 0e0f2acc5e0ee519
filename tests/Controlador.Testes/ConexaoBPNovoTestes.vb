Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

' The controller's connection is handed in through a Shared delegate, which ConexaoBPTestes sets too.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ConexaoBPNovoTestes

    ''' <summary>
    ''' Issue 19, item 6: a user whose group may include connections, but not change them, gets a
    ''' new connection from Novo. The controller's database is stubs/SqlServerStandIn on a free
    ''' port, loaded with the schema; the program's connection factory is handed that address.
    ''' </summary>
    <Fact>
    Public Sub NovoPedeAPermissaoDeIncluir()
        Dim Raiz As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Raiz.FullName, "BriviLio.sln"))
            Raiz = Raiz.Parent
        Loop
        Dim Livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Livre.Start()
        Dim Porta As Integer = CType(Livre.LocalEndpoint, IPEndPoint).Port
        Livre.Stop()
        Dim Pasta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "controlador-" & Guid.NewGuid().ToString("N"))).FullName
        Dim Servidor As Process = Process.Start(New ProcessStartInfo("dotnet", "stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll --fresh --db """ & Pasta & "/banco.db"" --load 002_BriviLioValor/sql/BriviLio.sql --port " & Porta) With {
            .WorkingDirectory = Raiz.FullName, .UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            Do Until Servidor.StandardOutput.ReadLine().Contains("listening")
            Loop
            Dim DsConexao As String = "Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false"
            Using cnn As New SqlConnection(DsConexao)
                cnn.Open()
                Call New SqlCommand("INSERT INTO GrupoUsuario (IdGrupoUsuario, NmGrupoUsuario, ConexaoIncluir, ConexaoAlterar) VALUES (2, 'INCLUI CONEXOES', 1, 0);" &
                                    "INSERT INTO Usuario (IdUsuario, NmUsuario, DsHashSenha, IdGrupoUsuario) VALUES (5, 'OPERADOR', 'ABC123', 2)", cnn).ExecuteNonQuery()
            End Using
            BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsInformada) FabricaDeDados.ObterConexao(NmControlador, DsConexao)

            Dim Conexao As ConexaoBO = New ConexaoBP(New UsuarioVO With {.NmUsuario = "OPERADOR", .DsSenha = "abc123"}).Novo()

            Assert.NotNull(Conexao)
        Finally
            Servidor.Kill()
            Servidor.WaitForExit()
            Directory.Delete(Pasta, True)
        End Try
    End Sub

End Class
