Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' A BP builds the BPs it needs inside with a module of its own choosing (here
''' AdiantamentoClienteBP's _tipoRecebimentoBP, TipoRecebimentoBP(ValorDesktop)); the inner BP's
''' public constructor serves that module, which FabricaDeDados maps to ValorWindows, the database
''' of the fixture. A customer advance recorded from its public start, with the company loaded
''' and under pt-BR as the program runs, is listed back with the credit (Haver) it gave the
''' customer, paid out in the receipt type the inner BP found; edited from that list, it is saved.
''' </summary>
<Collection("Banco")>
Public Class BPInternoTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    <Fact>
    Public Sub AdiantamentoDeClienteFicaRegistradoComSeuHaver()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (2700, 'CLIENTE ADIANTADO')")
        Banco.Executar("INSERT INTO Cliente (Cd_PessoaUsuaria, Cd_Cliente) VALUES (1, 2700)")
        Banco.Executar("INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Nm_TipoRecebimento, Ic_EHaverEmitido, Fl_AceitarValorPositivo, Fl_AceitarValorNegativo, Fl_AceitarDataAtual) " &
                       "VALUES (1, 9, 227, 'DINHEIRO 27', 0, 1, 0, 1), (1, 7, 228, 'HAVER EMITIDO 27', 1, 0, 1, 1)")
        Banco.Executar("UPDATE EmpresaUsuaria SET Dt_UltimoFechamento = '2024-04-30' WHERE Cd_PessoaUsuaria = 1")
        Dim Cultura As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        Try
            Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
            Dim BP As New AdiantamentoClienteBP(Enumerador.ModuloSistema.ValorDesktop, BancoFixture.Usuario())
            Dim Adiantamento As AdiantamentoClienteBO = BP.Novo()
            With Adiantamento
                .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
                .CdCliente = 2700
                .CdTipoRecebimento = 227
                .VlAdiantamento = 350.25D
                .DtAdiantamentoCliente = Date.Today
                .NmIdDocumentoRec = "ADT 2700"
                .CdCaixa = 1
            End With

            Dim CdHaver As Integer = BP.IncluirAdiantamentoCliente(Adiantamento)

            Dim Listado As AdiantamentoClienteBO = BP.Consultar(CdCliente:=2700, CdPessoaUsuaria:=1).Single()
            Assert.Equal("CLIENTE ADIANTADO", Listado.NmPessoa)
            Assert.Equal(350.25D, Listado.VlAdiantamento)
            Assert.Equal(CdHaver, Listado.CdHaver)
            Listado.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
            Listado.VlAdiantamento = 400D
            BP.Alterar(Listado)
            Assert.Equal(400D, BP.Consultar(CdCliente:=2700, CdPessoaUsuaria:=1).Single().VlAdiantamento)
            Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
                cnn.Open()
                Dim Haver As SqlDataReader = New SqlCommand("SELECT h.Vl_Haver, r.Cd_TipoRecebimento, r.Vl_Recebimento FROM Haver h JOIN Recebimento r ON r.Cd_PessoaUsuaria = h.Cd_PessoaUsuaria AND r.No_Recebimento = h.No_RecebimentoEmitido WHERE h.Cd_PessoaUsuaria = 1 AND h.Cd_Haver = " & CdHaver, cnn).ExecuteReader()
                Assert.True(Haver.Read())
                Assert.Equal({350.25D, 228D, -350.25D}, {CDec(Haver(0)), CDec(Haver(1)), CDec(Haver(2))})
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = Cultura
        End Try
    End Sub

End Class
