Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' Issue 29: the back office's financial jobs on rows of its own (keys 30xx): paying a supplier's
''' bill from the general cash and bringing the card receivables up to date.
''' </summary>
<Collection("Banco")>
Public Class FinanceiroTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Contexto.NoTipoBD = Enumerador.TipoBD.SqlServer
    End Sub

    Private Function Consultar(ByVal DsComando As String) As Object
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Return New SqlCommand(DsComando, cnn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' A bill of 320.50 paid from the general cash: the cash entry tells the bill and its supplier.
    ''' </summary>
    <Fact>
    Public Sub PagamentoPorCaixaNomeiaOFornecedor()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3030, 'DISTRIBUIDORA 3030 LTDA', 2)")
        Banco.Executar("INSERT INTO TipoContaAPagar (Cd_TipoContaAPagar, Ds_ContaAPagar) VALUES (3030, 'COMBUSTIVEL')")
        Banco.Executar("INSERT INTO ContaAPagar (Cd_PessoaUsuaria, No_ContasAPagar, Cd_Pessoa, Cd_TipoContaAPagar, Cd_FPag, Dt_Lancamento, Dt_Vencimento, No_Situacao, Vl_Debito, Vl_Pagamentos, Vl_SaldoDebito) " &
                       "VALUES (1, 3030, 3030, 3030, 1, '2024-05-02', '2024-05-20', 1, 320.50, 0, -320.50)")
        Dim BP As New ContaAPagarBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        BP.LancarPagamentoPorCaixa(1, 1, New Date(2024, 5, 20), BP.Obter(1, 3030))

        Assert.Equal("PGTO CONTA:3030-DISTRIBUIDORA 3030 LTDA", Consultar("SELECT Ds_Historico FROM LanCaixaGeral WHERE Cd_PessoaUsuaria = 1 AND Ds_Historico LIKE 'PGTO CONTA:3030-%'"))
    End Sub

    ''' <summary>
    ''' A station of its own (3040) controlling card sales by the brands' closings: a closing's
    ''' instalment of 150.00 becomes a card receivable, and the job, its five steps run, says so.
    ''' </summary>
    <Fact>
    Public Sub AtualizarRecebiveisDeCartaoDevolveVerdadeiro()
        Banco.Executar("INSERT INTO ParametroModoControleVendaCartao (Cd_PessoaUsuaria, No_ModoControleVendaCartao, Dt_Inicial) VALUES (3040, 2, '2024-01-01')")
        Banco.Executar("INSERT INTO FechamentoCartao (Cd_PessoaUsuaria, Cd_FechamentoCartao, Cd_AdministradoraCartao, Dt_FechamentoCartao) VALUES (3040, 3040, 1, '2024-05-10')")
        Banco.Executar("INSERT INTO FechamentoCartaoBandeira (Cd_PessoaUsuaria, Cd_FechamentoCartao, Cd_BandeiraCartao, Vl_Venda) VALUES (3040, 3040, 1, 150)")
        Banco.Executar("INSERT INTO ParcelaFechamentoCartaoBandeira (Cd_PessoaUsuaria, Cd_FechamentoCartao, Cd_BandeiraCartao, No_Parcela, Dt_CreditoBanco, Vl_Venda) VALUES (3040, 3040, 1, 1, '2024-06-10', 150)")
        Dim BP As New FechamentoCartaoBandeiraBP(Enumerador.ModuloSistema.Desktop, BancoFixture.Usuario())
        Dim Avisos(4) As String

        Assert.True(BP.AtualizarMovimentoDiarioRecebivelCartao(3040, Avisos(0), Avisos(1), Avisos(2), Avisos(3), Avisos(4)))

        Assert.Equal(150D, CDec(Consultar("SELECT Vl_AReceber FROM RecebivelCartao WHERE Cd_PessoaUsuaria = 3040")))
    End Sub

End Class
