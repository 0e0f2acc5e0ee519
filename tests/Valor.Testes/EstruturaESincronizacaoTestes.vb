Imports System.Data.SqlClient
Imports System.IO
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Seguranca
Imports Xunit

''' <summary>
''' The database upgrade, the sync triggers and the local/server sync, each on databases of
''' its own (BancoFixture.OutroBanco), reached through the connection files the program reads from
''' CAMIMHO_ARQUIVOS_COMUNS: ValorWindowns.Config for the screen modules, ValorSincronizadorLocal.Config
''' and ValorSincronizadorServidor.Config for the sync.
''' </summary>
<Collection("Banco")>
Public Class EstruturaESincronizacaoTestes
    Implements IDisposable

    Private ReadOnly Banco As BancoFixture
    Private ReadOnly Arquivos As New List(Of String)

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' Writes a module's connection file as the program keeps it (one encrypted line) and drops the
    ''' connections FabricaDeDados has cached, so the next BP reads it.
    ''' </summary>
    Private Sub Configurar(ByVal NmModulo As String, ByVal Porta As Integer)
        Dim Arquivo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\" & NmModulo & ".Config"
        File.WriteAllText(Arquivo, Cripto.Criptografar("IdConexao=0|DsConexao=Data Source=127.0.0.1," & Porta &
                                                       ";Initial Catalog=BriviLio;User ID=USUARIO;Password=SENHA;Connect Timeout=30|NoTipoBD=1", "CHAVE_CRIPTOGRAFIA") & vbCrLf)
        Arquivos.Add(Arquivo)
        FabricaDeDados.LimpararStringDeConexao()
    End Sub

    ''' <summary>
    ''' A database of its own with the fixture's user, allowed to read and write products (the BPs
    ''' check it before they read).
    ''' </summary>
    Private Function NovoBanco(ByVal NmArquivo As String) As Integer
        Dim Porta As Integer = Banco.OutroBanco(NmArquivo)
        BancoFixture.Executar(Porta, "INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha, FlCProdutos_C, FlCProdutos_I, FlCProdutos_A, FlCProdutos_E) " &
                        "VALUES (1, 1, 'POS', 'SENHA', '1', '1', '1', '1')")
        Return Porta
    End Function

    Private Shared Function Consultar(ByVal Porta As Integer, ByVal DsComando As String) As List(Of String)
        Dim Linhas As New List(Of String)
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Using dr As SqlDataReader = New SqlCommand(DsComando, cnn).ExecuteReader()
                While dr.Read()
                    Linhas.Add(String.Join("|", Enumerable.Range(0, dr.FieldCount).Select(Function(i) Convert.ToString(dr(i)))))
                End While
            End Using
        End Using
        Return Linhas
    End Function

    ''' <summary>
    ''' 1: on a station's database (Posto.sql: its company, whose rows scripts add per EmpresaUsuaria)
    ''' with the version row set back to 1600, AtualizarEstruturaDoBanco runs the scripts of 1601 to
    ''' 1674 (the program's version: the test runner has no entry assembly, so 002's, 5.0.0.1674) and
    ''' records 1674; the objects the scripts create are there.
    ''' </summary>
    <Fact>
    Public Sub AtualizarEstruturaDoBancoDa1600Ate1674()
        Dim Porta As Integer = Banco.OutroBanco("versao1600.db", " --load tests/Valor.Testes/Posto.sql")
        BancoFixture.Executar(Porta, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Versao1600.sql")))
        BancoFixture.Executar(Porta, "UPDATE Parametro SET No_VersaoBD = 1600")
        Configurar("ValorWindowns", Porta)

        Call New ParametroBP(Enumerador.ModuloSistema.Sincronizador, BancoFixture.Usuario()).AtualizarEstruturaDoBanco()

        Assert.Equal({"1674"}, Consultar(Porta, "SELECT No_VersaoBD FROM Parametro"))
        Assert.Equal({"NfeMDFe"}, Consultar(Porta, "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS WHERE TABLE_NAME = 'NfeMDFe' AND CONSTRAINT_TYPE = 'PRIMARY KEY'"))
    End Sub

    ''' <summary>
    ''' 2: CriarTriggerControleSincronizacao puts an insert/update and a delete trigger on the tables
    ''' with a key; a change made by another login is queued in Sincronizacao and logged in
    ''' LogSincronizacao, and a delete leaves only its 'E' entry in the queue; the last update received
    ''' (ObterNoUltimaAtualizacao) reads 0.
    ''' </summary>
    <Fact>
    Public Sub TriggersDeSincronizacaoRegistramAsAlteracoes()
        Dim Porta As Integer = NovoBanco("triggers.db")
        BancoFixture.Executar(Porta, "UPDATE Parametro SET Ic_UtilizaSinconizacaoDoBancoDeDados = 1")
        Configurar("ValorWindowns", Porta)

        Dim BP As New ParametroBP(Enumerador.ModuloSistema.Sincronizador, BancoFixture.Usuario())
        BP.CriarTriggerControleSincronizacao()
        BancoFixture.Executar(Porta, "INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 30, 'DIESEL S10')")
        BancoFixture.Executar(Porta, "UPDATE Produto SET Nm_Produto = 'DIESEL S500' WHERE Cd_Produto = 30")
        BancoFixture.Executar(Porta, "INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 31, 'ARLA 32')")
        BancoFixture.Executar(Porta, "DELETE FROM Produto WHERE Cd_Produto = 31")

        Assert.Equal({"TriggerProduto_AI", "TriggerProduto_E"}, Consultar(Porta, "SELECT name FROM sys.all_objects WHERE type = 'TR' AND name LIKE 'TriggerProduto[_]%' ORDER BY name"))
        Assert.Equal({"AI|Produto|1;30", "E|Produto|1;31"}, Consultar(Porta, "SELECT Ds_Evento, Nm_Tabela, Ds_Chave FROM Sincronizacao ORDER BY Id_Sincronizacao"))
        Assert.Equal({"AI|1;30", "AI|1;30", "AI|1;31", "E|1;31"}, Consultar(Porta, "SELECT Ds_Evento, Ds_Chave FROM LogSincronizacao ORDER BY Id_Sincronizacao"))
        ' A new database has received no update from the server yet.
        Assert.Equal(0, BP.ObterNoUltimaAtualizacao())
    End Sub

    ''' <summary>
    ''' 3: on a server database with the sync triggers, a product renamed and a product deleted reach
    ''' the local database through AtualizacaoBP.Atualizar, and the server's queue is emptied.
    ''' </summary>
    <Fact>
    Public Sub AtualizarTrazAlteracoesDoServidor()
        Dim PortaServidor As Integer = NovoBanco("servidor.db")
        Dim PortaLocal As Integer = NovoBanco("local.db")
        For Each Porta As Integer In {PortaServidor, PortaLocal}
            BancoFixture.Executar(Porta, "INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf) VALUES (1, 'POSTO MODELO', '11.222.333/0001-81')")
            BancoFixture.Executar(Porta, "INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 20, 'ETANOL'), (1, 21, 'QUEROSENE')")
        Next
        BancoFixture.Executar(PortaServidor, "UPDATE Parametro SET Ic_UtilizaSinconizacaoDoBancoDeDados = 1")
        Configurar("ValorWindowns", PortaServidor)
        Call New ParametroBP(Enumerador.ModuloSistema.Sincronizador, BancoFixture.Usuario()).CriarTriggerControleSincronizacao()
        BancoFixture.Executar(PortaServidor, "UPDATE Produto SET Nm_Produto = 'ETANOL ADITIVADO' WHERE Cd_Produto = 20")
        BancoFixture.Executar(PortaServidor, "DELETE FROM Produto WHERE Cd_Produto = 21")
        Configurar("ValorSincronizadorLocal", PortaLocal)
        Configurar("ValorSincronizadorServidor", PortaServidor)
        ' The sync program logs in again: the user is read from its database, with its rights.
        Contexto.Limpar()
        Contexto.CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria

        Dim Retorno As Boolean = New AtualizacaoBP(Enumerador.ModuloSistema.Principal, BancoFixture.Usuario()).Atualizar("", 1)

        Assert.True(Retorno)
        Assert.Equal({"20|ETANOL ADITIVADO"}, Consultar(PortaLocal, "SELECT Cd_Produto, Nm_Produto FROM Produto WHERE Cd_Produto IN (20, 21)"))
        Assert.Empty(Consultar(PortaServidor, "SELECT * FROM Sincronizacao"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Arquivo As String In Arquivos
            File.Delete(Arquivo)
        Next
        Banco.EscreverConexoes()
        FabricaDeDados.LimpararStringDeConexao()
        ' The database type is read again from the fixture's connection, as the web app's first BP reads it.
        Dim NoTipoBD As Enumerador.TipoBD = FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.ValorPosSitef)
    End Sub

    ''' <summary>
    ''' 4: a company that never set the message its PDV prints (Ds_MensagemPDV NULL) doesn't stop the
    ''' upgrade: script 1661 makes the column required after filling it with an empty message.
    ''' </summary>
    <Fact>
    Public Sub AtualizarEstruturaDoBancoComEmpresaSemMensagemDoPDV()
        Dim Porta As Integer = Banco.OutroBanco("versao1600semmensagem.db", " --load tests/Valor.Testes/Posto.sql")
        BancoFixture.Executar(Porta, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Versao1600.sql")))
        BancoFixture.Executar(Porta, "UPDATE Parametro SET No_VersaoBD = 1600")
        BancoFixture.Executar(Porta, "UPDATE EmpresaUsuaria SET Ds_MensagemPDV = NULL")
        Configurar("ValorWindowns", Porta)

        Call New ParametroBP(Enumerador.ModuloSistema.Sincronizador, BancoFixture.Usuario()).AtualizarEstruturaDoBanco()

        Assert.Equal({"1674"}, Consultar(Porta, "SELECT No_VersaoBD FROM Parametro"))
        Assert.Equal({""}, Consultar(Porta, "SELECT Ds_MensagemPDV FROM EmpresaUsuaria"))
    End Sub

    ''' <summary>
    ''' 5: with two companies, each with its report 295, script 1603 gives each company one report 296
    ''' of its own and the upgrade goes on to 1674.
    ''' </summary>
    <Fact>
    Public Sub AtualizarEstruturaDoBancoComDuasEmpresas()
        Dim Porta As Integer = Banco.OutroBanco("versao1600duasempresas.db", " --load tests/Valor.Testes/Posto.sql")
        BancoFixture.Executar(Porta, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Versao1600.sql")))
        BancoFixture.Executar(Porta, "UPDATE Parametro SET No_VersaoBD = 1600")
        BancoFixture.Executar(Porta, "INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Ds_MensagemPDV) VALUES (2, '4731800', 'VOLTE SEMPRE')")
        BancoFixture.Executar(Porta, "INSERT INTO Relatorio (Cd_PessoaUsuaria, Cd_Relatorio, Cd_FiltroRelatorio, Nm_ArquivoRelatorio) VALUES (1, 295, 46, 'RelContaAPagar9.rpt'), (2, 295, 46, 'RelContaAPagar9.rpt')")
        Configurar("ValorWindowns", Porta)

        Call New ParametroBP(Enumerador.ModuloSistema.Sincronizador, BancoFixture.Usuario()).AtualizarEstruturaDoBanco()

        Assert.Equal({"1674"}, Consultar(Porta, "SELECT No_VersaoBD FROM Parametro"))
        Assert.Equal({"1|47", "2|47"}, Consultar(Porta, "SELECT Cd_PessoaUsuaria, Cd_FiltroRelatorio FROM Relatorio WHERE Cd_Relatorio = 296 ORDER BY Cd_PessoaUsuaria"))
    End Sub

End Class
