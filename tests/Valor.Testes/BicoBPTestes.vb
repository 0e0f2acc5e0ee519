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
    ''' The schema and first rows load without a failed batch, and a nozzle put in by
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

    ''' <summary>
    ''' A meter break recorded on company 1's nozzle 36 (its readings before and after the break
    ''' match yesterday's and today's fuellings) rebuilds company 1's list of nozzles with a
    ''' continuity break and leaves another company's row (3600) in place; the nozzle, now with two
    ''' meter sequences in the last days, is listed once among the nozzles with a remainder.
    ''' </summary>
    <Fact>
    Public Sub DescontinuidadeDeEncerranteMantemAsQuebrasDeOutraEmpresa()
        For Each Comando As String In {
            "INSERT INTO Bico (Cd_Bico, Cd_PessoaUsuaria, Cd_Produto, De_EnderecoLogicoBico, Ds_Bico, No_Bomba, No_SequenciaDeEncerrante, No_TipoControleResponsabilidade, Ic_Ativo) VALUES (36, 1, 10, '24', '36', 36, 0, 1, 1)",
            "INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Produto, Qt_Litros, Vl_Preco, Vl_Total, Tp_OrigemRegistro, No_EncerranteFechamento, No_SequenciaDeEncerrante, Dt_Termino) VALUES (3601, 1, 36, 10, 20, 5, 100, 1, 1000, 0, DATEADD(DAY, -1, GETDATE()))",
            "INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Produto, Qt_Litros, Vl_Preco, Vl_Total, Tp_OrigemRegistro, No_EncerranteFechamento, No_SequenciaDeEncerrante, Dt_Termino) VALUES (3602, 1, 36, 10, 10, 5, 50, 1, 60, 0, GETDATE())",
            "INSERT INTO BicosComQuebraContinuidadeEncerrantes VALUES (3600, 36, 1, 500, 600, 10, 0, 0)"}
            Banco.Executar(Comando)
        Next
        Dim BP As New DescontinuidadeEncerranteBicoBP(Enumerador.ModuloSistema.Abastecimento, BancoFixture.Usuario())
        Dim Quebra As DescontinuidadeEncerranteBicoBO = BP.Novo()
        With Quebra
            .CdPessoaUsuaria = 1 : .CdBico = 36 : .DtDescontinuidadeEncerranteBico = DateTime.Now
            .NoEncerranteAntesDescontinuidade = 1000D : .NoEncerranteAposDescontinuidade = 50D
            .DsMotivo = "TROCA DO TOTALIZADOR" : .DsJustificativa = "DEFEITO" : .DsMedidaAdotadaParaCorrecao = "TOTALIZADOR NOVO"
        End With

        BP.IncluirDescontinuidadeEncerranteBico(Quebra)

        Assert.Single(New BicosComQuebraContinuidadeEncerrantesBP(Enumerador.ModuloSistema.ControleEncerrantes, BancoFixture.Usuario()).VicoComQuebraContinuidadeEncerrantes(3600))
        Assert.Single(New BicoBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario()).BicosComRemanescente(1), Function(B) B.CdBico = 36)
    End Sub

    ''' <summary>
    ''' An unlock put in by DesbloqueioBicoBP.Incluir with key 0 gets the next key (after
    ''' company 1's 3610), and Incluir returns that key, the one stored.
    ''' </summary>
    <Fact>
    Public Sub IncluirDesbloqueioDevolveOCodigoGerado()
        Banco.Executar("INSERT INTO DesbloqueioBico (Cd_PessoaUsuaria, Cd_DesbloqueioBico, Cd_Bico) VALUES (1, 3610, 36)")
        Dim BP As New DesbloqueioBicoBP(Enumerador.ModuloSistema.Frota, BancoFixture.Usuario())
        Dim Desbloqueio As DesbloqueioBicoBO = BP.Novo()
        With Desbloqueio
            .CdPessoaUsuaria = 1 : .CdBico = 36 : .QtLitros = 20D : .VlTotal = 100D
            .DsIdentificacaoCartaoCliente = "VEICULO3611" : .DsIdentificacaoCartaoFrentista = "FRENTISTA36"
        End With

        Dim CdGerado As Integer = BP.Incluir(Desbloqueio)

        Assert.Equal(3611, CdGerado)
        Assert.Equal(CdGerado, Assert.Single(BP.Consultar(DsIdentificacaoCartaoCliente:="VEICULO3611")).CdDesbloqueioBico)
    End Sub

    ''' <summary>
    ''' Pump 6801 deleted as a list (BombaBP.Excluir) is gone, and the call leaves the connection
    ''' closed, as it found it.
    ''' </summary>
    <Fact>
    Public Sub ExcluirListaDeBombasFechaAConexao()
        Banco.Executar("INSERT INTO Bomba (Cd_Bomba, Cd_PessoaUsuaria, Ds_SerieBomba) VALUES (6801, 1, 'B6801')")
        Dim BP As New BombaBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario())
        Dim Bomba As BombaBO = BP.Novo()
        Bomba.CdBomba = 6801
        Bomba.CdPessoaUsuaria = 1

        BP.Excluir(New List(Of BombaBO) From {Bomba})

        Assert.Equal(Data.ConnectionState.Closed, BP.BDados.Conexao.State)
        Using cnn As New Data.SqlClient.SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Assert.Equal(0, CInt(New Data.SqlClient.SqlCommand("SELECT COUNT(*) FROM Bomba WHERE Cd_Bomba = 6801", cnn).ExecuteScalar()))
        End Using
    End Sub

End Class
