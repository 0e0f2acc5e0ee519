Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Seguranca
Imports Xunit

' FabricaDeDados, Contexto and BancoDeDados keep their state in Shared members, one set per
' process: the tests that reach the database share one stand-in and run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

<CollectionDefinition("Banco")>
Public Class BancoColecao
    Implements ICollectionFixture(Of BancoFixture)
End Class

''' <summary>
''' The database as the POS web app reaches it: stubs/SqlServerStandIn on a free loopback port with
''' the schema and its first rows loaded, ValorPosSitef.Config in CAMIMHO_ARQUIVOS_COMUNS pointing at
''' it (one line, encrypted with the program's Cripto), the connection factory handed to BancoDeDados
''' as Global.asax does, and the user and product the jobs below rest on.
''' </summary>
Public Class BancoFixture
    Implements IDisposable

    Public Const CdPessoaUsuaria As Integer = 1
    Public Const CdProduto As Integer = 10
    Public ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "valor-testes-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Arquivo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorPosSitef.Config"
    Public ReadOnly Porta As Integer
    ''' <summary>
    ''' What the stand-in reported while loading the schema and its first rows ("N batch(es) of F failed").
    ''' </summary>
    Public ReadOnly ErrosDaCarga As String
    Private ReadOnly _servidor As Process
    Private ReadOnly _outrosServidores As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(Pasta)
        Try
            Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS)
            ErrosDaCarga = CarregarBanco()
            _servidor = IniciarSqlServer(Porta)
            Preparar()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Preparar()
        File.WriteAllText(Arquivo, Cripto.Criptografar("DsConexao=Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=USUARIO;Password=SENHA|NoTipoBD=1", "CHAVE_CRIPTOGRAFIA") & vbCrLf)

        BancoDeDados.ObterConexaoDoModulo = Function(Modulo, DsConexao) FabricaDeDados.ObterConexao(Modulo, DsConexao)
        BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsConexao) Controlador.FabricaDeDados.ObterConexao(NmControlador, DsConexao)
        ' The web host loads every assembly of bin/, the Scripting Runtime's stand-in among them.
        AppDomain.CurrentDomain.Load("ScriptingRuntime")
        Contexto.CdPessoaUsuaria = CdPessoaUsuaria
        Executar("INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha) VALUES (1, 1, 'POS', 'SENHA')")
        Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 10, 'GASOLINA COMUM')")
        Executar("INSERT INTO PrecoProduto (Cd_PessoaUsuaria, Cd_Produto, Vl_Preco) VALUES (1, 10, 5.89)")
    End Sub

    Public Shared Function Usuario() As UsuarioVO
        Return New UsuarioVO() With {.NmUsuario = "POS", .DsSenha = "senha"}
    End Function

    ''' <summary>
    ''' Rows the jobs read but don't write, put in with plain SqlClient.
    ''' </summary>
    Public Sub Executar(ByVal DsComando As String)
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Call New SqlCommand(DsComando, cnn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Another database with the same schema and first rows, served on its own free port until the
    ''' fixture ends (the local and server databases of the sync); returns the port.
    ''' </summary>
    Public Function OutroBanco(ByVal NmArquivo As String) As Integer
        Dim PortaOutro As Integer
        Dim Erros As String = CarregarBanco(NmArquivo)
        If Erros <> "" Then Throw New Exception(Erros)
        _outrosServidores.Add(IniciarSqlServer(PortaOutro, NmArquivo))
        Return PortaOutro
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Outro As Process In _outrosServidores
            Outro.Kill()
            Outro.WaitForExit()
        Next
        If _servidor IsNot Nothing Then
            _servidor.Kill()
            _servidor.WaitForExit()
            _servidor.Dispose()
        End If
        File.Delete(Arquivo)
        Directory.Delete(Pasta, True)
    End Sub

    Private Shared Function Raiz() As String
        Dim pasta As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(pasta.FullName, "BriviLio.sln"))
            pasta = pasta.Parent
        Loop
        Return pasta.FullName
    End Function

    Private Function Servidor(ByVal Argumentos As String, Optional ByVal NmArquivo As String = "banco.db") As Process
        Dim info As New ProcessStartInfo("dotnet", "stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll --db """ & Path.Combine(Pasta, NmArquivo) & """ " & Argumentos) With {
            .WorkingDirectory = Raiz(), .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Loads the schema and its first rows into a new database file, as the README's start command
    ''' does, and returns what the stand-in reported as failed.
    ''' </summary>
    Private Function CarregarBanco(Optional ByVal NmArquivo As String = "banco.db") As String
        Using carga As Process = Servidor("--fresh --no-serve --load 002_BriviLioValor/sql/BriviLio.sql --load 002_BriviLioValor/sql/DadosIniciais.sql", NmArquivo)
            Dim erros As Task(Of String) = carga.StandardError.ReadToEndAsync()
            carga.StandardOutput.ReadToEnd()
            carga.WaitForExit()
            Return erros.Result
        End Using
    End Function

    ''' <summary>
    ''' Serves that database file on a free loopback port.
    ''' </summary>
    Private Function IniciarSqlServer(ByRef Porta As Integer, Optional ByVal NmArquivo As String = "banco.db") As Process
        Dim livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        Porta = CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()
        Dim processo As Process = Servidor("--port " & Porta, NmArquivo)
        Do
            Dim linha As String = processo.StandardOutput.ReadLine()
            If linha Is Nothing Then
                processo.WaitForExit()
                Throw New Exception("O SQL Server de teste não iniciou: " & processo.StandardError.ReadToEnd())
            End If
            If linha.Contains("listening") Then
                ' From here on its output is read and dropped, so it never blocks on a full pipe.
                Task.Run(Sub() processo.StandardOutput.ReadToEnd())
                Task.Run(Sub() processo.StandardError.ReadToEnd())
                Return processo
            End If
        Loop
    End Function

End Class
