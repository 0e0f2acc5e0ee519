Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' The back office's financial jobs on rows of its own (keys 30xx): paying a supplier's
''' bill from the general cash and bringing the card receivables up to date; statement
''' lines booked as deposits and expenses, and the cash flow of reconciled bank entries;
''' credits and payroll entries found by receipt, card contracts deleted as a list, an expense's bank
''' account and bill, commitments with a text identifier and their items, a TEF import with nothing new,
''' a loyalty discount in progress saved from its list;
''' the user's flags on banks, wallets and cards, and freight letters to bill.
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
        Assert.Contains(BP.Consultar(CdFornecedor:=3030), Function(Conta) Conta.NoContasAPagar = 3030)
    End Sub

    ''' <summary>
    ''' A bill of 210.00 paid through bank account 3031: the bill's payments list it as paid by the
    ''' bank account, with the bank entry's history.
    ''' </summary>
    <Fact>
    Public Sub PagamentoPorBancoListaOLancamentoBancario()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3031, 'DISTRIBUIDORA 3031 LTDA', 2)")
        Banco.Executar("INSERT INTO TipoContaAPagar (Cd_TipoContaAPagar, Ds_ContaAPagar) VALUES (3031, 'LUBRIFICANTE')")
        Banco.Executar("INSERT INTO ContaAPagar (Cd_PessoaUsuaria, No_ContasAPagar, Cd_Pessoa, Cd_TipoContaAPagar, Cd_FPag, Dt_Lancamento, Dt_Vencimento, No_Situacao, Vl_Debito, Vl_Pagamentos, Vl_SaldoDebito) " &
                       "VALUES (1, 3031, 3031, 3031, 1, '2024-05-02', '2024-05-20', 1, 210, 0, -210)")
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        Dim BP As New ContaAPagarBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        BP.LancarPagamentoPorBanco(1, 1, New Date(2024, 5, 20), "3031", 8, "BANCO:1 - AGENCIA:3031 - CONTA:3031", BP.Obter(1, 3031))

        Dim Pagamento As PagamentoBO = New PagamentoBP(Enumerador.ModuloSistema.FIN, BancoFixture.Usuario()).ConsultarPagamentoDeContasAPagar(1, 0, 3031).Single()
        Assert.Equal("PGTO CONTA:3031-DISTRIBUIDORA 3031 LTDA", Pagamento.DsHistorico)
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

    ''' <summary>
    ''' Statement lines booked as deposits (account 3060) and as expenses (account 3061),
    ''' each line as one whole: two good lines are booked; a new line imported with one of them
    ''' again books the new line and refuses the old one with nothing of it left (no second deposit
    ''' or expense, bank entry or reconciliation).
    ''' </summary>
    <Fact>
    Public Sub ExtratoOFXLancaCadaLinhaInteiraOuNada()
        For Cd As Integer = 3061 To 3066
            Dim Conta As Integer = If(Cd < 3064, 3060, 3061)
            Banco.Executar("INSERT INTO ExtratoOFX (Cd_PessoaUsuaria, Cd_ExtratoOFX, Cd_Banco, Cd_Agencia, Cd_Conta, Ds_TipoTransacao, Dt_Transacao, Vl_Transacao, No_Documento, Ds_Historico) " &
                           "VALUES (1, " & Cd & ", 1, 3060, " & Conta & ", 'LINHA', '2024-06-03', " & If(Conta = 3060, "150", "-40") & ", " & Cd & ", 'LINHA " & Cd & "')")
        Next
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        Dim Extratos As New ExtratoOFXBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())
        Dim Linhas = Function(Cds As Integer()) Cds.Select(Function(Cd) Extratos.Consultar(CdBanco:=1, CdPessoaUsuaria:=1).First(Function(L) L.CdExtratoOFX = Cd)).ToList()
        Dim Depositos As New DepositoCCBancariaBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario())
        Dim Despesas As New DespesaBP(Enumerador.ModuloSistema.Gestao, BancoFixture.Usuario())

        Assert.True(Depositos.IncluirDepostioDoExtratoOFX(Linhas({3061, 3062})))
        Assert.True(Despesas.IncluirDespesaDoExtratoOFX(0, 1, 1, 1, Linhas({3064, 3065})))
        Dim Conciliacoes As Integer = CInt(Consultar("SELECT COUNT(*) FROM ConciliacaoOFX"))
        Assert.Throws(Of Exception)(Sub() Depositos.IncluirDepostioDoExtratoOFX(Linhas({3063, 3061})))
        Assert.Throws(Of Exception)(Sub() Despesas.IncluirDespesaDoExtratoOFX(0, 1, 1, 1, Linhas({3066, 3064})))

        Assert.Equal(3, CInt(Consultar("SELECT COUNT(*) FROM DepositoCCBancaria WHERE Cd_Conta = 3060")))
        Assert.Equal(6, CInt(Consultar("SELECT COUNT(*) FROM LanCcBancaria WHERE Cd_Agencia = 3060 AND Ic_Conciliado = 1")))
        Assert.Equal(Conciliacoes + 2, CInt(Consultar("SELECT COUNT(*) FROM ConciliacaoOFX")))
        Assert.Equal(0, CInt(Consultar("SELECT COUNT(*) FROM ExtratoOFX WHERE Cd_ExtratoOFX BETWEEN 3061 AND 3066 AND IsNull(Cd_ConciliacaoOFX, 0) = 0")))
    End Sub

    ''' <summary>
    ''' Reconciling plain bank entries, a fee and a transfer received (3070, 3071), writes
    ''' their cash-flow rows of type 23, "OUTRAS LANCAMENTOS BANCARIOS".
    ''' </summary>
    <Fact>
    Public Sub ConciliarLancamentosBancariosGravaFluxoDeCaixaTipo23()
        For Each Lancamento As String In {"3070, -8.9, 'TARIFA'", "3071, 500, 'TED RECEBIDA'"}
            Banco.Executar("INSERT INTO LanCcBancaria (Cd_PessoaUsuaria, No_LanCcBancaria, Vl_Lancamento, Ds_Historico, Cd_Banco, Cd_Agencia, Cd_Conta, Cd_TipoLanCCBancaria, Dt_LanPrevisto, Ic_Conciliado) " &
                           "VALUES (1, " & Lancamento & ", 1, 3070, 3070, 8, '2024-06-05', 0)")
        Next
        Dim BP As New LanCcBancariaBP(Enumerador.ModuloSistema.ADM, BancoFixture.Usuario())

        Assert.True(BP.ConciliarLancamentoBancario(1, New Date(2024, 6, 5), "", "3070,3071"))

        Assert.Equal(491.1D, CDec(Consultar("SELECT SUM(Vl_LancamentoFluxoCaixa) FROM LancamentoFluxoCaixa WHERE Cd_PessoaUsuaria = 1 AND Cd_TipoLancamentoFluxoCaixa = 23 AND No_LanCcBancaria IN (3070, 3071)")))
    End Sub

    ''' <summary>
    ''' Two credits of user 1 (3080, 3081), each issued by its own receipt: filtering by
    ''' one receipt number brings only that receipt's credit.
    ''' </summary>
    <Fact>
    Public Sub ConsultarHaverPorRecebimentoEmitidoTrazSoOSeu()
        For Each Cd As Integer In {3080, 3081}
            Banco.Executar("INSERT INTO Haver (Cd_Haver, Cd_PessoaUsuaria, Ds_Haver, Dt_Haver, Ic_HaverLiquidado, No_RecebimentoEmitido, Vl_Haver) VALUES (" & Cd & ", 1, 'HAVER " & Cd & "', '2024-06-10', 0, " & Cd & ", 25)")
        Next
        Dim BP As New HaverBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        Assert.Equal(3080, BP.Consultar(CdPessoaUsuaria:=1, NoRecebimentoEmitido:=3080).Single().CdHaver)
    End Sub

    ''' <summary>
    ''' Employee 3082's payroll event in two payrolls, each paid by its own receipt:
    ''' filtering by one receipt number brings only that payroll's entry.
    ''' </summary>
    <Fact>
    Public Sub ConsultarEventoDaFolhaPorRecebimentoTrazSoOSeu()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3082, 'FUNCIONARIO 3082', 1)")
        Banco.Executar("INSERT INTO EventoFolhaDePagamento (Cd_EventoFolhaDePagamento, Cd_PessoaUsuaria, Nm_EventoFolhaDePagamento, No_TipoEventoFolhaDePagamento) VALUES (3082, 1, 'VALE 3082', 1)")
        For Each Cd As Integer In {3082, 3083}
            Banco.Executar("INSERT INTO EventoFolhaDePagamentoFuncionario (Cd_EventoFolhaDePagamento, Cd_FolhaDePagamento, Cd_Funcionario, Cd_PessoaUsuaria, No_Recebimento, Vl_Evento) VALUES (3082, " & Cd & ", 3082, 1, " & Cd & ", 100)")
        Next
        Dim BP As New EventoFolhaDePagamentoFuncionarioBP(Enumerador.ModuloSistema.PainelControle, BancoFixture.Usuario())

        Assert.Equal(3083, BP.Consultar(CdPessoaUsuaria:=1, NoRecebimento:=3083).Single().CdFolhaDePagamento)
    End Sub

    ''' <summary>
    ''' Two card administrators' contracts (3084, 3085) deleted together are gone.
    ''' </summary>
    <Fact>
    Public Sub ExcluirListaDeContratosDeAdministradoraApagaOsContratos()
        For Each Cd As Integer In {3084, 3085}
            Banco.Executar("INSERT INTO ContratoAdministradoraCartao (Cd_AdministradoraCartao, Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta) VALUES (" & Cd & ", 1, 1, 3084, " & Cd & ")")
        Next
        Dim BP As New ContratoAdministradoraCartaoBP(Enumerador.ModuloSistema.Padrao, BancoFixture.Usuario())

        BP.Excluir(New List(Of ContratoAdministradoraCartaoBO) From {BP.Obter(3084, 1), BP.Obter(3085, 1)})

        Assert.Equal(0, CInt(Consultar("SELECT COUNT(*) FROM ContratoAdministradoraCartao WHERE Cd_AdministradoraCartao IN (3084, 3085)")))
    End Sub

    ''' <summary>
    ''' Bank 3086's account 3086 at agency 3087 is found by bank, agency and account.
    ''' </summary>
    <Fact>
    Public Sub ObterContaBancariaDaDespesaPorBancoEAgencia()
        Banco.Executar("INSERT INTO Banco (Cd_Banco, Nm_Banco) VALUES (3086, 'BANCO 3086')")
        Banco.Executar("INSERT INTO ConBan (Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta, Nm_Correntista) VALUES (1, 3086, 3087, 3086, 'POSTO 3086')")
        ' The tests' user may look expenses up (read again from its row).
        Banco.Executar("UPDATE Usuario SET FlMDespesas_C = '1' WHERE Cd_PessoaUsuaria = 1 AND Cd_Usuario = 1")
        Contexto.UsuarioBO = Nothing
        Dim BP As New DespesaBP(Enumerador.ModuloSistema.Gestao, BancoFixture.Usuario())

        Assert.Equal("POSTO 3086", BP.ObterConBan(1, 3086, 3087, 3086)?.NmCorrentista)
    End Sub

    ''' <summary>
    ''' Bill 3110 of expense 3111 is found by company and number, alone with its situation and as a list.
    ''' </summary>
    <Fact>
    Public Sub ContaAPagarDaDespesaPorEmpresaENumero()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3110, 'FORNECEDOR 3110', 2)")
        Banco.Executar("INSERT INTO TipoContaAPagar (Cd_TipoContaAPagar, Ds_ContaAPagar) VALUES (3110, 'DESPESA')")
        Banco.Executar("INSERT INTO ContaAPagar (Cd_PessoaUsuaria, No_ContasAPagar, Cd_Pessoa, Cd_TipoContaAPagar, Cd_FPag, No_Situacao, Vl_Debito) VALUES (1, 3110, 3110, 3110, 1, 1, 80)")
        Banco.Executar("INSERT INTO ContaAPagarDeDespesa (Cd_PessoaUsuaria, No_ContasAPagar, No_Despesa) VALUES (1, 3110, 3111)")
        Banco.Executar("UPDATE Usuario SET FlMDespesas_C = '1' WHERE Cd_PessoaUsuaria = 1 AND Cd_Usuario = 1")
        Contexto.UsuarioBO = Nothing
        Dim BP As New DespesaBP(Enumerador.ModuloSistema.Gestao, BancoFixture.Usuario())

        Assert.Equal("PENDENTE", BP.ObterContaAPagar(1, 3110).DsSituacao)
        Assert.Equal(3111, BP.ConsultarContaAPagar(1, 3110).Single().NoSeqDespesa)
    End Sub

    ''' <summary>
    ''' A commitment with a text identifier ("A12") is saved with its item.
    ''' </summary>
    <Fact>
    Public Sub EmpenhoComIdentificadorDeTextoSalvaComSeuItem()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3080, 'PREFEITURA 3080', 2)")
        Dim BP As New EmpenhoBP(Enumerador.ModuloSistema.Contas_A_Receber, BancoFixture.Usuario())
        Dim Empenho As EmpenhoBO = BP.Novo()
        With Empenho
            .CdPessoaUsuaria = 1 : .CdCliente = 3080 : .IdEmpenho = "A12"
            .DtEmissao = New Date(2024, 5, 10) : .NoSituacao = 2 : .VlTotal = 500D
        End With

        BP.Salvar(Empenho)
        BP.SalvarItemEmpenho(1, "A12", 1, BancoFixture.CdProduto, 3080, 100D, 5D)

        Assert.Equal("PREFEITURA 3080", Assert.Single(BP.Consultar(3080, 1, IdEmpenho:="A12")).NmPessoa)
        Assert.Equal(500D, Assert.Single(BP.ConsultarItemEmpenho(1, "A12", 3080)).VlTotal)
    End Sub

    ''' <summary>
    ''' All the items of a commitment saved again, then deleted, by the three-argument
    ''' overloads, which go on after their item query has closed the connection.
    ''' </summary>
    <Fact>
    Public Sub SalvarEExcluirTodosOsItensDoEmpenho()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3081, 'PREFEITURA 3081', 2)")
        Banco.Executar("INSERT INTO Empenho (Cd_Cliente, Cd_PessoaUsuaria, Id_Empenho, Dt_Emissao, No_Situacao, Vl_Total) VALUES (3081, 1, 'B7', '2024-05-10', 2, 300)")
        Banco.Executar("INSERT INTO ItemEmpenho (Cd_Cliente, Cd_PessoaUsuaria, Id_Empenho, No_Item, Cd_Produto, Qt_Unidade, Vl_Unitario) VALUES (3081, 1, 'B7', 1, 10, 20, 5), (3081, 1, 'B7', 2, 10, 40, 5)")
        Dim BP As New EmpenhoBP(Enumerador.ModuloSistema.Contas_A_Receber, BancoFixture.Usuario())

        BP.SalvarItemEmpenho(1, "B7", 3081)
        Assert.Equal(2, BP.ConsultarItemEmpenho(1, "B7", 3081).Count)
        BP.ExcluirItemEmpenho(1, "B7", 3081)

        Assert.Empty(BP.ConsultarItemEmpenho(1, "B7", 3081))
    End Sub

    ''' <summary>
    ''' An import of the TEF statement that brings no new record ends without error.
    ''' </summary>
    <Fact>
    Public Sub ExtratoTefSemRegistrosNovosNaoFalha()
        Call New ExtratoTefBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario()).SalvarLocal(New List(Of ExtratoTEFBO))
    End Sub

    ''' <summary>
    ''' A station of its own (3090) whose daily closing posts invoice surcharges and lost defaults:
    ''' rebuilding its management ledger for 2024-06-03 to 2024-06-04 posts each day's surcharges
    ''' (12.50 and 7.50) on the surcharge account and a receivable of 500.00 marked insolvent on the
    ''' 4th, nothing of it received, as a loss of 500.00 on the default account.
    ''' </summary>
    <Fact>
    Public Sub FechamentoDiarioLancaAcrescimosEInadimplenciaNaContaGerencial()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (3090, 'CLIENTE 3090')")
        Banco.Executar("INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Cd_ContaContAcreFatura, Cd_ContaGerencialInadiplencia, Ic_LancarInadiplenciaPerdidaNoFechamentoDiario) VALUES (3090, '4731800', 3091, 3092, 1)")
        Banco.Executar("INSERT INTO TipoContaAReceber (Cd_TipoContaAReceber, Nm_ContaReceber) VALUES (30, 'DUPLICATA 30')")
        Banco.Executar("INSERT INTO ContaAReceber (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Pessoa, Cd_TipoContaAReceber, Vl_Debito, Vl_AcrPag, Dt_Lanc, Dt_IncInsoluvel) " &
                       "VALUES (3090, 3090, 3090, 30, 100, 12.50, '2024-06-03', NULL), (3090, 3091, 3090, 30, 100, 7.50, '2024-06-04', NULL), (3090, 3092, 3090, 30, 500, NULL, '2024-05-10', '2024-06-04')")
        Dim BP As New LanContaGerencialBP(Enumerador.ModuloSistema.Administracao, BancoFixture.Usuario())

        BP.AtualizarLancamentosEmContaGerencial(3090, "", New Date(2024, 6, 3), New Date(2024, 6, 4))

        Assert.Equal(12.5D, CDec(Consultar("SELECT Vl_Lancamento FROM LanContaGerencial WHERE Cd_PessoaUsuaria = 3090 AND Cd_ContaGerencial = 3091 AND Dt_Lancamento = '2024-06-03'")))
        Assert.Equal(7.5D, CDec(Consultar("SELECT Vl_Lancamento FROM LanContaGerencial WHERE Cd_PessoaUsuaria = 3090 AND Cd_ContaGerencial = 3091 AND Dt_Lancamento = '2024-06-04'")))
        Assert.Equal(500D, CDec(Consultar("SELECT Vl_Lancamento FROM LanContaGerencial WHERE Cd_PessoaUsuaria = 3090 AND Cd_ContaGerencial = 3092 AND Dt_Lancamento = '2024-06-04'")))
    End Sub

    ''' <summary>
    ''' Points earned on note 3094 by the account of vehicle ABC1234, launched by attendant 3095: the
    ''' entry found by the note tells the account's loyalty client (3094), not the attendant.
    ''' </summary>
    <Fact>
    Public Sub LancamentoDeFidelidadePorVeiculoTrazOClienteDaConta()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (3094, 'CLIENTE FIEL 3094'), (3095, 'FRENTISTA 3095')")
        Banco.Executar("INSERT INTO ContaFidelidade (Cd_ContaFidelidade, Cd_ClienteFidelidade, Cd_Veiculo) VALUES (3094, 3094, 'ABC1234')")
        Banco.Executar("INSERT INTO LancamentoPontoProgramaFidelidade (No_LancamentoPontoProgramaFidelidade, Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Dt_Emissao, Cd_ContaFidelidade, Cd_Funcionario, Qt_Ponto, Qt_Saldo, Vl_Compra) " &
                       "VALUES (3094, 1, 1, 3094, '2024-06-05', 3094, 3095, 50, 50, 250)")
        Dim BP As New LancamentoPontoProgramaFidelidadeBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        Dim Lancamento As LancamentoPontoProgramaFidelidadeBO = BP.LancamentoProgramaFidelidadePorVeiculo(1, 1, 3094, New Date(2024, 6, 5))

        Assert.Equal("ABC1234", Lancamento.CdVeiculo)
        Assert.Equal(3094, Lancamento.CdClienteFidelidade)
        Assert.Equal("CLIENTE FIEL 3094", Lancamento.NmClienteFidelidade)
    End Sub

    ''' <summary>
    ''' Authorised discount 3112, listed among those in progress for its program, is confirmed from that list.
    ''' </summary>
    <Fact>
    Public Sub DescontoEmAndamentoConfirmadoDaLista()
        Banco.Executar("INSERT INTO DescontoFidelidadeAdministradora (Cd_PessoaUsuaria, Cd_DescontoFidelidadeAdministradora, Cd_ProgramaFidelidadeAdministradora, No_Status, Ds_IdentificacaoVenda, Vl_Compra, Vl_Desconto) " &
                       "VALUES (1, 3112, 3112, 3, 'VENDA 3112', 100, 5)")
        Dim BP As New DescontoFidelidadeAdministradoraBP(Enumerador.ModuloSistema.Administrador, BancoFixture.Usuario())
        Dim Desconto As DescontoFidelidadeAdministradoraBO = BP.ConsultarDescontoFidelidadeAdministradoraEmAndamento(1, 3112, 0, 0, 0).Single()

        Desconto.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
        Desconto.NoStatus = 5
        BP.Alterar(Desconto)

        Assert.Equal(5, CInt(Consultar("SELECT No_Status FROM DescontoFidelidadeAdministradora WHERE Cd_PessoaUsuaria = 1 AND Cd_DescontoFidelidadeAdministradora = 3112")))
    End Sub

    ''' <summary>
    ''' Two bills' payments (3096, 3097) summed into one bank entry: deleting one of them
    ''' (PagamentoDeContaBP.Excluir) is refused, and the payment stays.
    ''' </summary>
    <Fact>
    Public Sub PagamentoSomadoNoMesmoLancamentoBancarioNaoEExcluido()
        Banco.Executar("INSERT INTO PagamentoDeConta (Cd_PessoaUsuaria, Cd_Pagamento, No_ContasAPagar, Ic_Sincronizado) VALUES (1, 3096, 3096, 0), (1, 3097, 3097, 0)")
        Banco.Executar("INSERT INTO PagamentoPorLanCcBancaria (Cd_PessoaUsuaria, Cd_Pagamento, No_LanCcBancaria) VALUES (1, 3096, 3096), (1, 3097, 3096)")
        Dim BP As New PagamentoDeContaBP(Enumerador.ModuloSistema.Compras, BancoFixture.Usuario())
        Dim Pagamento As PagamentoDeContaBO = BP.Obter(3096, 1, 3096)
        Pagamento.NoEdicaoObjeto = Enumerador.TipoEdicao.Exclusao

        Assert.Throws(Of ErroValidacaoException)(Sub() BP.Excluir(Pagamento))

        Assert.Equal(1, CInt(Consultar("SELECT COUNT(*) FROM PagamentoDeConta WHERE Cd_PessoaUsuaria = 1 AND Cd_Pagamento = 3096")))
    End Sub

    ''' <summary>
    ''' The card receivables job of station 3041 leaves the daily card movement of another
    ''' station (3042) as it is.
    ''' </summary>
    <Fact>
    Public Sub AtualizarRecebiveisDeCartaoMantemOMovimentoDeOutraEmpresa()
        Banco.Executar("INSERT INTO MovimentoDiarioRecebivelCartao (Cd_PessoaUsuaria, Cd_AdministradoraCartao, Cd_BandeiraCartao, Dt_Movimento, Vl_Venda) VALUES (3042, 1, 1, '2024-05-10', 80)")
        Banco.Executar("INSERT INTO ParametroModoControleVendaCartao (Cd_PessoaUsuaria, No_ModoControleVendaCartao, Dt_Inicial) VALUES (3041, 2, '2024-01-01')")
        Dim BP As New FechamentoCartaoBandeiraBP(Enumerador.ModuloSistema.Desktop, BancoFixture.Usuario())
        Dim Avisos(4) As String

        Assert.True(BP.AtualizarMovimentoDiarioRecebivelCartao(3041, Avisos(0), Avisos(1), Avisos(2), Avisos(3), Avisos(4)))

        Assert.Equal(80D, CDec(Consultar("SELECT Vl_Venda FROM MovimentoDiarioRecebivelCartao WHERE Cd_PessoaUsuaria = 3042")))
    End Sub

    ''' <summary>
    ''' An instalment of 150.00 credited at 145.00, then the bank entry corrected to 140.00:
    ''' the next run of the job brings the receivable to 140.00 received.
    ''' </summary>
    <Fact>
    Public Sub AtualizarRecebiveisDeCartaoSegueOLancamentoBancarioCorrigido()
        Banco.Executar("INSERT INTO ParametroModoControleVendaCartao (Cd_PessoaUsuaria, No_ModoControleVendaCartao, Dt_Inicial) VALUES (3043, 2, '2024-01-01')")
        Banco.Executar("INSERT INTO FechamentoCartao (Cd_PessoaUsuaria, Cd_FechamentoCartao, Cd_AdministradoraCartao, Dt_FechamentoCartao) VALUES (3043, 3043, 1, '2024-05-10')")
        Banco.Executar("INSERT INTO FechamentoCartaoBandeira (Cd_PessoaUsuaria, Cd_FechamentoCartao, Cd_BandeiraCartao, Vl_Venda) VALUES (3043, 3043, 1, 150)")
        Banco.Executar("INSERT INTO LanCcBancaria (Cd_PessoaUsuaria, No_LanCcBancaria, Vl_Lancamento) VALUES (3043, 3043, 145)")
        Banco.Executar("INSERT INTO ParcelaFechamentoCartaoBandeira (Cd_PessoaUsuaria, Cd_FechamentoCartao, Cd_BandeiraCartao, No_Parcela, Dt_CreditoBanco, Vl_Venda, No_LanCcBancaria) VALUES (3043, 3043, 1, 1, '2024-06-10', 150, 3043)")
        Dim BP As New FechamentoCartaoBandeiraBP(Enumerador.ModuloSistema.Desktop, BancoFixture.Usuario())
        Dim Avisos(4) As String
        Assert.True(BP.AtualizarMovimentoDiarioRecebivelCartao(3043, Avisos(0), Avisos(1), Avisos(2), Avisos(3), Avisos(4)))
        Banco.Executar("UPDATE LanCcBancaria SET Vl_Lancamento = 140 WHERE Cd_PessoaUsuaria = 3043 AND No_LanCcBancaria = 3043")

        Assert.True(BP.AtualizarMovimentoDiarioRecebivelCartao(3043, Avisos(0), Avisos(1), Avisos(2), Avisos(3), Avisos(4)))

        Assert.Equal(140D, CDec(Consultar("SELECT Vl_Recebido FROM RecebivelCartao WHERE Cd_PessoaUsuaria = 3043")))
    End Sub

    ''' <summary>
    ''' A cheque whose CMC7 is already on receipt 3075 brought again on a new receipt (3076)
    ''' is refused, and the new receipt is not written.
    ''' </summary>
    <Fact>
    Public Sub ChequeComCmc7JaLancadoERecusado()
        Const Cmc7 As String = "341000120180030751600003075124"
        Banco.Executar("INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Nm_TipoRecebimento, Fl_eCheque, Fl_DigCmc7, Fl_AceitarValorPositivo, Fl_AceitarDataAtual) VALUES (1, 9, 75, 'CHEQUE 3075', 1, 1, 1, 1)")
        Banco.Executar("INSERT INTO Recebimento (Cd_PessoaUsuaria, No_Recebimento, Cd_TipoRecebimento, Cd_Cmc7Rec, Dt_Recebimento, Dt_Lancamento, Vl_Recebimento) VALUES (1, 3075, 75, '" & Cmc7 & "', '2024-05-02', '2024-05-02', 120)")
        Banco.Executar("UPDATE EmpresaUsuaria SET Dt_UltimoFechamento = '2024-04-30' WHERE Cd_PessoaUsuaria = 1")
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        Dim BP As New RecebimentoBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())
        Dim Recebimento As RecebimentoBO = BP.Novo()
        With Recebimento
            .CdPessoaUsuaria = 1
            .NoRecebimento = 3076
            .CdTipoRecebimento = 75
            .CdCmc7Rec = Cmc7
            .VlRecebimento = 120
            .VlAmortizacao = 120
            .DtRecebimento = Date.Today
            .DtLancamento = Date.Today
        End With

        Assert.Throws(Of ErroValidacaoException)(Function() BP.Incluir(Recebimento))

        Assert.Equal(0, CInt(Consultar("SELECT COUNT(*) FROM Recebimento WHERE Cd_PessoaUsuaria = 1 AND No_Recebimento = 3076")))
    End Sub

    ''' <summary>
    ''' Station 3077's card receivable of 100.00 (3.00 discount) falling due on 2024-06-10,
    ''' paid in two parts of 50.00 and 47.00: the reconciliation expects 97.00 that day, once.
    ''' </summary>
    <Fact>
    Public Sub ConciliacaoDeRecebiveisContaORecebivelPagoEmDuasVezesUmaVez()
        Banco.Executar("INSERT INTO RecebivelCartao (Cd_PessoaUsuaria, Cd_RecebivelCartao, Dt_Vencimento, Vl_AReceber, Vl_Desconto, Vl_JurosAntecipacao, Vl_Ajuste, Vl_Saldo) VALUES (3077, 3077, '2024-06-10', 100, 3, 0, 0, 0)")
        Banco.Executar("INSERT INTO BaixaRecebivelCartao (Cd_PessoaUsuaria, Cd_BaixaRecebivelCartao, Cd_RecebivelCartao, Dt_Recebimento, Vl_Recebido) VALUES (3077, 3077, 3077, '2024-06-10', 50), (3077, 3078, 3077, '2024-06-10', 47)")
        Dim BP As New RecebivelCartaoBP(Enumerador.ModuloSistema.Contas_Receber, BancoFixture.Usuario())

        Dim Dia As ConciliacaoRecebimentoVO = BP.ConciliacaoRecebimento(3077, New Date(2024, 6, 1), New Date(2024, 6, 30)).Single()

        Assert.Equal({10D, 97D, 0D}, {CDec(Dia.NoDia), Dia.VlRecebivel, Dia.VlRecebivelNaoRecebido})
    End Sub

    ''' <summary>
    ''' Deleting receita 3078 (items under sequence 3079) takes its own item and leaves the
    ''' item of receita 3079, whose sequence (3078) is the deleted receita's number.
    ''' </summary>
    <Fact>
    Public Sub ExcluirReceitaApagaSoOsSeusItens()
        Banco.Executar("INSERT INTO Receita (Cd_PessoaUsuaria, No_Receita, Cd_SeqReceita, Ds_Receita, Dt_Lancamento, Vl_Total) VALUES (1, 3078, 3079, 'RECEITA 3078', '2024-05-02', 40), (1, 3079, 3078, 'RECEITA 3079', '2024-05-02', 60)")
        Banco.Executar("INSERT INTO ItemReceita (Cd_PessoaUsuaria, Cd_SeqReceita, No_ItemReceita, Vl_Lancamento) VALUES (1, 3079, 1, 40), (1, 3078, 1, 60)")
        Dim BP As New ReceitaBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        BP.ExcluirReceita(BP.Obter(1, 3078))

        Assert.Equal(0, CInt(Consultar("SELECT COUNT(*) FROM ItemReceita WHERE Cd_PessoaUsuaria = 1 AND Cd_SeqReceita = 3079")))
        Assert.Equal(1, CInt(Consultar("SELECT COUNT(*) FROM ItemReceita WHERE Cd_PessoaUsuaria = 1 AND Cd_SeqReceita = 3078")))
    End Sub

    ''' <summary>
    ''' A returned cheque's redemption (3098), whose receipt it flagged as redeemed, given
    ''' to another client (3099) and saved again (ResgateDeChequeBP.Alterar): the change is stored,
    ''' not refused as a cheque already redeemed.
    ''' </summary>
    <Fact>
    Public Sub ResgateDeChequeAlteradoGuardaOOutroCliente()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3098, 'CLIENTE 3098', 1), (3099, 'CLIENTE 3099', 1)")
        Banco.Executar("INSERT INTO Cliente (Cd_Cliente, Cd_PessoaUsuaria) VALUES (3098, 1), (3099, 1)")
        Banco.Executar("INSERT INTO Recebimento (Cd_PessoaUsuaria, No_Recebimento, Cd_Cmc7Rec, Vl_Recebimento, Dt_Recebimento, Ic_Depositado) VALUES (1, 3098, '0013098000309800000000030980000', 150, '2024-05-02', 1)")
        Banco.Executar("INSERT INTO ContaAReceber (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Pessoa, Vl_Debito, Vl_Saldo) VALUES (1, 3098, 3098, 150, 150)")
        Banco.Executar("INSERT INTO ResgateDeCheque (Cd_PessoaUsuaria, Cd_ResgateDeCheque, Cd_Cliente, Cd_ContaAReceber, Dt_ResgateCheque, No_Recebimento, Ic_Sincronizado) VALUES (1, 3098, 3098, 3098, '2024-05-10', 3098, 0)")
        Dim BP As New ResgateDeChequeBP(Enumerador.ModuloSistema.Valor_Financeiro_ContasAPagar, BancoFixture.Usuario())
        Dim Resgate As ResgateDeChequeBO = BP.Obter(1, 3098)
        Resgate.CdCliente = 3099

        BP.Alterar(Resgate)

        Assert.Equal(3099, CInt(Consultar("SELECT Cd_Cliente FROM ResgateDeCheque WHERE Cd_PessoaUsuaria = 1 AND Cd_ResgateDeCheque = 3098")))
    End Sub

    ''' <summary>
    ''' A state (6603) listed by UFBP.Consultar, renamed and saved as a change: the new name
    ''' is stored, not refused as an outdated record.
    ''' </summary>
    <Fact>
    Public Sub UFConsultadaEAlteradaGuardaONome()
        Banco.Executar("INSERT INTO UF (Cd_UF, Ds_SiglaUF, Nm_UF) VALUES (6603, 'ZZ', 'UF 6603')")
        Dim BP As New UFBP(Enumerador.ModuloSistema.ERP_Financeiro, BancoFixture.Usuario())
        Dim UF As UFBO = BP.Consultar(CdUF:=6603).Single()
        UF.NmUF = "UF 6603 NOVA"
        UF.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar

        BP.Alterar(UF)

        Assert.Equal("UF 6603 NOVA", Consultar("SELECT Nm_UF FROM UF WHERE Cd_UF = 6603"))
    End Sub

    ''' <summary>
    ''' Voucher 6701 with no driver and no authoriser is read (ValeBP.Obter) and listed to
    ''' bill (ConsultarValeAFaturar) with "-" for both.
    ''' </summary>
    <Fact>
    Public Sub ValeSemMotoristaNemAutorizadorTrazTraco()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (6701, 'CAIXA 6701', 1), (6702, 'CLIENTE 6702', 1)")
        Banco.Executar("INSERT INTO Caixa (Cd_PessoaUsuaria, Cd_Caixa, Cd_Funcionario, Dt_Abertura, No_Sequencial) VALUES (1, 6701, 6701, '2024-06-03', 1)")
        Banco.Executar("INSERT INTO Vale (Cd_PessoaUsuaria, Cd_Vale, Cd_Caixa, Cd_Cliente, Dt_Vale, Vl_Vale) VALUES (1, 6701, 6701, 6702, '2024-06-03', 50)")
        Dim BP As New ValeBP(Enumerador.ModuloSistema.ValorFinancas, BancoFixture.Usuario())

        Assert.Equal("-", BP.Obter(1, 6701).NmMotorista)
        Assert.Equal("-", BP.ConsultarValeAFaturar(1, 6702).Single().NmPessoaAutorizou)
    End Sub

    ''' <summary>
    ''' Of two transport vehicles (6701, 6702), the search by plate brings only its own;
    ''' vehicle 6703 included with its code gets that code back.
    ''' </summary>
    <Fact>
    Public Sub VeiculoTransportadorPorPlacaEIncluidoComSeuCodigo()
        Banco.Executar("INSERT INTO VeiculoTransportador (Cd_VeiculoTransportador, Ds_Placa) VALUES (6701, 'VTA6701'), (6702, 'VTA6702')")
        Dim BP As New VeiculoTransportadorBP(Enumerador.ModuloSistema.Terraplenagem, BancoFixture.Usuario())
        Dim Veiculo As VeiculoTransportadorBO = BP.Novo()
        Veiculo.CdVeiculoTransportador = 6703
        Veiculo.DsPlaca = "VTA6703"

        Assert.Equal(6701, BP.Consultar(DsPlaca:="VTA6701").Single().CdVeiculoTransportador)
        Assert.Equal(6703, BP.Incluir(Veiculo))
    End Sub

    ''' <summary>
    ''' Card sale 6701 deleted alone (VendaCartaoBP.Excluir) is gone.
    ''' </summary>
    <Fact>
    Public Sub ExcluirVendaCartaoApagaAVenda()
        Banco.Executar("INSERT INTO BandeiraCartao (Cd_PessoaUsuaria, Cd_BandeiraCartao, Nm_BandeiraCartao) VALUES (1, 6701, 'BANDEIRA 6701')")
        Banco.Executar("INSERT INTO VendaCartao (Cd_PessoaUsuaria, Cd_VendaCartao, Cd_BandeiraCartao, No_Parcela, Vl_VendaCartao) VALUES (1, 6701, 6701, 1, 80)")
        Dim BP As New VendaCartaoBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        BP.Excluir(BP.Obter(1, 6701))

        Assert.Equal(0, CInt(Consultar("SELECT COUNT(*) FROM VendaCartao WHERE Cd_PessoaUsuaria = 1 AND Cd_VendaCartao = 6701")))
    End Sub

    ''' <summary>
    ''' The bank, collection-wallet and card records ask for the user's own flags (FlcBancos_C,
    ''' FlcCarCob_C, FlCCartao_C): the fixture's user, who may only look products up, is refused.
    ''' </summary>
    <Fact>
    Public Sub CadastrosDeBancoCarteiraECartaoPedemAFlagDoUsuario()
        Assert.Throws(Of ErroGenericoException)(Function() New BancoBP(Enumerador.ModuloSistema.Magis, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New CarCobBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New CartaoBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario()).Consultar())
    End Sub

    ''' <summary>
    ''' Bank accounts, payment terms, withdrawal collections, their checks, expenses and stock counts ask for the user's
    ''' own flags too (FlCConBan_C, FlMConPag_C, FlMColetaDeSangria_C, FlMConferenciaDeColetaDeSangria_C, FlMDespesas_C, FlMInventarioDeEstoque_C).
    ''' </summary>
    <Fact>
    Public Sub ContasPrazosColetasDeSangriaDespesasEInventariosPedemAFlagDoUsuario()
        Banco.Executar("UPDATE Usuario SET FlCConBan_C = NULL, FlMDespesas_C = NULL, FlMInventarioDeEstoque_C = NULL WHERE Cd_PessoaUsuaria = 1 AND Cd_Usuario = 1")
        Contexto.UsuarioBO = Nothing
        Assert.Throws(Of ErroGenericoException)(Function() New ConBanBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New ConPagBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New ColetaDeSangriaBP(Enumerador.ModuloSistema.Vendas, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New ConferenciaDeColetaDeSangriaBP(Enumerador.ModuloSistema.Posto, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New DespesaBP(Enumerador.ModuloSistema.Gestao, BancoFixture.Usuario()).Consultar())
        Assert.Throws(Of ErroGenericoException)(Function() New InventarioDeEstoqueBP(Enumerador.ModuloSistema.PontoDeVenda, BancoFixture.Usuario()).Consultar())
    End Sub

    ''' <summary>
    ''' Freight letter 6801, received and not billed, is offered for billing when no date range
    ''' is given (ConsultarCartaFreteAFaturar with both dates Nothing).
    ''' </summary>
    <Fact>
    Public Sub CartaFreteAFaturarSemPeriodoListaACarta()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (6801, 'CLIENTE FRETE 6801')")
        Banco.Executar("INSERT INTO TipoCartaFrete (Cd_TipoCartaFrete, Nm_TipoCartaFrete) VALUES (6801, 'FRETE 6801')")
        Banco.Executar("INSERT INTO Caixa (Cd_Caixa, Cd_Funcionario, Cd_PessoaUsuaria, Dt_Abertura, No_Sequencial) VALUES (6801, 6801, 1, '2024-05-10', 1)")
        Banco.Executar("INSERT INTO CartaFrete (Cd_PessoaUsuaria, Cd_SequencialCartaFrete, Cd_Cliente, Cd_TipoCartaFrete, Cd_Caixa, Ds_CartaFrete, No_SituacaoCartaFrete, Dt_Inclusao, Vl_CartaFrete) " &
                       "VALUES (1, 6801, 6801, 6801, 6801, '6801', 2, '2024-05-10', 900)")
        Banco.Executar("INSERT INTO Recebimento (Cd_PessoaUsuaria, No_Recebimento, Cd_SequencialCartaFrete, Vl_Recebimento) VALUES (1, 6801, 6801, 900)")
        Dim BP As New CartaFreteBP(Enumerador.ModuloSistema.ValorWindowns, BancoFixture.Usuario())

        Dim Carta As CartaFreteBO = BP.ConsultarCartaFreteAFaturar(1, 6801, Nothing, Nothing, 0).Single()

        Assert.Equal(900D, Carta.VlCartaFrete)
    End Sub

End Class
