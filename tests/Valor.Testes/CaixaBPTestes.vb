Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO
Imports Xunit

''' <summary>
''' The cash desk of a station of our own (nozzle 6 on piping system 1 with tank 3,
''' fuel sales, attendants), as the program's screens run it on the POS web app's database: a
''' shift opened by CaixaBP.AbrirCaixa, fuel sales paid in it, a withdrawal, the posting to the
''' general cash book and the closing, the daily closing. Each job opens its own attendant's shift.
''' </summary>
<Collection("Banco")>
Public Class CaixaBPTestes

    Private ReadOnly Banco As BancoFixture
    Private Shared _postoCadastrado As Boolean

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        If _postoCadastrado Then Return
        _postoCadastrado = True
        ' The station's cash desk rows, as its user enters them (see the README, Database).
        For Each CdFuncionario In {521, 522, 523, 524}
            Banco.Executar(String.Format("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES ({0}, 'FRENTISTA {0}', 1)", CdFuncionario))
            Banco.Executar(String.Format("INSERT INTO Funcionario (Cd_Funcionario, Cd_PessoaUsuaria, Dt_Admissao) VALUES ({0}, 1, '2020-01-01')", CdFuncionario))
        Next
        Banco.Executar("INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Nm_TipoRecebimento, Fl_AceitarValorPositivo, Fl_AceitarDataAtual, Fl_PermitidoTroco) VALUES (1, 9, 5, 'DINHEIRO', 1, 1, 1)")
        Banco.Executar("INSERT INTO TipoSangria (Cd_PessoaUsuaria, Cd_TipoSangria, Nm_TipoSangria, Ic_Ativo, Ic_PermitidoEspecie) VALUES (1, 1, 'COFRE', 1, 1)")
        Banco.Executar("INSERT INTO SisTubulacao (Cd_PessoaUsuaria, Cd_SisTubulacao, Nm_SisTubulacao, Cd_Produto) VALUES (1, 1, 'GASOLINA', 10)")
        Banco.Executar("INSERT INTO Tanque (Cd_PessoaUsuaria, No_Tanque, Cd_SisTubulacao, Cd_Produto) VALUES (1, 3, 1, 10)")
        Banco.Executar("INSERT INTO Bico (Cd_Bico, Cd_PessoaUsuaria, Cd_Produto, Cd_SisTubulacao, Ds_Bico, De_EnderecoLogicoBico, No_TipoControleResponsabilidade) VALUES (6, 1, 10, 1, '06', '06', 2)")
    End Sub

    Private Shared Function Modulo() As Enumerador.ModuloSistema
        Return Enumerador.ModuloSistema.ValorPosSitef
    End Function

    Private Function Consultar(ByVal DsComando As String) As Object
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Return New SqlCommand(DsComando, cnn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>The attendant's shift of today, opened as the cash screen opens it.</summary>
    Private Function AbrirCaixa(ByVal CdFuncionario As Integer) As CaixaBO
        Contexto.ObterEmpresaUsuariaBO(Modulo(), BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        Dim BP As New CaixaBP(Modulo(), BancoFixture.Usuario())
        Dim Caixa As CaixaBO = BP.Novo()
        With Caixa
            .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
            .CdFuncionario = CdFuncionario
            .DtAbertura = Date.Today
            .HrAbertura = "06:00:00"
            .NoSequencial = 1
            .CdSituacao = 1
            .CdTipoCaixa = 1
        End With
        BP.AbrirCaixa(Caixa)
        Return Caixa
    End Function

    ''' <summary>A fuel sale of nozzle 6 in the shift, not yet paid.</summary>
    Private Sub Abastecimento(ByVal CdAbastecimento As Integer, ByVal CdCaixa As Integer, ByVal VlTotal As Decimal)
        Banco.Executar(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Produto, Cd_Caixa, Qt_Litros, Vl_Preco, Vl_Total, " &
                                     "Ic_Baixado, Ic_Afericao, Tp_OrigemRegistro, Dt_Termino, De_EnderecoLogicoBico) VALUES ({0}, 1, 6, 10, {1}, {2}, 5.5, {3}, 0, 0, 1, GETDATE(), '06')",
                                     CdAbastecimento, CdCaixa, VlTotal / 5.5D, VlTotal))
    End Sub

    <Fact>
    Public Sub AbrirCaixa()
        Dim Caixa As CaixaBO = AbrirCaixa(521)

        Assert.NotEqual(0, Caixa.CdCaixa)
        Assert.Equal(1, CInt(Consultar("SELECT Cd_Situacao FROM Caixa WHERE Cd_Funcionario = 521 AND Cd_Caixa = " & Caixa.CdCaixa)))
    End Sub

    ''' <summary>
    ''' A fuel sale paid in cash and one paid by card at the POS land in the shift as receipts of
    ''' their types, and the shift's totals add them up: the till report sums the two payment groups
    ''' once, and the type-2 cash summary (company flag NoTipoRelatorioAnaliticoDoCaixa) lists the cash.
    ''' </summary>
    <Fact>
    Public Sub RecebimentosEmDinheiroECartaoSomamNoCaixa()
        Dim CdCaixa As Integer = AbrirCaixa(522).CdCaixa
        Abastecimento(511, CdCaixa, 55D)
        Abastecimento(512, CdCaixa, 110D)
        Dim BP As New CaixaBP(Modulo(), BancoFixture.Usuario())

        BP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(1, "T1", CdCaixa, 511, 522, 5, "DINHEIRO", 5500, Nothing, 0, 0, False, 0, 0, "")
        ' The card: the terminal's pre-receipt and TEF transaction, then Sitef's confirmation.
        Dim NoRecebimento As Integer = New RecebimentoBP(Modulo(), BancoFixture.Usuario()).InluirRecebimentoDoPreAbastecimento(1, CdCaixa, "Pré-Abastecimento")
        Dim NoTransacaoTEF As Integer = New TransacaoTEFBP(Modulo(), BancoFixture.Usuario()).IncluirOuAlterarTransacaoTEF(1, 0, 2, 110D, Now, 512, NoRecebimento, CdCaixa, False)
        Banco.Executar("INSERT INTO LogSitefPos (Cd_PessoaUsuaria, No_LogSitefPos, No_TransacaoTEF, TERMINAL, REDE_AUT, BANDEIRA, NSU_HOST, COD_AUTORIZACAO, DATAHORA_SITEF, NUM_PARC, VALOR, PAN_CARTAO_MASCARADO) " &
                       "VALUES (1, 590, " & NoTransacaoTEF & ", 'T1', 'CIELO', 'VISA', '987654321', 'A1B2C3', '" & Now.ToString("yyyyMMddHHmmss") & "', 1, 11000, '411111******1111')")
        Dim Log As LogSitefPosBO = New LogSitefPosBP(Modulo(), BancoFixture.Usuario()).Obter(1, 590)
        BP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(1, "T1", CdCaixa, 512, 522, 0, "SITEF", 11000, Log, NoTransacaoTEF, 0, False, NoRecebimento, 987654321, "A1B2C3")

        Assert.Equal(55D, CDec(Consultar("SELECT r.Vl_Recebimento FROM Recebimento r JOIN Abastecimento a ON a.No_Recebimento = r.No_Recebimento WHERE a.Cd_Abastecimento = 511 AND r.Cd_TipoRecebimento = 5 AND r.Cd_Caixa = " & CdCaixa)))
        Assert.Equal(110D, CDec(Consultar("SELECT r.Vl_Recebimento FROM Recebimento r JOIN Abastecimento a ON a.No_Recebimento = r.No_Recebimento WHERE a.Cd_Abastecimento = 512 AND r.Cd_TipoRecebimento = 197 AND r.Cd_Caixa = " & CdCaixa)))
        Dim Total As TotalRecebidoPorCaixaVO = BP.ObterTotalRecebidoPorCaixa(1, CdCaixa)
        Assert.Equal(165D, CDec(Total.VlRecebimentos))
        ' LogSitefPosBPTestes saves its logs into a table without station 1's logs.
        Banco.Executar("DELETE FROM LogSitefPos WHERE No_LogSitefPos = 590")
        ' The till report, 43 columns (printer model 5).
        Assert.Contains("SOMA :                   " & 165D.ToString("0.00") & Environment.NewLine, BP.GerarRelatorioDoCaixa(5, BP.Obter(522, 1, Date.Today, 1), False))
        ' The flag as Contexto holds it, for this summary only.
        Contexto.EmpresaUsuariaBO.NoTipoRelatorioAnaliticoDoCaixa = 2
        Try
            Dim Resumo As List(Of ResumoDeCaixaTipoVO) = BP.GerarDadosParaResumoDeCaixa(1, CdCaixa, 0, 0, 0, 0, 165D, 165D, False, False)
            Assert.Contains(Resumo, Function(Linha) Linha.NmGrupo = "C01-RECEBIMENTOS" AndAlso Linha.NmItem = "DINHEIRO" AndAlso Linha.Valor3 = 55D)
        Finally
            Contexto.ObterEmpresaUsuariaBO(Modulo(), BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        End Try
    End Sub

    ''' <summary>
    ''' A cash withdrawal from the shift (SangriaBP, as the cash screen records it, 100.00 of 150.00
    ''' counted) leaves 50.00 to adjust in the till; corrected to 150.00 (CaixaBP.AlterarSangria), the
    ''' withdrawal is saved and the till has nothing left to adjust.
    ''' </summary>
    <Fact>
    Public Sub SangriaAlteradaMudaOCaixa()
        Dim CdCaixa As Integer = AbrirCaixa(523).CdCaixa
        Abastecimento(521, CdCaixa, 200D)
        Dim BP As New CaixaBP(Modulo(), BancoFixture.Usuario())
        BP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(1, "T1", CdCaixa, 521, 523, 5, "DINHEIRO", 20000, Nothing, 0, 0, False, 0, 0, "")
        Dim SangriaBP As New SangriaBP(Enumerador.ModuloSistema.Caixa, BancoFixture.Usuario())
        Dim Sangria As SangriaBO = SangriaBP.Novo()
        With Sangria
            .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
            .CdCaixa = CdCaixa
            .CdTipoRecebimento = 5
            .CdTipoSangria = 1
            .DtEmissao = Now
            .VlSangria = 100D
            .VlConferenciaDeSangria = 150D
        End With
        Dim CdSangria As Integer = SangriaBP.Incluir(Sangria)
        Assert.Equal(50D, CDec(BP.ObterTotalRecebidoPorCaixa(1, CdCaixa).VlAjusteSangria))

        BP.AlterarSangria(1, CdSangria, 150D)

        Assert.Equal(150D, CDec(Consultar("SELECT Vl_Sangria FROM Sangria WHERE Cd_Sangria = " & CdSangria)))
        Assert.Equal(0D, CDec(BP.ObterTotalRecebidoPorCaixa(1, CdCaixa).VlAjusteSangria))
    End Sub

    ''' <summary>
    ''' The shift is closed (situation 3, as the cash screen closes it) and its cash, a fuel sale of
    ''' 80.00 sold on its NFC-e, is posted to the general cash book under the shift.
    ''' </summary>
    <Fact>
    Public Sub FecharCaixaELancarNoCaixaGeral()
        Dim Caixa As CaixaBO = AbrirCaixa(524)
        Abastecimento(531, Caixa.CdCaixa, 80D)
        Dim BP As New CaixaBP(Modulo(), BancoFixture.Usuario())
        Dim NoRecebimento As Integer = BP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(1, "T1", Caixa.CdCaixa, 531, 524, 5, "DINHEIRO", 8000, Nothing, 0, 0, False, 0, 0, "")
        ' The sale's NFC-e, as the PDV issues it for the paid fuel sale, which it settles.
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Cd_Caixa, No_StatusNFe, No_AndamentoVenda, Ic_Cancelada, Vl_Total, Vl_TotalLiquido, Ds_XML) " &
                       "VALUES (1, 104, 531, " & Caixa.CdCaixa & ", 1, 3, 0, 80, 80, '<NFe><ide><nNF>531</nNF></ide><total><ICMSTot><vNF>80.00</vNF></ICMSTot></total></NFe>')")
        Banco.Executar("INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Item, Cd_Produto, Cd_Abastecimento, Qt_Unidade, Vl_UnitVenda) VALUES (1, 104, 531, 1, 10, 531, 14.5454, 5.5)")
        Banco.Executar("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Recebimento) VALUES (1, 104, 531, " & NoRecebimento & ")")
        Call New AbastecimentoBP(Modulo(), BancoFixture.Usuario()).BaixarAbastecimento(1, 531)

        Caixa = BP.Obter(524, 1, Date.Today, 1)
        Caixa.CdSituacao = 3
        BP.AlterarCaixa(Caixa, False, False, "CAIXA")
        Caixa = BP.Obter(524, 1, Date.Today, 1)
        Caixa.DtLancamentoCaixaGeral = Date.Today
        BP.LancarValoresNoCaixaGeral(Caixa, False)

        Assert.Equal(3, CInt(Consultar("SELECT Cd_Situacao FROM Caixa WHERE Cd_Caixa = " & Caixa.CdCaixa)))
        Assert.Equal(80D, CDec(Consultar("SELECT SUM(Vl_Lancamento) FROM LanCaixaGeral WHERE Cd_Caixa = " & Caixa.CdCaixa)))
    End Sub

    ''' <summary>
    ''' The daily closing of the cash desk: the cash closing date moves to today.
    ''' </summary>
    <Fact>
    Public Sub FechamentoDiarioDoCaixa()
        Dim BP As New FechamentoDiarioBP(Enumerador.ModuloSistema.PontoDeVenda, BancoFixture.Usuario())

        Assert.True(BP.IncluidoDataFechamentoDiario(1, Date.Today, False, False, True))

        Assert.Equal(Date.Today, BP.ObterDataDoUltimoFechamentoCaixa(1).Date)
    End Sub

    ''' <summary>
    ''' The fuel sales under the cash desk: a sale settled by BaixarAbastecimento is no longer
    ''' pending, a sale is found by its nozzle and meter readings, and of a calibration and a sale
    ''' settled alike only the calibration comes back as one.
    ''' </summary>
    <Fact>
    Public Sub AbastecimentoBaixadoEncontradoPeloEncerranteEAfericao()
        Abastecimento(541, 0, 250.25D)
        Abastecimento(542, 0, 5.5D)
        Banco.Executar("UPDATE Abastecimento SET No_EncerranteInicial = 1502, No_EncerranteFechamento = 1547.5 WHERE Cd_Abastecimento = 541")
        Dim BP As New AbastecimentoBP(Modulo(), BancoFixture.Usuario())
        Assert.True(BP.VerificaSeAbastecimentoEstaPendente(1, 541))

        BP.BaixarAbastecimento(1, 541)
        BP.BaixarAbastecimentoComoAfericao(1, 542, 521)

        Assert.False(BP.VerificaSeAbastecimentoEstaPendente(1, 541))
        Assert.Equal(541, BP.ObterCodigoAbastecimentoPeloEncerrante(1, 6, "1502", "1547.5"))
        Assert.Equal(5.5D, CDec(Assert.Single(BP.ObterAbatecimentoQueForamBaixadoComoAfericao(1, "542,541")).VlTotal))
    End Sub

    ''' <summary>
    ''' The seller, mileage and vehicle of a sale's note updated with no customer (an empty
    ''' customer code, NotaSaidaBP.AtualizarVendedorNaNotaSaida) are saved, the note left without one.
    ''' </summary>
    <Fact>
    Public Sub AtualizarVendedorNaNotaSemClienteGravaOVendedor()
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_StatusNFe, Cd_Pessoa) VALUES (1, 104, 551, 1, 4)")
        Dim BP As New NotaSaidaBP(Enumerador.ModuloSistema.NF2, BancoFixture.Usuario())

        BP.AtualizarVendedorNaNotaSaida(1, 104, 551, "ABC1D23", "", 521, 1234, "ENTREGA")

        Assert.Equal(521, CInt(Consultar("SELECT Cd_Vendedor FROM NotaSaida WHERE Cd_TipoNF = 104 AND No_Nota = 551")))
        Assert.Equal(0, CInt(Consultar("SELECT COUNT(*) FROM NotaSaida WHERE No_Nota = 551 AND Cd_Pessoa IS NOT NULL")))
    End Sub

End Class
