' Tests of ContaAReceberBP against the shared test database. One test reads back, through the BP's
' Consultar, a receivable inserted by SQL. The other includes a returned-cheque receivable for a
' second company and checks the ledger entries that inclusion posts. That test points Contexto at
' company 1310 and, in a Finally block, points it back at the fixture's company, so the later
' tests of the "Banco" collection see the usual company again.
Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' Classes of the "Banco" collection share one BancoFixture, and xUnit does not run them in
''' parallel with each other.
''' </summary>
<Collection("Banco")>
Public Class ContaAReceberBPTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' A BP built through its public constructor with a screen module of the suite (CONTAS,
    ''' no case of its own in FabricaDeDados.ObterConexao) reaches the back-office database named in
    ''' ValorWindowns.Config, and its Consultar returns the receivable put there.
    ''' </summary>
    <Fact>
    Public Sub BPDeModuloDaRetaguardaLeOBancoDoValorWindowns()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (1300, 'TRANSPORTADORA BOA VIAGEM')")
        Banco.Executar("INSERT INTO ContaAReceber (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Pessoa, Nm_IdDocumento, Vl_Debito, Vl_Saldo, No_SituacaoPagamento, Dt_Vencimento) " &
                       "VALUES (1, 1301, 1300, 'DUP 4711', 1250.40, 1250.40, 1, '2027-01-15')")
        Dim BP As New ContaAReceberBP(Enumerador.ModuloSistema.CONTAS, BancoFixture.Usuario())

        ' Single() fails the test if the query returns no receivable 1301, or more than one.
        Dim Conta As ContaAReceberBO = BP.Consultar(1301, 0, BancoFixture.CdPessoaUsuaria).Single()

        ' The ContaAReceber row carries no name, so this value can only come from Pessoa 1300
        ' through its Cd_Pessoa.
        Assert.Equal("TRANSPORTADORA BOA VIAGEM", Conta.NmPessoa)
        Assert.Equal("DUP 4711", Conta.NmIdDocumento)
        Assert.Equal(1250.4D, CDec(Conta.VlSaldo))
        Assert.Equal(New Date(2027, 1, 15), CDate(Conta.DtVencimento))
    End Sub

    ''' <summary>
    ''' A station of its own (1310) that keeps assets in management accounts from 2024-01-01: a
    ''' returned cheque of 180.00 (a type that debits the bank account) posts its pair of ledger
    ''' entries, -180.00 on the receivables account and +180.00 on the debited bank account's.
    ''' </summary>
    <Fact>
    Public Sub ChequeDevolvidoLancaNaContaGerencial()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (1310, 'POSTO 1310'), (1311, 'CLIENTE 1311')")
        ' The control start date of 2024-01-01 comes before the cheque's dates of 2024-06-03, so
        ' the inclusion falls inside the controlled period.
        Banco.Executar("INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Ic_ControlarAtivoPassivoEmContaGerencial, Dt_InicioControleAtivoPassivoEmContaGerencial) VALUES (1310, '4731800', 1, '2024-01-01')")
        ' Accounts 1312 (receivables) and 1313 (the bank account's asset account) are the two
        ' accounts expected in the entries below.
        Banco.Executar("INSERT INTO ParametroContaGerencial (Cd_PessoaUsuaria, Cd_ContaAReceber) VALUES (1310, 1312)")
        Banco.Executar("INSERT INTO ConBan (Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta, Cd_ContaGerencialAtivo) VALUES (1310, 1, 1310, 1310, 1313)")
        Banco.Executar("INSERT INTO TipoContaAReceber (Cd_TipoContaAReceber, Nm_ContaReceber, Ic_GeraDebitoContaBanco) VALUES (131, 'CHEQUE DEVOLVIDO', 1)")
        Try
            Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), 1310)
            Dim BP As New ContaAReceberBP(Enumerador.ModuloSistema.CONTAS, BancoFixture.Usuario())
            Dim Cheque As ContaAReceberBO = BP.Novo()
            With Cheque
                .CdPessoaUsuaria = 1310 : .CdPessoa = 1311 : .CdTipoContaAReceber = 131 : .CdCarCob = 1 : .CdOrigem = 1 : .CdFuncionario = 1
                ' The counterpart bank, agency and account match the ConBan row above, which links
                ' the cheque to account 1313.
                .CdBancoContrapartida = 1 : .CdAgenciaContrapartida = 1310 : .CdContaContrapartida = 1310
                .DtEmissao = New Date(2024, 6, 3) : .DtLanc = .DtEmissao : .DtVencimento = .DtEmissao : .VlDebito = 180D : .VlSaldo = 180D
            End With

            Dim CdContaAReceber As Integer = BP.Incluir(Cheque)

            Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
                cnn.Open()
                Dim Lancamentos As New List(Of String)
                ' ORDER BY fixes the order 1312, then 1313, so the list can be compared element by
                ' element with the expected array.
                Using Lido As SqlDataReader = New SqlCommand("SELECT Cd_ContaGerencial, Vl_Lancamento FROM LanContaGerencial WHERE Cd_PessoaUsuaria = 1310 AND Cd_ProcessoContaGerencial = 42 AND Cd_ContaAReceber = " & CdContaAReceber & " ORDER BY Cd_ContaGerencial", cnn).ExecuteReader()
                    While Lido.Read()
                        ' InvariantCulture keeps the point as decimal separator, so -180 always
                        ' reads "-180.00" whatever the machine's culture.
                        Lancamentos.Add(Lido(0) & ":" & CDec(Lido(1)).ToString("0.00", Globalization.CultureInfo.InvariantCulture))
                    End While
                End Using
                Assert.Equal({"1312:-180.00", "1313:180.00"}, Lancamentos)
            End Using
        Finally
            Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
        End Try
    End Sub

End Class
