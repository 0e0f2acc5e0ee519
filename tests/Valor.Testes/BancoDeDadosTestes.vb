Imports System.IO
Imports System.Transactions
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' How a BP's session holds the module's one cached connection (FabricaDeDados.ConexaoValorPosSitef).
''' </summary>
<Collection("Banco")>
Public Class BancoDeDadosTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' Two sessions of one module share the connection: opens are counted, and only the last close
    ''' really closes it.
    ''' </summary>
    <Fact>
    Public Sub SoOUltimoFechamentoFechaAConexaoCompartilhada()
        Dim Externa As New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef, "")
        Dim Interna As New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef, "")
        Assert.Same(Externa.Conexao, Interna.Conexao)

        Externa.AbrirConexao()
        Interna.AbrirConexao()
        Interna.FecharConexao()
        Assert.Equal(ConnectionState.Open, Externa.Conexao.State)
        Externa.FecharConexao()
        Assert.Equal(ConnectionState.Closed, Externa.Conexao.State)
    End Sub

    ''' <summary>
    ''' A close inside a TransactionScope leaves the enlisted connection open until the transaction
    ''' has completed; then it is closed.
    ''' </summary>
    <Fact>
    Public Sub FechamentoNaTransacaoEsperaOFimDaTransacao()
        Dim BDados As New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef, "")
        Using Escopo As New TransactionScope()
            BDados.AbrirConexao()
            BDados.FecharConexao()
            Assert.Equal(ConnectionState.Open, BDados.Conexao.State)
            Escopo.Complete()
        End Using
        Assert.Equal(ConnectionState.Closed, BDados.Conexao.State)
    End Sub

    ''' <summary>
    ''' Without ValorPosSitef.Config, FabricaDeDados matches the "not found" message it throws itself
    ''' and looks for the connection at the controller instead; with none there (no controller
    ''' listens here) the module has no connection configured.
    ''' </summary>
    <Fact>
    Public Sub SemArquivoDeConfiguracaoProcuraNoControlador()
        File.Move(Banco.Arquivo, Banco.Arquivo & ".bak")
        Try
            Dim Erro As Exception = Assert.ThrowsAny(Of Exception)(Function() FabricaDeDados.DsConexaoBDValorPosSitef)
            Assert.EndsWith("não esta tem conexão configurada", Erro.Message)
        Finally
            File.Move(Banco.Arquivo & ".bak", Banco.Arquivo)
        End Try
    End Sub

End Class
