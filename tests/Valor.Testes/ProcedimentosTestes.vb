Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' The jobs that rest on the stored procedures of the schema (BriviLio.sql), run through
''' their BPs as the back-office screens build them: their modules reach the ValorWindows database
''' (ValorWindowns.Config, here the fixture's database).
''' </summary>
<Collection("Banco")>
Public Class ProcedimentosTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    Private Function Consultar(ByVal DsComando As String) As List(Of Object())
        Dim Linhas As New List(Of Object())
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Using dr As SqlDataReader = New SqlCommand(DsComando, cnn).ExecuteReader()
                While dr.Read()
                    Dim Linha(dr.FieldCount - 1) As Object
                    dr.GetValues(Linha)
                    Linhas.Add(Linha)
                End While
            End Using
        End Using
        Return Linhas
    End Function

    ''' <summary>
    ''' KardexBP.AtualizaEstoqueKardex ends in Estoque_AtualizarEstoque: the ledger of a product (1000 in
    ''' at 5.00, 300 out, 500 in at 6.00) becomes one Estoque row a day with the running stock and
    ''' average cost, and the product gets its stock, average and last cost.
    ''' </summary>
    <Fact>
    Public Sub AtualizaEstoqueKardex()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 220, 'ETANOL')")
        Banco.Executar("INSERT INTO Kardex (Cd_Kardex, Cd_PessoaUsuaria, Cd_Produto, Dt_Movimento, Cd_TipoKardex, Cd_TipoMovimentoKardex, Qt_Unidade, Vl_Unitario) VALUES " &
                       "(201, 1, 220, '2024-05-02', 1, 10, 1000, 5.00), (202, 1, 220, '2024-05-03', 1, 20, 300, 5.89), (203, 1, 220, '2024-05-04', 1, 10, 500, 6.00)")

        Assert.True(New KardexBP(Enumerador.ModuloSistema.Gerencial, BancoFixture.Usuario()).AtualizaEstoqueKardex(1, New Date(2024, 5, 1)))

        Dim Estoque = Consultar("SELECT Qt_EstoqueInicial, Qt_Entradas, Qt_Saidas, Qt_EstoqueFinal, Vl_CustoMedioFinal FROM Estoque WHERE Cd_PessoaUsuaria = 1 AND Cd_Produto = 220 ORDER BY Dt_Movimento")
        Assert.Equal(3, Estoque.Count)
        Assert.Equal({0D, 1000D, 0D, 1000D, 5D}, Estoque(0).Select(Function(x) CDec(x)))
        Assert.Equal({1000D, 0D, 300D, 700D, 5D}, Estoque(1).Select(Function(x) CDec(x)))
        Assert.Equal({700D, 500D, 0D, 1200D, 5.4167D}, Estoque(2).Select(Function(x) CDec(x)))
        Assert.Equal({1200D, 5.4167D, 6D}, Consultar("SELECT Qt_Estoque, Vl_CustoMedio, Vl_UltimoCusto FROM Produto WHERE Cd_PessoaUsuaria = 1 AND Cd_Produto = 220")(0).Select(Function(x) CDec(x)))
    End Sub

    ''' <summary>
    ''' EstoqueBP.ContultarEstoquePorProduto runs Estoque_AtualizarEstoquePorProduto: the ledger after the
    ''' last fiscal closing (100 in, 40 out) gives the product's stock, 60.
    ''' </summary>
    <Fact>
    Public Sub ContultarEstoquePorProduto()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 221, 'DIESEL S10')")
        Banco.Executar("INSERT INTO Kardex (Cd_Kardex, Cd_PessoaUsuaria, Cd_Produto, Dt_Movimento, Cd_TipoKardex, Cd_TipoMovimentoKardex, Qt_Unidade, Vl_Unitario) VALUES " &
                       "(211, 1, 221, '2024-05-02', 1, 10, 100, 4.00), (212, 1, 221, '2024-05-03', 1, 20, 40, 4.99)")

        Assert.Equal(60D, New EstoqueBP(Enumerador.ModuloSistema.Estoque, BancoFixture.Usuario()).ContultarEstoquePorProduto(1, 221))

        Assert.Equal({100D, 60D}, Consultar("SELECT Qt_EstoqueFinal FROM Estoque WHERE Cd_PessoaUsuaria = 1 AND Cd_Produto = 221 ORDER BY Dt_Movimento").Select(Function(x) CDec(x(0))))
    End Sub

    ''' <summary>
    ''' ExtratoEletronicoCartaoEDIBP.AtualizaExtratoEletronicoCartaoEDI runs ExtratoEletronicoCartaoEDI_Processar:
    ''' the card administrator's two credits of one day to one account become one bank entry (97.50 +
    ''' 195.00), both summaries point at it, pConBan_AtualizaSaldo carries the balance on from the
    ''' entry before (1000) and the administrator's contract is created.
    ''' </summary>
    <Fact>
    Public Sub AtualizaExtratoEletronicoCartaoEDI()
        Banco.Executar("UPDATE EmpresaUsuaria SET Dt_UltimoFechamento = '2024-04-30' WHERE Cd_PessoaUsuaria = 1")
        Banco.Executar("INSERT INTO ConBan (Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta, Nm_Correntista) VALUES (1, 341, 1234, 200, 'POSTO')")
        Banco.Executar("INSERT INTO LanCcBancaria (Cd_PessoaUsuaria, No_LanCcBancaria, Cd_Banco, Cd_Agencia, Cd_Conta, Cd_TipoLanCCBancaria, Dt_LanPrevisto, Vl_Lancamento, Vl_Saldo) VALUES (1, 290, 341, 1234, 200, 1, '2024-04-30', 1000, 1000)")
        For Each Resumo In {"201, 97.50", "202, 195.00"}
            Banco.Executar("INSERT INTO ResumoEletronicoCartaoEDI (Cd_PessoaUsuaria, Cd_AdministradoraCartaoEDI, Cd_BandeiraCartaoEDI, No_Banco, No_Agencia, No_Conta, No_TipoResumoVenda, Dt_ResumoVenda, Dt_Credito, Tx_Comissao, Id_ResumoEletronicoCartaoEDI, Vl_Liquido) " &
                           "VALUES (1, 6, 501, 341, 1234, 200, 2, '2024-05-02', '2024-05-03', 2.5, " & Resumo & ")")
        Next

        Call New ExtratoEletronicoCartaoEDIBP(Enumerador.ModuloSistema.EDI, BancoFixture.Usuario()).AtualizaExtratoEletronicoCartaoEDI(1)

        Dim Lancamento = Assert.Single(Consultar("SELECT No_LanCcBancaria, Vl_Lancamento, Vl_Saldo, Ds_Historico FROM LanCcBancaria WHERE Cd_PessoaUsuaria = 1 AND Cd_Conta = 200 AND No_LanCcBancaria <> 290"))
        Assert.Equal({292.5D, 1292.5D}, {CDec(Lancamento(1)), CDec(Lancamento(2))})
        Assert.Equal("EE.SAFRAPAY - ALELO VOUCHER", Lancamento(3))
        Assert.All(Consultar("SELECT No_LanCcBancaria FROM ResumoEletronicoCartaoEDI WHERE Cd_PessoaUsuaria = 1 AND No_Conta = 200"), Sub(x) Assert.Equal(Lancamento(0), x(0)))
        Assert.Single(Consultar("SELECT * FROM ContratoEDI WHERE Cd_PessoaUsuaria = 1 AND Cd_AdministradoraCartaoEDI = 6 AND Cd_BandeiraCartaoEDI = 501"))
    End Sub

    ''' <summary>
    ''' LmcBP.GerarLmcParaTodosProdutos recomputes the stock of each piping system with
    ''' pLmc_CalcularEstoqueSistemaTubulacao: the day of the fuel book gets its piping system's row, the
    ''' 100 litres sold as its outflow and its stock balanced, and the product its book page.
    ''' </summary>
    <Fact>
    Public Sub GerarLmcParaTodosProdutos()
        Dim DtLmc As Date = Date.Today.AddDays(-1)
        Dim Dia = Function(x As Date) "'" & x.ToString("yyyy-MM-dd") & "'"
        Banco.Executar("UPDATE EmpresaUsuaria SET Dt_UltimoFechamento = " & Dia(DtLmc.AddDays(-1)) & " WHERE Cd_PessoaUsuaria = 1")
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Fl_VendBomba, Ic_Ativo, No_Tipo) VALUES (1, 222, 'GASOLINA ADITIVADA', 1, 1, 2)")
        Banco.Executar("INSERT INTO SisTubulacao (Cd_PessoaUsuaria, Cd_SisTubulacao, Cd_Produto, Ic_Ativo, Nm_SisTubulacao) VALUES (1, 220, 222, 1, 'GA')")
        Banco.Executar("INSERT INTO Tanque (Cd_PessoaUsuaria, No_Tanque, Cd_SisTubulacao, Cd_Produto, Qt_Capacidade) VALUES (1, 220, 220, 222, 15000)")
        Banco.Executar("INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Produto, Cd_SisTubulacao, Dt_Termino, Qt_Litros, Vl_Preco, Vl_Total, Ic_Afericao, Ic_Baixado) " &
                       "VALUES (221, 1, 222, 220, " & Dia(DtLmc) & ", 100, 6.00, 600.00, 0, 1)")

        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.ValorPostoCombustivel, BancoFixture.Usuario(), 1)
        Assert.True(New LmcBP(Enumerador.ModuloSistema.ModuloBC, BancoFixture.Usuario()).GerarLmcParaTodosProdutos(1, DtLmc, True, False, ""))

        Dim Dia1 = Assert.Single(Consultar("SELECT Qt_EstoqueAnt, Qt_Entradas, Qt_Sobras, Qt_Saidas, Qt_Perdas, Qt_Estoque FROM EstoqueSisTubulacao WHERE Cd_PessoaUsuaria = 1 AND Cd_SisTubulacao = 220 AND Dt_Estoque = " & Dia(DtLmc))).Select(Function(x) CDec(x)).ToArray()
        Assert.Equal(100D, Dia1(3))
        Assert.Equal(Dia1(0) + Dia1(1) + Dia1(2) - Dia1(3) - Dia1(4), Dia1(5))
        Assert.Equal(600D, CDec(Assert.Single(Consultar("SELECT Vl_VendasDia FROM Lmc WHERE Cd_PessoaUsuaria = 1 AND Cd_Produto = 222 AND Dt_Lmc = " & Dia(DtLmc)))(0)))
    End Sub

    ''' <summary>
    ''' KardexBP.ConferirCalculoEstoque checks the stock rows from a date on: a product whose final stock
    ''' (118) isn't its stock before the date (100) plus the entries (50) less the exits (30) is named with
    ''' the difference, 2 (company 9, so no other product's stock is checked).
    ''' </summary>
    <Fact>
    Public Sub ConferirCalculoEstoque()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (9, 230, 'OLEO')")
        Banco.Executar("INSERT INTO Estoque (Cd_PessoaUsuaria, Cd_Produto, Cd_TipoKardex, Dt_Movimento, Qt_EstoqueInicial, Qt_Entradas, Qt_Saidas, Qt_EstoqueFinal) VALUES " &
                       "(9, 230, 1, '2024-04-30', 0, 100, 0, 100), (9, 230, 1, '2024-05-02', 100, 50, 30, 118)")

        Dim DsErro As String = New KardexBP(Enumerador.ModuloSistema.Gerencial, BancoFixture.Usuario()).ConferirCalculoEstoque(9, New Date(2024, 5, 1))

        Assert.Matches("produto:OLEO,encontrado diferença de:2[.,]0 ", DsErro)
    End Sub

    ''' <summary>
    ''' ItemTransfEmbalagemBO.Incluir moves stock from one package to another: 10 units of the product
    ''' priced 2.50 leave through one ledger entry, 5 units of the other come in through another at 5.00
    ''' (the 25.00 spread over them), and the item is stored with both entries.
    ''' </summary>
    <Fact>
    Public Sub IncluirTransferenciaDeEmbalagem()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 231, 'OLEO 1L'), (1, 232, 'OLEO CX 5L')")
        Banco.Executar("INSERT INTO PrecoProduto (Cd_PessoaUsuaria, Cd_Produto, Vl_Preco) VALUES (1, 231, 2.50)")
        Dim BP As New ItemTransfEmbalagemBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario())
        Dim Item As ItemTransfEmbalagemBO = BP.Novo()
        With Item
            .CdPessoaUsuaria = 1 : .NoTransferencia = 230
            .CdProdutoBaixa = 231 : .QtUnidadeBaixa = 10
            .CdProdutoEntrada = 232 : .QtUnidadeEntrada = 5
        End With

        BP.BDados.AbrirConexao()
        Try
            Item.Incluir(BP.BDados)
        Finally
            BP.BDados.FecharConexao()
        End Try

        Dim Kardex = Assert.Single(Consultar("SELECT Cd_KardexBaixa, Cd_KardexEntrada FROM ItemTransfEmbalagem WHERE Cd_PessoaUsuaria = 1 AND No_Transferencia = 230"))
        Dim Movimento = Function(x As Object) Assert.Single(Consultar("SELECT Cd_Produto, Qt_Unidade, Vl_Unitario FROM Kardex WHERE Cd_PessoaUsuaria = 1 AND Cd_Kardex = " & CInt(x))).Select(Function(y) CDec(y))
        Assert.Equal({231D, 10D, 2.5D}, Movimento(Kardex(0)))
        Assert.Equal({232D, 5D, 5D}, Movimento(Kardex(1)))
    End Sub

    ''' <summary>
    ''' ItemNotaEntradaBP.ConsultarItemNotaEntradaVlUnitNota lists the items of a purchase entry: the item
    ''' gets its unit value from its total over its quantity (10.00 for 2 units, 5.00) and comes back with
    ''' its product's name and its operation's description.
    ''' </summary>
    <Fact>
    Public Sub ConsultarItemNotaEntradaVlUnitNota()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 9320, 'OLEO')")
        Banco.Executar("INSERT INTO ItemNotaEntrada (Cd_PessoaUsuaria, No_Entrada, No_Item, Cd_ProdutoItem, Cd_Operacao, Qt_UnidadeItem, Vl_TotalItem) VALUES (1, 9320, 1, 9320, 10, 2, 10.00)")

        Dim Item As ItemNotaEntradaBO = Assert.Single(New ItemNotaEntradaBP(Enumerador.ModuloSistema.NFE, BancoFixture.Usuario()).ConsultarItemNotaEntradaVlUnitNota(1, 9320))

        Assert.Equal({"OLEO", "COMPRA P/REVENDA"}, {Item.NmProdutoItem, Item.DsOperacao})
        Assert.Equal(5D, CDec(Assert.Single(Consultar("SELECT Vl_UnitNota FROM ItemNotaEntrada WHERE Cd_PessoaUsuaria = 1 AND No_Entrada = 9320"))(0)))
    End Sub

    ''' <summary>
    ''' A sale line saved alone with ItemNotaSaidaBP.Salvar is written with the stock movement of its 2
    ''' units; loaded back with Consultar and deleted with Excluir, the line and its movement are both gone.
    ''' </summary>
    <Fact>
    Public Sub SalvarEExcluirItemDaNotaComMovimentoDeEstoque()
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Dt_Emissao) VALUES (1, 1, 9330, '2024-05-20')")
        Dim BP As New ItemNotaSaidaBP(Enumerador.ModuloSistema.moFechamento, BancoFixture.Usuario())
        Dim Item As ItemNotaSaidaBO = BP.Novo()
        With Item
            .CdPessoaUsuaria = 1 : .CdTipoNF = 1 : .NoNota = 9330 : .NoItem = 1
            .CdProduto = 10 : .CdOperacao = 10 : .QtUnidade = 2 : .VlUnitVenda = 5.89D
        End With

        BP.Salvar(Item)

        Dim CdKardex As Integer = CInt(Assert.Single(Consultar("SELECT Cd_Kardex FROM ItemNotaSaida WHERE Cd_PessoaUsuaria = 1 AND Cd_TipoNF = 1 AND No_Nota = 9330"))(0))
        Assert.Equal({10D, 2D}, Assert.Single(Consultar("SELECT Cd_Produto, Qt_Unidade FROM Kardex WHERE Cd_PessoaUsuaria = 1 AND Cd_Kardex = " & CdKardex)).Select(Function(x) CDec(x)))

        BP.Excluir(Assert.Single(BP.Consultar(1, 1, 1, 9330)))

        Assert.Empty(Consultar("SELECT * FROM ItemNotaSaida WHERE Cd_PessoaUsuaria = 1 AND Cd_TipoNF = 1 AND No_Nota = 9330"))
        Assert.Empty(Consultar("SELECT * FROM Kardex WHERE Cd_PessoaUsuaria = 1 AND Cd_Kardex = " & CdKardex))
    End Sub

    ''' <summary>
    ''' A surplus (type 11, entered at 4.50) on a day that has no Estoque row yet takes the
    ''' last purchase's cost (5.00) in the same Estoque_AtualizarEstoque run, so that day's entry cost
    ''' and average stay 5.00.
    ''' </summary>
    <Fact>
    Public Sub AtualizaEstoqueKardexRepreciaSobraDeDiaSemEstoque()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 225, 'GASOLINA ADITIVADA')")
        Banco.Executar("INSERT INTO Kardex (Cd_Kardex, Cd_PessoaUsuaria, Cd_Produto, Dt_Movimento, Cd_TipoKardex, Cd_TipoMovimentoKardex, Qt_Unidade, Vl_Unitario) VALUES " &
                       "(5251, 1, 225, '2024-06-03', 1, 10, 1000, 5.00), (5252, 1, 225, '2024-06-04', 1, 11, 100, 4.50)")

        Assert.True(New KardexBP(Enumerador.ModuloSistema.Gerencial, BancoFixture.Usuario()).AtualizaEstoqueKardex(1, New Date(2024, 6, 1)))

        Assert.Equal(5D, CDec(Assert.Single(Consultar("SELECT Vl_Unitario FROM Kardex WHERE Cd_PessoaUsuaria = 1 AND Cd_Kardex = 5252"))(0)))
        Assert.Equal({5D, 5D}, Assert.Single(Consultar("SELECT Vl_CustoMedioEntrada, Vl_CustoMedioFinal FROM Estoque WHERE Cd_PessoaUsuaria = 1 AND Cd_Produto = 225 AND Dt_Movimento = '2024-06-04'")).Select(Function(x) CDec(x)))
    End Sub

End Class
