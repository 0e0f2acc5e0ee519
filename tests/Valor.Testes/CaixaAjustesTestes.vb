Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' What the cash screen and the POS adjust in a shift of its own (keys 30xx): a
''' withdrawal by value of a receipt type (SangriaBP.IncluirSangria) and the cancellation a POS
''' made (CaixaBP.IncluirCancelamentoFeitoNoPOS).
''' </summary>
<Collection("Banco")>
Public Class CaixaAjustesTestes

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

    Private Shared Function Sangria(ByVal BP As SangriaBP, ByVal CdCaixa As Integer, ByVal CdTipoRecebimento As Integer, ByVal VlSangria As Decimal) As SangriaBO
        Dim SangriaBO As SangriaBO = BP.Novo()
        With SangriaBO
            .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
            .CdCaixa = CdCaixa
            .CdTipoRecebimento = CdTipoRecebimento
            .VlSangria = VlSangria
        End With
        Return SangriaBO
    End Function

    ''' <summary>
    ''' Cash (5) counted at 150.00 of 200.00 received leaves 50.00 short in the shift; a card type
    ''' counted at 100.00 of 80.00 received moves the 20.00 from cash to the card on the shift's
    ''' NFC-e; a type with an authorisation mode is refused with its message.
    ''' </summary>
    <Fact>
    Public Sub SangriaPorValorDoTipoDeRecebimento()
        Banco.Executar("UPDATE EmpresaUsuaria SET Ic_PermitidoAjustarRecebimentoPorValor = 1 WHERE Cd_PessoaUsuaria = 1")
        Banco.Executar("INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Nm_TipoRecebimento, Cd_ModoAutorizacaoRecebimento) VALUES (1, 9, 30, 'CARTAO 30', 0), (1, 9, 31, 'FROTA 31', 2)")
        Banco.Executar("INSERT INTO Caixa (Cd_PessoaUsuaria, Cd_Caixa, Cd_Funcionario, Dt_Abertura, No_Sequencial, Cd_Situacao) VALUES (1, 3001, 3001, CAST(GETDATE() AS date), 1, 1)")
        Banco.Executar("INSERT INTO Recebimento (Cd_PessoaUsuaria, No_Recebimento, Cd_Caixa, Cd_TipoRecebimento, Vl_Recebimento) VALUES (1, 3001, 3001, 5, 200), (1, 3002, 3001, 30, 80)")
        Banco.Executar("INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_ModeloNF, Ds_TipoNF) VALUES (1, 30, '65', 'NFC-E 30')")
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Cd_Caixa, No_StatusNFe, Cd_Operacao, Cd_TipoVenda, Dt_Emissao) VALUES (1, 30, 3001, 3001, 1, 10, 21, CAST(GETDATE() AS date))")
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        Dim BP As New SangriaBP(Enumerador.ModuloSistema.Caixa, BancoFixture.Usuario())

        BP.IncluirSangria(1, Sangria(BP, 3001, 5, 150D), Nothing)
        BP.IncluirSangria(1, Sangria(BP, 3001, 30, 100D), Nothing)
        Dim Erro As Exception = Assert.ThrowsAny(Of Exception)(Sub() BP.IncluirSangria(1, Sangria(BP, 3001, 31, 100D), Nothing))

        Assert.Equal(50D, CDec(Consultar("SELECT Vl_FaltaSangria FROM Caixa WHERE Cd_Caixa = 3001")))
        Assert.Equal(20D, CDec(Consultar("SELECT Vl_Recebimento FROM Recebimento WHERE Cd_Caixa = 3001 AND Cd_TipoRecebimento = 30 AND Ic_AjusteTipoRecebimento = 1")))
        Assert.Equal(-20D, CDec(Consultar("SELECT Vl_Recebimento FROM Recebimento WHERE Cd_Caixa = 3001 AND Cd_TipoRecebimento = 5 AND Ic_AjusteTipoRecebimento = 1")))
        Assert.Equal("Erro:" & vbCr & "01) Não é permitido ajustar FROTA 31 por valor", Erro.Message)
    End Sub

    ''' <summary>
    ''' A card sale of R$ 50,28 cancelled at the POS: the cancellation is found by the card's BIN and
    ''' the merchant receipt's approved total (cents), recorded as a TEF transaction of its own and
    ''' linked to the sale's transaction and to the POS log.
    ''' </summary>
    <Fact>
    Public Sub CancelamentoNoPOSComCentavos()
        Banco.Executar("INSERT INTO TransacaoTEF (Cd_PessoaUsuaria, No_TransacaoTEF, No_BinCartao, Vl_Transacao, No_Recebimento, Dt_Transacao) VALUES (1, 3010, 300030, 50.28, 3010, CAST(GETDATE() AS date))")
        Banco.Executar("INSERT INTO LogNtkPosWeb (Cd_PessoaUsuaria, No_LogNtkPosWeb, CARDPARCPAN_NumeroCartaoMascarado, RCPTMERCH_ComprovanteViaEstabelecimento, DATETIME_DataHoraTransacao, TOTAMNT_ValorFinalTransacao, OPERATION_TransacaoRealizada, CARDNAME_NomeDoCartaoOuEmissor) " &
                       "VALUES (1, 3010, '300030******3010', 'CANCELAMENTO TOTAL APROVADO:000000005028 VIA ESTABELECIMENTO', 20240520103000, 5028, '2', 'VISA')")
        Dim Log As LogNtkPosWebBO = New LogNtkPosWebBP(Enumerador.ModuloSistema.Administrativo, BancoFixture.Usuario()).Obter(1, 3010)

        Call New CaixaBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario()).IncluirCancelamentoFeitoNoPOS(1, Log)

        Dim NoCancelamento As Integer = CInt(Consultar("SELECT No_TransacaoTEFDeCancelamento FROM TransacaoTEF WHERE No_TransacaoTEF = 3010"))
        Assert.Equal(50.28D, CDec(Consultar("SELECT Vl_Transacao FROM TransacaoTEF WHERE Cd_PessoaUsuaria = 1 AND No_TransacaoTEF = " & NoCancelamento)))
        Assert.Equal(NoCancelamento, CInt(Consultar("SELECT No_TransacaoTEF FROM LogNtkPosWeb WHERE No_LogNtkPosWeb = 3010")))
    End Sub

    ''' <summary>
    ''' A collection (3003) of cash withdrawals of 10.25 and 20.50 counted as such, and
    ''' an unregistered one of 5.10: its sums keep the cents, 30.75 withdrawn and 35.85 counted.
    ''' </summary>
    <Fact>
    Public Sub SomaDaColetaDeSangriaComCentavos()
        Banco.Executar("INSERT INTO Sangria (Cd_PessoaUsuaria, Cd_Sangria, No_ColetaDeSangria, Cd_TipoRecebimento, Vl_Sangria, Vl_ConferenciaDeSangria) VALUES (1, 3003, 3003, 5, 10.25, 10.25), (1, 3004, 3003, 5, 20.50, 20.50)")
        Banco.Executar("INSERT INTO SangriaNaoRegistrada (Cd_PessoaUsuaria, No_SangriaNaoRegistrada, No_ColetaDeSangria, Cd_TipoRecebimento, Vl_Sangria) VALUES (1, 3003, 3003, 5, 5.10)")

        Dim Soma As SangriaBO = New SangriaBP(Enumerador.ModuloSistema.Caixa, BancoFixture.Usuario()).ConsultarSomaDaColeta(1, 3003)

        Assert.Equal(30.75D, Soma.SomaDeVlSangria)
        Assert.Equal(35.85D, Soma.SomaDeVlConferenciaDeSangria)
    End Sub

    ''' <summary>
    ''' Collection 3005 listed for its conference fills in the counted value of its own
    ''' withdrawal not yet counted (40.00), and only that one: another collection's (3006) stays
    ''' uncounted.
    ''' </summary>
    <Fact>
    Public Sub ConferenciaDaColetaNaoMexeEmOutraColeta()
        Banco.Executar("INSERT INTO Sangria (Cd_PessoaUsuaria, Cd_Sangria, No_ColetaDeSangria, Cd_TipoRecebimento, Vl_Sangria) VALUES (1, 3005, 3005, 5, 40), (1, 3006, 3006, 5, 60)")

        Call New SangriaBP(Enumerador.ModuloSistema.Caixa, BancoFixture.Usuario()).ConsultarConferenciaDeColetaDeSangria(1, 3005)

        Assert.Equal(40D, CDec(Consultar("SELECT Vl_ConferenciaDeSangria FROM Sangria WHERE Cd_PessoaUsuaria = 1 AND Cd_Sangria = 3005")))
        Assert.IsType(Of DBNull)(Consultar("SELECT Vl_ConferenciaDeSangria FROM Sangria WHERE Cd_PessoaUsuaria = 1 AND Cd_Sangria = 3006"))
    End Sub

End Class
