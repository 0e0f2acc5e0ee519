Imports System.IO
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

<Collection("Banco")>
Public Class DispositivosTestes

    Private ReadOnly Banco As BancoFixture

    ''' <summary>
    ''' The device stand-ins (stubs/Dispositivos) are found through the dllmap of
    ''' BriviLio.Valor.Comum; each test points the one it uses at a file of the fixture's folder. The
    ''' suite's modules (VALOR, Desktop, PDV, Contabil) reach the back-office database through the
    ''' fixture's ValorWindowns.Config; the database type is set in Contexto as the web app does once it has its connection.
    ''' </summary>
    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Contexto.NoTipoBD = Enumerador.TipoBD.SqlServer
    End Sub

    ''' <summary>
    ''' An EZTEC gauge (model 2) answers a queued "MedirTanque" through the EZClient
    ''' stand-in: the reply filed in the queue carries the number and volume of the tank given in
    ''' the stand-in's tank file.
    ''' </summary>
    <Fact>
    Public Sub AtenderMensagemMedeOTanqueNoEZClient()
        Dim Tanques As String = Path.Combine(Banco.Pasta, "EZClient.tanques")
        File.WriteAllLines(Tanques, {"1;TANQUE 01;10;15000;12345.67;25.5;1200;0;0", "2;TANQUE 02;11;20000;8765.43;24.0;900;0;0"})
        Environment.SetEnvironmentVariable("EZCLIENT_TANQUES", Tanques)

        Dim BP As New MedidorDeTanqueBP(Enumerador.ModuloSistema.VALOR, BancoFixture.Usuario())
        Dim Medidor As MedidorDeTanqueBO = BP.Novo()
        With Medidor
            .CdMedidorDeTanque = 2000
            .CdPessoaUsuaria = BancoFixture.CdPessoaUsuaria
            .CdModeloMedidorDeTanque = 2
            .NmComputador = Environment.MachineName
            .NoIP = "127.0.0.1"
        End With
        BP.Incluir(Medidor)

        Dim MensagemBP As New MensagemModuloSistemaBP(Enumerador.ModuloSistema.Desktop, BancoFixture.Usuario())
        Dim Mensagem As MensagemModuloSistemaBO = MensagemBP.Novo()
        With Mensagem
            .NmComputador = Environment.MachineName
            .NmModuloSistema = "MedidorDeTanque"
            .DsMensagem = "10:00:00;MedirTanque;2"
        End With
        MensagemBP.Incluir(Mensagem)

        Assert.True(BP.AtenderMesangeModuloSistema(BP.Obter(2000, BancoFixture.CdPessoaUsuaria), BancoFixture.CdPessoaUsuaria, Environment.MachineName))

        Dim Resposta As String = Assert.Single(MensagemBP.Consultar(Environment.MachineName, "MedidorDeTanque", 1)).DsRespostaMensagem
        Assert.Equal("02", Mid(Resposta, 18, 2))
        Assert.Equal("08765.43", Mid(Resposta, 26, 8))
    End Sub

    ''' <summary>
    ''' With Gatecash in use, a new NFC-e sale opens a coupon on the cash safe under the
    ''' note's number and hands it each item, and the gap to the table price, through the GCPlug
    ''' stand-in, which records them.
    ''' </summary>
    <Fact>
    Public Sub IncluirNotaSaidaEntregaAVendaAoCofre()
        Dim Registro As String = Path.Combine(Banco.Pasta, "GCPlug.txt")
        Environment.SetEnvironmentVariable("GCPLUG_REGISTRO", Registro)
        Banco.Executar("UPDATE Parametro SET Ic_UtilizaGatecash = 1")
        Banco.Executar("INSERT INTO Caixa (Cd_Caixa, Cd_Funcionario, Cd_PessoaUsuaria, Cd_Situacao, Cd_TipoCaixa, Dt_Abertura, Hr_Abertura, No_Sequencial) VALUES (2000, 2010, 1, 1, 1, CAST(GETDATE() AS date), '06:00:00', 1)")
        Contexto.ObterParametroBO(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario())
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)

        Dim BP As New NotaSaidaBP(Enumerador.ModuloSistema.Contabil, BancoFixture.Usuario())
        Dim Item As New ItemVendaVO With {.CdPessoaUsuaria = 1, .CdTipoNF = 104, .CdProduto = 20, .QtUnidade = 2D, .VlUnitVenda = 29.9D}
        Dim NoNota As Integer = BP.IncluirNotaSaida(1, 2000, 2010, 0, "", 0, "", New List(Of ItemVendaVO) From {Item}, 59.8D, "", 0, "", 21, 0, 0)

        Assert.Equal({"AbreCupom;" & NoNota, "VendeItemEx;1;20;OLEO 20W50;2.000;29.90;1;0", "DiferencaItem;1;3.00"}, File.ReadAllLines(Registro))
    End Sub

    ''' <summary>
    ''' Printing an NFC-e on a Daruma DR800 hands the printer the note's XML from the
    ''' contingency folder; the DarumaFramework stand-in prints it to its file.
    ''' </summary>
    <Fact>
    Public Sub ImprimirDanfeNFCeNaDaruma()
        Dim Impressao As String = Path.Combine(Banco.Pasta, "Daruma.prn")
        Environment.SetEnvironmentVariable("DARUMA_IMPRESSAO", Impressao)
        Dim DsChave As String = "35240511222333000181650010000007771000007770"
        Dim DsXml As String = "<NFe><infNFe Id=""NFe" & DsChave & """><total><ICMSTot><vNF>59.80</vNF></ICMSTot></total></infNFe></NFe>"
        Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia")
        File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & DsChave & ".xml", DsXml)
        Banco.Executar("INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_ModeloNF, Ds_TipoNF) VALUES (1, 104, '65', 'NFC-E')")
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Ds_ChaveNfe, Cd_TipoVenda) VALUES (1, 104, 777, '" & DsChave & "', 21)")
        Contexto.ObterParametroBO(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario())

        Dim BP As New NotaSaidaBP(Enumerador.ModuloSistema.Contabil, BancoFixture.Usuario())
        Assert.True(BP.ImprimirDanfeNFCe(DsChave, Enumerador.ModeloImpressora.DarumaDR800, "", New ArrayList From {New NotaFiscalVO(777, 104)}, False, 1, 104))

        Dim Impresso As String = File.ReadAllText(Impressao)
        Assert.Contains(DsChave & ".xml colunas=48 tipo=1", Impresso)
        Assert.Contains(DsXml, Impresso)
    End Sub

End Class
