Imports System.IO
Imports System.Net
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports Xunit

''' <summary>
''' The integration with the other program's Firebird database. Two NFC-e of the back office,
''' one of them sold on credit to a customer the other program knows by its own code, wait in the
''' Integracao queue (as the NotaSaida trigger queues them); the sync (AtualizacaoBP.Atualizar) sends
''' them, with a REMESSA row per record, to Debian's Firebird server on 127.0.0.1, whose database was
''' made with 002_BriviLioValor/sql/IntegracaoFirebird.sql.
''' </summary>
<Collection("Banco")>
Public Class IntegracaoFirebirdTestes
    Implements IDisposable

    Private Const Senha As String = "integracao"
    Private ReadOnly Banco As BancoFixture
    Private ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "valor-firebird-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Porta As Integer
    Private ReadOnly Servidor As Process
    ''' <summary>
    ''' Under Mono, FirebirdClient's first connection asks System.Web for the hosting path, which swaps the
    ''' process's configuration for ASP.NET's (no appSettings outside a web host): the tests that run after
    ''' this one get theirs back in Dispose.
    ''' </summary>
    Private Shared ReadOnly Configuracao As Reflection.FieldInfo = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    Private ReadOnly ConfiguracaoDoProcesso As Object = Configuracao.GetValue(Nothing)

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Servidor = IniciarFirebird(Porta)
    End Sub

    Private ReadOnly Property ArquivoFirebird As String
        Get
            Return Path.Combine(Pasta, "integracao.fdb")
        End Get
    End Property

    <Fact>
    Public Sub VendasNFCeChegamAoFirebird()
        Dim Usuario As UsuarioVO = BancoFixture.Usuario()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf) VALUES (2450, 'TRANSPORTES SOL', '12.345.678/0001-90')")
        Banco.Executar("INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_Serie) VALUES (1, 65, '1')")
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Dt_Emissao, Hr_Emissao, No_StatusNFe, Vl_Total, Vl_TotalLiquido, Cd_TipoVenda) VALUES (1, 65, 2401, '2024-05-10', '14:07:09', 1, 58.9, 58.9, 1)")
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Cd_Pessoa, Dt_Emissao, Hr_Emissao, No_StatusNFe, Vl_Total, Vl_TotalLiquido, Cd_TipoVenda, Dt_Vencimento) VALUES (1, 65, 2402, 2450, '2024-05-10', '15:30:00', 1, 29.45, 29.45, 12, '2024-06-10')")
        Banco.Executar("INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Item, Cd_Produto, Qt_Unidade, Vl_UnitVenda, No_SitTributaria) VALUES (1, 65, 2401, 1, 20, 2, 29.45, '060')")
        Banco.Executar("INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Item, Cd_Produto, Qt_Unidade, Vl_UnitVenda, No_SitTributaria) VALUES (1, 65, 2402, 1, 20, 1, 29.45, '060')")
        For Each Nota As Integer In {2401, 2402}
            Banco.Executar("INSERT INTO Integracao (Id_Integracao, Ds_Evento, Nm_Tabela, Ds_Chave) VALUES (" & Nota & ", 'A', 'NotaSaida', '1;65;" & Nota & "')")
        Next

        ' What the integration screens keep: where the other program's database is and its codes.
        Dim ParametroBP As New ParametroIntegracaoBP(Enumerador.ModuloSistema.Faturamento, Usuario)
        Dim Parametro As ParametroIntegracaoBO = ParametroBP.Novo()
        Parametro.CdPessoaUsuaria = 1
        Parametro.CdTipoIntegracao = 1
        Parametro.IdEmpresa = 3
        Parametro.DsConexao = "DataSource=127.0.0.1;Port=" & Porta & ";Database=" & ArquivoFirebird & ";User=SYSDBA;Password=" & Senha
        ParametroBP.Incluir(Parametro)
        Dim PessoaBP As New PessoaIntegracaoBP(Enumerador.ModuloSistema.Admin, Usuario)
        Dim Cliente As PessoaIntegracaoBO = PessoaBP.Novo()
        Cliente.CdPessoa = 2450
        Cliente.CdPessoaIntegracao = 7001
        PessoaBP.Incluir(Cliente)
        Dim ProdutoBP As New ProdutoIntegracaoBP(Enumerador.ModuloSistema.Valor, Usuario)
        Dim Produto As ProdutoIntegracaoBO = ProdutoBP.Novo()
        Produto.CdPessoaUsuaria = 1
        Produto.CdProduto = 20
        Produto.CdProdutoIntegracao = 4455
        ProdutoBP.Incluir(Produto)

        Dim Atualizacao As New AtualizacaoBP(Enumerador.ModuloSistema.Principal, Usuario)
        Dim Erros As New List(Of String)
        AddHandler Atualizacao.Andamento, Sub(No, DsAndamento, DsErro, NoStatus, Qt) If NoStatus = Enumerador.AndamentoProcessamento.Erro Then Erros.Add(DsAndamento & ": " & DsErro)
        Assert.True(Atualizacao.Atualizar("", 1), String.Join(" | ", Erros))

        Assert.Equal({"2401;1;4455;0;2;29.45;OLEO 20W50;3", "2402;1;4455;7001;1;29.45;OLEO 20W50;3"},
                     Ler("SELECT NROCUPOM, NROITEM, CODPRODUTO, CODPARCEIRO, QTDE, VRVENDA, DESCRICAO, IDEMPRESA FROM VENDAS ORDER BY NROCUPOM"))
        Assert.Equal({"7001;29.45;DUPLICATA"}, Ler("SELECT CODPARCEIRO, VALOR, TIPODOC FROM ARECEBER_ENVIA"))
        Assert.Equal({"VENDAS A PRAZO;29.45"}, Ler("SELECT OPERACAO, VALOR FROM CX_VENDAS"))
        Assert.Equal({"ARECEBER_ENVIA;1", "CX_VENDAS;1", "NFC;2", "VENDAS;2"}, Ler("SELECT TABELA, COUNT(*) FROM REMESSA GROUP BY TABELA"))
        Assert.Empty(New IntegracaoBP(Enumerador.ModuloSistema.ValorFISCAL, Usuario).Consultar())

        ' A database that can't be reached: the sale stays queued and the sync reports the client's error.
        Banco.Executar("INSERT INTO Integracao (Id_Integracao, Ds_Evento, Nm_Tabela, Ds_Chave) VALUES (2403, 'A', 'NotaSaida', '1;65;2401')")
        Parametro.DsConexao = "DataSource=127.0.0.1;Port=1;Database=" & ArquivoFirebird & ";User=SYSDBA;Password=" & Senha
        ParametroBP.Alterar(Parametro)
        Assert.False(Atualizacao.Atualizar("", 1))
        Assert.Equal("Enviando para Servidor da Tabela NotaSaida: Unable to complete network request to host ""127.0.0.1"".", Assert.Single(Erros))
        Assert.Single(New IntegracaoBP(Enumerador.ModuloSistema.ValorFISCAL, Usuario).Consultar())
    End Sub

    Private Function Ler(ByVal DsConsulta As String) As String()
        Dim Linhas As New List(Of String)
        Using Conexao As New FbConnection("DataSource=127.0.0.1;Port=" & Porta & ";Database=" & ArquivoFirebird & ";User=SYSDBA;Password=" & Senha & ";Pooling=false")
            Conexao.Open()
            Using Leitor As FbDataReader = New FbCommand(DsConsulta, Conexao).ExecuteReader()
                While Leitor.Read()
                    Linhas.Add(String.Join(";", Enumerable.Range(0, Leitor.FieldCount).Select(Function(i) Convert.ToString(Leitor(i), Globalization.CultureInfo.InvariantCulture))))
                End While
            End Using
        End Using
        Return Linhas.ToArray()
    End Function

    ''' <summary>
    ''' Debian's Firebird server (firebird3.0-server) as a process of its own: a root folder with its
    ''' firebird.conf (a free loopback port) and its own security database with a known SYSDBA password,
    ''' then the integration's database made through it from the schema script, as the README says.
    ''' </summary>
    Private Function IniciarFirebird(ByRef Porta As Integer) As Process
        Directory.CreateDirectory(Path.Combine(Pasta, "lock"))
        Porta = BancoFixture.PortaLivre()
        Dim Seguranca As String = Path.Combine(Pasta, "security3.fdb")
        File.WriteAllText(Path.Combine(Pasta, "firebird.conf"), "RemoteServicePort = " & Porta & vbLf & "RemoteBindAddress = 127.0.0.1" & vbLf & "SecurityDatabase = " & Seguranca & vbLf)
        Executar("isql-fb", "-q", "create database '" & Seguranca & "';")
        Executar("isql-fb", "-q -b -user SYSDBA -i /usr/share/firebird/3.0/security.sql " & Seguranca, "")
        Executar("isql-fb", "-q -b -user SYSDBA " & Seguranca, "create or alter user SYSDBA password '" & Senha & "';")
        Dim processo As Process = Process.Start(Info("/usr/sbin/firebird", ""))
        Try
            Do Until Escutando(Porta)
                If processo.WaitForExit(100) Then Throw New Exception("O Firebird não iniciou: " & processo.StandardError.ReadToEnd())
            Loop
            Dim Alvo As String = "127.0.0.1/" & Porta & ":" & ArquivoFirebird
            Executar("isql-fb", "-q -b -user SYSDBA -password " & Senha, "create database '" & Alvo & "';")
            Executar("isql-fb", "-q -b -user SYSDBA -password " & Senha & " -i " & Path.Combine(BancoFixture.Raiz(), "002_BriviLioValor/sql/IntegracaoFirebird.sql") & " " & Alvo, "")
            Return processo
        Catch
            processo.Kill()
            Throw
        End Try
    End Function

    Private Function Info(ByVal Programa As String, ByVal Argumentos As String) As ProcessStartInfo
        Dim Inicio As New ProcessStartInfo(Programa, Argumentos) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' Embedded use (the security database) and the server take this folder as their root.
        Inicio.EnvironmentVariables("FIREBIRD") = Pasta
        Inicio.EnvironmentVariables("FIREBIRD_LOCK") = Path.Combine(Pasta, "lock")
        Return Inicio
    End Function

    Private Sub Executar(ByVal Programa As String, ByVal Argumentos As String, ByVal Entrada As String)
        Using processo As Process = Process.Start(Info(Programa, Argumentos))
            processo.StandardInput.Write(Entrada)
            processo.StandardInput.Close()
            Dim erros As Task(Of String) = processo.StandardError.ReadToEndAsync()
            processo.StandardOutput.ReadToEnd()
            processo.WaitForExit()
            If processo.ExitCode <> 0 OrElse erros.Result <> "" Then Throw New Exception(Programa & " " & Argumentos & ": " & erros.Result)
        End Using
    End Sub

    Private Shared Function Escutando(ByVal Porta As Integer) As Boolean
        Try
            Using cliente As New Sockets.TcpClient("127.0.0.1", Porta)
                Return True
            End Using
        Catch ex As Sockets.SocketException
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Servidor IsNot Nothing Then
            Servidor.Kill()
            Servidor.WaitForExit()
        End If
        Directory.Delete(Pasta, True)
        Configuracao.SetValue(Nothing, ConfiguracaoDoProcesso)
    End Sub

End Class
