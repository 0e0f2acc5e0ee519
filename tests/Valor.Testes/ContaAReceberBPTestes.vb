Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

<Collection("Banco")>
Public Class ContaAReceberBPTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' Issue 13: a BP built through its public constructor with a screen module of the suite (CONTAS,
    ''' no case of its own in FabricaDeDados.ObterConexao) reaches the back-office database named in
    ''' ValorWindowns.Config, and its Consultar returns the receivable put there.
    ''' </summary>
    <Fact>
    Public Sub BPDeModuloDaRetaguardaLeOBancoDoValorWindowns()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (1300, 'TRANSPORTADORA BOA VIAGEM')")
        Banco.Executar("INSERT INTO ContaAReceber (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Pessoa, Nm_IdDocumento, Vl_Debito, Vl_Saldo, No_SituacaoPagamento, Dt_Vencimento) " &
                       "VALUES (1, 1301, 1300, 'DUP 4711', 1250.40, 1250.40, 1, '2027-01-15')")
        Dim BP As New ContaAReceberBP(Enumerador.ModuloSistema.CONTAS, BancoFixture.Usuario())

        Dim Conta As ContaAReceberBO = BP.Consultar(1301, 0, BancoFixture.CdPessoaUsuaria).Single()

        Assert.Equal("TRANSPORTADORA BOA VIAGEM", Conta.NmPessoa)
        Assert.Equal("DUP 4711", Conta.NmIdDocumento)
        Assert.Equal(1250.4D, CDec(Conta.VlSaldo))
        Assert.Equal(New Date(2027, 1, 15), CDate(Conta.DtVencimento))
    End Sub

End Class
