Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

<Collection("Banco")>
Public Class AutomacaoFusionTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' Under pt-BR, the culture the program runs in (001's Web.config), the fuel sale the
    ''' Fusion pump controller reports with dots ("120.75") is read through AutomacaoBombaBP with the
    ''' litres, amount and meter readings the controller sent. The controller is played on a free
    ''' loopback port; the automation's address (No_IP) is 127.0.0.1 and FUSIONCLASS_PORTA points at it.
    ''' </summary>
    <Fact>
    Public Sub VendaDoControladorFusionLidaEmPtBR()
        Dim Controlador As New TcpListener(IPAddress.Loopback, 0)
        Controlador.Start()
        Environment.SetEnvironmentVariable("FUSIONCLASS_PORTA", CType(Controlador.LocalEndpoint, IPEndPoint).Port.ToString())
        ' Sale 1: 14/12/2026 10:15:30, R$ 120.75 at 5.890 a litre, 20.501 litres from meter 1234.567, pump 14, hose 1.
        Dim Venda As String = String.Join(vbTab, "1", "20261214", "101530", "120.75", "5.890", "20.501", "1234.567", "14", "1", "")
        Dim Pedidos As Task(Of String) = Task.Run(Function() Responder(Controlador, Venda))
        Banco.Executar("INSERT INTO AutomacaoBomba (Cd_AutomacaoBomba, Cd_PessoaUsuaria, Cd_ModeloAutomacaoBombas, No_IP, No_ContadorAutomacaoBombas, Nm_ComputadorAutomacao, No_CompativelPreset) " &
                       "VALUES (1400, 1, 6, '127.0.0.1', 0, '" & My.Computer.Name & "', 1)")
        Banco.Executar("INSERT INTO Bico (Cd_Bico, Cd_PessoaUsuaria, Cd_Produto, Cd_Caixa, Cd_AutomacaoBomba, No_Bomba, No_Mangueira, De_EnderecoLogicoBico, No_SequenciaDeEncerrante, No_TipoControleResponsabilidade, Nm_ComputadorBaixaAutomatica, Ic_Ativo) " &
                       "VALUES (140, 1, 10, 1402, 1400, 14, 1, '0E', 1, 1, 'GAB', 1)")
        Banco.Executar("INSERT INTO Caixa (Cd_Caixa, Cd_Funcionario, Cd_PessoaUsuaria, Cd_Situacao, Dt_Abertura, No_Sequencial) VALUES (1402, 1, 1, 1, CAST(GETDATE() AS date), 1)")
        Dim CulturaAnterior As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        Try
            Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
            Dim BP As New AutomacaoBombaBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())

            Dim Automacao As AutomacaoBombaBO = BP.Obter(1400, BancoFixture.CdPessoaUsuaria)

            Dim Abastecimento As AbastecimentoBO = BP.ObterAbastecimento(BancoFixture.CdPessoaUsuaria, Automacao)

            Assert.Equal("GetSale" & vbTab & "1", Pedidos.Result)
            Assert.Equal(140, CInt(Abastecimento.CdBico))
            Assert.Equal(120.75D, CDec(Abastecimento.VlTotal))
            Assert.Equal(20.501D, CDec(Abastecimento.QtLitrosAutomacao))
            Assert.Equal(1234.567D, CDec(Abastecimento.NoEncerranteInicial))
            Assert.Equal(1255.068D, CDec(Abastecimento.NoEncerranteFechamento))

            ' The controller hands the same fueling again as sale 2 (same closing meter), then
            ' sale 3: the repeat is skipped and sale 3 is read, so the nozzle has one row for each.
            Dim Repetida As String = String.Join(vbTab, "2", "20261214", "101530", "120.75", "5.890", "20.501", "1234.567", "14", "1", "")
            Dim Proxima As String = String.Join(vbTab, "3", "20261214", "102000", "60.00", "6.000", "10.000", "1255.068", "14", "1", "")
            Pedidos = Task.Run(Function() Responder(Controlador, Repetida) & vbLf & Responder(Controlador, Proxima))

            Abastecimento = BP.ObterAbastecimento(BancoFixture.CdPessoaUsuaria, Automacao)

            Assert.Equal("GetSale" & vbTab & "2" & vbLf & "GetSale" & vbTab & "3", Pedidos.Result)
            Dim Gravados As List(Of AbastecimentoBO) = New AbastecimentoBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario()).Consultar(CdPessoaUsuaria:=BancoFixture.CdPessoaUsuaria, CdBico:=140)
            Assert.Equal({1255.068D, 1265.068D}, Gravados.Select(Function(A) CDec(A.NoEncerranteFechamento)).OrderBy(Function(E) E))
            Assert.Equal(3, CInt(Abastecimento.NoContador))

            ' Nozzle 140 to authorise for R$ 50.50; the preset reaches the controller with a dot.
            Banco.Executar("UPDATE Bico SET Fl_AutorizarAbastecimento = 1, Vl_Abastecimento = 50.50 WHERE Cd_Bico = 140")
            Pedidos = Task.Run(Function() Responder(Controlador, "1", "1"))

            BP.FazerTarefas(Automacao, BancoFixture.CdPessoaUsuaria)

            Assert.Equal("PumpClearPreset" & vbTab & "14" & vbLf & String.Join(vbTab, "PumpPreset", "14", "MONEY", "50.5000", "1", "1402"), Pedidos.Result)
        Finally
            Thread.CurrentThread.CurrentCulture = CulturaAnterior
            Controlador.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Plays the controller for one connection: answers its requests in turn (GetSale with the sale)
    ''' and returns them, one a line.
    ''' </summary>
    Private Shared Function Responder(ByVal Controlador As TcpListener, ByVal ParamArray Respostas As String()) As String
        Using Cliente As TcpClient = Controlador.AcceptTcpClient(), Fluxo As NetworkStream = Cliente.GetStream()
            Dim Leitor As New StreamReader(Fluxo)
            Dim Escritor As New StreamWriter(Fluxo) With {.NewLine = vbLf, .AutoFlush = True}
            Dim Pedidos As New List(Of String)
            For Each Resposta As String In Respostas
                Pedidos.Add(Leitor.ReadLine())
                Escritor.WriteLine(Resposta)
            Next
            Return String.Join(vbLf, Pedidos)
        End Using
    End Function

End Class
