Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

<Collection("Banco")>
Public Class AbastecimentoBPTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    Private Sub Abastecimento(ByVal CdAbastecimento As Integer, ByVal MinutosAtras As Integer, ByVal IcMarcadoPOS As Integer, ByVal DsTerminal As String)
        Banco.Executar(String.Format("INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Produto, No_Contador, Qt_Litros, Vl_Preco, Vl_Total, " &
                                     "Ic_Baixado, Tp_OrigemRegistro, Ic_MarcadoPOS, Ds_IdentificadorTerminalTEF, Dt_Termino) " &
                                     "VALUES ({0}, 1, 3, 10, {0}, 20.5, 5.89, 120.75, 0, 1, {1}, '{2}', DATEADD(MINUTE, -{3}, GETDATE()))",
                                     CdAbastecimento, IcMarcadoPOS, DsTerminal, MinutosAtras))
    End Sub

    ''' <summary>
    ''' The pending fuelings a POS terminal is offered, asked for as the web app asks
    ''' (HomeController: IcBaixado 0, for sale at the POS, its terminal, newest first), come back from
    ''' Abastecimento through AbastecimentoDALSqlServer with the product's name. Of this class's (1xx), left out: one ended
    ''' more than 15 minutes ago and one another terminal has taken.
    ''' </summary>
    <Fact>
    Public Sub ConsultarAbastecimentosParaVendaNoPOS()
        Abastecimento(101, 5, 0, "")
        Abastecimento(102, 40, 0, "")
        Abastecimento(103, 2, 1, "SE000002")
        Abastecimento(104, 1, 1, "SE000001")
        Dim BP As New AbastecimentoBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())

        Dim Lista As List(Of AbastecimentoBO) = BP.Consultar(0, BancoFixture.CdPessoaUsuaria, Nothing, Nothing, "", "", "", 0, 0, -1, Nothing, 0, 0, 0, 0, True, "SE000001", "", False, True).FindAll(Function(A) A.CdAbastecimento \ 100 = 1)

        Assert.Equal({104, 101}, Lista.Select(Function(A) A.CdAbastecimento))
        Dim Primeiro As AbastecimentoBO = Lista(0)
        Assert.Equal(20.5, CDbl(Primeiro.QtLitros))
        Assert.Equal(120.75D, CDec(Primeiro.VlTotal))
        Assert.Equal("GASOLINA COMUM", Primeiro.NmProduto)
        Assert.Equal("AUTOMACAO", Primeiro.DsOrigemRegistro)
        Assert.True(Primeiro.IcMarcadoPOS)
    End Sub

End Class
