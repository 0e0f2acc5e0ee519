Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' Lists of the screens read back a row of their table (keys 30xx), each column they
''' read coming from their DAL's SELECT: the sync flag (Ic_Sincronizado) of the consolidated stock,
''' the people's and products' history and the nozzle releases' log, the terminal's name of the
''' unloading queue, the user's name of a reminder and the counters of a fiscal printer's readings.
''' </summary>
<Collection("Banco")>
Public Class ListasTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Contexto.NoTipoBD = Enumerador.TipoBD.SqlServer
    End Sub

    <Fact>
    Public Sub ListasLeemSuasLinhas()
        Dim Usuario As UsuarioVO = BancoFixture.Usuario()
        Banco.Executar("INSERT INTO EstoqueConsolidado (Cd_PessoaUsuaria, Cd_Produto, Dt_Referencia, Qt_Estoque) VALUES (3050, 10, '2024-05-31', 120)")
        Banco.Executar("INSERT INTO HistoricoPessoa (Cd_Pessoa, Nm_Pessoa, Dt_Alteracao) VALUES (3050, 'CLIENTE 3050', '2024-05-31')")
        Banco.Executar("INSERT INTO HistoricoProduto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Dt_InicioAlteracao) VALUES (3050, 3050, 'PRODUTO 3050', '2024-05-31')")
        Banco.Executar("INSERT INTO LogLiberacaoBico (Cd_PessoaUsuaria, No_Liberacao, Cd_Bico, Dt_Liberacao) VALUES (3050, 3050, 30, '2024-05-31')")
        Banco.Executar("INSERT INTO TerminalDescarga (Cd_PessoaUsuaria, Cd_TerminalDescarga, Nm_Terminal) VALUES (3050, 3050, 'TERMINAL 3050')")
        Banco.Executar("INSERT INTO CargaFila (Cd_PessoaUsuaria, Cd_CargaFila, Cd_TerminalDescarga, Dt_Chegada) VALUES (3050, 3050, 3050, '2024-05-31')")
        Banco.Executar("INSERT INTO Lembrete (Cd_PessoaUsuaria, Cd_Lembrete, Cd_Pessoa, Cd_Usuario, Nm_Assunto, Dt_Lembrete) VALUES (1, 3050, 3050, 1, 'LIGAR', '2024-05-31')")
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (3050, 'POSTO 3050', 2)")
        Banco.Executar("INSERT INTO ECF (Cd_PessoaUsuaria, No_Impressora, No_Serie) VALUES (3050, 3050, 'ECF3050')")
        Banco.Executar("INSERT INTO MFDIdentidadeECF (IDNumSerie, Marca) VALUES ('ECF3050', 'DARUMA')")
        Banco.Executar("INSERT INTO MFDContribuintesPorLeitMF (CNPJ, Ordem) VALUES ('11222333000181', 1)")
        Banco.Executar("INSERT INTO MFDLeiturasX_ReducoesZ (contCOO, contCCF_CBP, contCRZ, DataReferencia) VALUES (3050, 7, 12, '2024-05-31')")

        Assert.Equal(120D, Assert.Single(New EstoqueConsolidadoBP(Enumerador.ModuloSistema.MercadoFacil, Usuario).Consultar(3050)).QtEstoque)
        Assert.Equal("CLIENTE 3050", Assert.Single(New HistoricoPessoaBP(Enumerador.ModuloSistema.Estoque, Usuario).Consultar(), Function(H) H.CdPessoa = 3050).NmPessoa)
        Assert.Equal("PRODUTO 3050", Assert.Single(New HistoricoProdutoBP(Enumerador.ModuloSistema.Desenvolvimento, Usuario).Consultar(), Function(H) H.CdPessoaUsuaria = 3050).NmProduto)
        Assert.Equal(30, Assert.Single(New LogLiberacaoBicoBP(Enumerador.ModuloSistema.Combustivel, Usuario).Consultar(3050)).CdBico)
        Assert.Equal("TERMINAL 3050", Assert.Single(New CargaFilaBP(Enumerador.ModuloSistema.Financeiro, Usuario).Consultar(3050, 3050)).NmTerminal)
        Assert.Equal("POS", Assert.Single(New LembreteBP(Enumerador.ModuloSistema.SysVend, Usuario).Consultar(3050)).NmUsuario)
        Assert.Equal(7, Assert.Single(New MFDLeiturasX_ReducoesZBP(Enumerador.ModuloSistema.Contabilidade, Usuario).Consultar(3050)).contCCFCBP)
    End Sub

End Class
