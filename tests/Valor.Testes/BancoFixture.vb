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
''' as Global.asax does. Every class of the collection shares it, in any order: the station rows they
''' all rest on (company 1, user 1, products 10 and 20, keys below 100) are in Posto.sql, loaded once
''' here; a class inserts only its own rows, keyed in a range of its own (Abastecimento 1xx,
''' Procedimentos 2xx, Caixa 5xx, LogSitefPos 6xx, ContaAReceber 13xx, AutomacaoFusion 14xx, BackOffice
''' 19xx, Dispositivos 20xx, TarefaBD 23xx, IntegracaoFirebird 24xx, BPInterno 27xx, CaixaAjustes, MedidorDeTanque,
''' Financeiro and Listas 30xx, ManifestacaoNFe 31xx, ExtratoEletronicoCartaoEDI 34xx, BicoBP 36xx; nozzles, a byte, and codes with a
''' meaning just distinct), sets itself what its job needs otherwise in a shared row (a closing date,
''' a flag) and scopes what it reads to its keys.
''' </summary>
Public Class BancoFixture
    Implements IDisposable

    Public Const CdPessoaUsuaria As Integer = 1
    Public Const CdProduto As Integer = 10
    Public ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "valor-testes-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Arquivo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorPosSitef.Config"
    ''' <summary>
    ''' The same database for the screens' modules (PDV, Financeiro ...), which FabricaDeDados maps
    ''' to ValorWindows, and for the sync program's local and server databases (AtualizacaoBP): each
    ''' connection file holds the entry of connection 0.
    ''' </summary>
    Public ReadOnly ArquivoWindows As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorWindowns.Config"
    Private ReadOnly ArquivosDosModulos As String() = {ArquivoWindows, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorSincronizadorLocal.Config", Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorSincronizadorServidor.Config"}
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
            ErrosDaCarga = CarregarBanco(DsCarga:=" --load tests/Valor.Testes/Posto.sql --load 002_BriviLioValor/sql/ExtratoEletronico.sql")
            _servidor = IniciarSqlServer(Porta)
            Preparar()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Preparar()
        EscreverConexoes()
        BancoDeDados.ObterConexaoDoModulo = Function(Modulo, DsConexao) FabricaDeDados.ObterConexao(Modulo, DsConexao)
        BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsConexao) Controlador.FabricaDeDados.ObterConexao(NmControlador, DsConexao)
        ' The web host loads every assembly of bin/, the Scripting Runtime's stand-in among them.
        AppDomain.CurrentDomain.Load("ScriptingRuntime")
        Contexto.CdPessoaUsuaria = CdPessoaUsuaria
    End Sub

    ''' <summary>
    ''' The connection files of the POS app and of the other modules; a test that points them
    ''' elsewhere writes them back with this when it ends.
    ''' </summary>
    Public Sub EscreverConexoes()
        File.WriteAllText(Arquivo, Cripto.Criptografar("DsConexao=Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=USUARIO;Password=SENHA|NoTipoBD=1", "CHAVE_CRIPTOGRAFIA") & vbCrLf)
        For Each ArquivoDoModulo As String In ArquivosDosModulos
            File.WriteAllText(ArquivoDoModulo, Cripto.Criptografar("IdConexao=0|DsConexao=Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=USUARIO;Password=SENHA|NoTipoBD=1", "CHAVE_CRIPTOGRAFIA") & vbCrLf)
        Next
    End Sub

    Public Shared Function Usuario() As UsuarioVO
        Return New UsuarioVO() With {.NmUsuario = "POS", .DsSenha = "senha"}
    End Function

    ''' <summary>
    ''' Rows the jobs read but don't write, put in with plain SqlClient.
    ''' </summary>
    Public Sub Executar(ByVal DsComando As String)
        Executar(Porta, DsComando)
    End Sub

    ''' <summary>
    ''' The same on the database served on that port (OutroBanco).
    ''' </summary>
    Public Shared Sub Executar(ByVal PortaDoBanco As Integer, ByVal DsComando As String)
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & PortaDoBanco & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Call New SqlCommand(DsComando, cnn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Another database with the same schema and first rows (and DsCarga's scripts), served on its own
    ''' free port until the fixture ends (the local and server databases of the sync); returns the port.
    ''' </summary>
    Public Function OutroBanco(ByVal NmArquivo As String, Optional ByVal DsCarga As String = "") As Integer
        Dim PortaOutro As Integer
        Dim Erros As String = CarregarBanco(NmArquivo, DsCarga)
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
        For Each ArquivoDoModulo As String In ArquivosDosModulos
            File.Delete(ArquivoDoModulo)
        Next
        Directory.Delete(Pasta, True)
    End Sub

    ''' <summary>
    ''' The repository's folder.
    ''' </summary>
    Public Shared Function Raiz() As String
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
    ''' Loads the schema and its first rows (and DsCarga's scripts) into a new database file, as the
    ''' README's start command does, and returns what the stand-in reported as failed.
    ''' </summary>
    Private Function CarregarBanco(Optional ByVal NmArquivo As String = "banco.db", Optional ByVal DsCarga As String = "") As String
        Using carga As Process = Servidor("--fresh --no-serve --load 002_BriviLioValor/sql/BriviLio.sql --load 002_BriviLioValor/sql/DadosIniciais.sql" & DsCarga, NmArquivo)
            Dim erros As Task(Of String) = carga.StandardError.ReadToEndAsync()
            carga.StandardOutput.ReadToEnd()
            carga.WaitForExit()
            Return erros.Result
        End Using
    End Function

    ''' <summary>
    ''' A loopback port no one listens on.
    ''' </summary>
    Public Shared Function PortaLivre() As Integer
        Dim livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        PortaLivre = CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()
    End Function

    ''' <summary>
    ''' Serves that database file on a free loopback port.
    ''' </summary>
    Private Function IniciarSqlServer(ByRef Porta As Integer, Optional ByVal NmArquivo As String = "banco.db") As Process
        Porta = PortaLivre()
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
