Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

<Collection("Banco")>
Public Class BicoBPTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' Issue 6: the schema and first rows load without a failed batch, and a nozzle put in by
    ''' BicoBP.Incluir comes back from BicoBP.Consultar through BicoDALSqlServer, with its types and
    ''' the product's name from the join.
    ''' </summary>
    <Fact>
    Public Sub IncluirEConsultarBico()
        Assert.Equal("", Banco.ErrosDaCarga)

        Dim BP As New BicoBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())
        Dim Bico As BicoBO = BP.Novo()
        With Bico
            .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
            .CdBico = 3
            .CdProduto = BancoFixture.CdProduto
            .DeEnderecoLogicoBico = "0A"
            .DsBico = "03"
            .NoBomba = 2
            .NoTipoControleResponsabilidade = 1
            .NmComputadorBaixaAutomatica = "CAIXA01"
            .NoUltEncerrante = 123456.789
            .TxDesconto = 2.5D
            .HrUltimaConferenciaEncerrante = New Date(2024, 5, 10, 14, 30, 0)
            .FlBloquearBico = True
            .IcAtivo = True
        End With
        BP.Incluir(Bico)

        Dim Lidos As List(Of BicoBO) = BP.Consultar(CdBico:=3, CdPessoaUsuaria:=BancoFixture.CdPessoaUsuaria)

        Dim Lido As BicoBO = Assert.Single(Lidos)
        Assert.Equal(CByte(3), Lido.CdBico)
        Assert.Equal("0A", Lido.DeEnderecoLogicoBico)
        Assert.Equal("03", Lido.DsBico)
        Assert.Equal(2, Lido.NoBomba)
        Assert.Equal(123456.789, Lido.NoUltEncerrante)
        Assert.Equal(2.5D, Lido.TxDesconto)
        Assert.Equal(New Date(2024, 5, 10, 14, 30, 0), Lido.HrUltimaConferenciaEncerrante)
        Assert.True(Lido.FlBloquearBico)
        Assert.True(Lido.IcAtivo)
        Assert.Equal("GASOLINA COMUM", Lido.NmProduto)
    End Sub

End Class
