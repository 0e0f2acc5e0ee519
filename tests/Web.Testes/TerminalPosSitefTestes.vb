Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A POS Sitef terminal playing its jobs against the running app. Each job uses its own terminal
''' and fueling of DadosDoTerminal.sql: T1/101 (R$ 55,00), T2/102 (R$ 110,00), T3/103 (R$ 27,50).
''' </summary>
Public Class TerminalPosSitefTestes
    Implements IClassFixture(Of AppFixture)

    Private ReadOnly App As AppFixture

    Public Sub New(ByVal App As AppFixture)
        Me.App = App
    End Sub

    Private Function Formulario(ParamArray Itens As String()) As Dictionary(Of String, String)
        Dim Campos As New Dictionary(Of String, String)
        For i As Integer = 0 To Itens.Length - 1 Step 2
            Campos(Itens(i)) = Itens(i + 1)
        Next
        Return Campos
    End Function

    ''' <summary>A sale starts at Index (which loads the company) and its "Nova venda" link, autenticacao.</summary>
    Private Function Autenticar(ByVal DsTerminal As String) As Resposta
        Assert.Contains("Operacao finalizada", App.Pedir("/Home/Index?TERMINAL=" & DsTerminal).Texto)
        Return App.Pedir("/Home/autenticacao?TERMINAL=" & DsTerminal & "&NUMERO_SERIE=123456&VERSAO_APL=1.0&MODALIDADE_APL=1")
    End Function

    ''' <summary>The fueling is taken at the terminal: its pre-receipt and TEF transaction are opened.</summary>
    Private Function Receber(ByVal DsTerminal As String, ByVal CdAbastecimento As Integer, ByVal VlCentavos As Integer) As Integer
        Dim Pagina = App.Pedir("/Home/recebimento?Terminal=" & DsTerminal & "&CdFuncionario=10&CdCaixa=1&CdAbastecimento=" & CdAbastecimento & "&VlTotal=" & VlCentavos & "&DtTermino=")
        Assert.True(Pagina.Status = HttpStatusCode.OK, Pagina.Destino)
        Assert.Contains("Abastecimento: " & CdAbastecimento & " Valor: " & VlCentavos, Pagina.Texto)
        Return CInt(Regex.Match(Pagina.Texto, "Transacao: (\d+)").Groups(1).Value)
    End Function

    <Fact>
    Public Sub VendaEmDinheiroRecebeOAbastecimentoEAcumulaNaBeblue()
        Dim Pagina = Autenticar("T1")
        Assert.Contains("Terminal: T1 Serie: 123456", Pagina.Texto)
        Pagina = App.Pedir("/Home/bico", Formulario("TERMINAL", "T1", "CdFuncionario", "10", "Login", "1234"))
        Assert.Contains("Funcionario: 10", Pagina.Texto)
        Pagina = App.Pedir("/Home/abastecimento", Formulario("TERMINAL", "T1", "CdFuncionario", "10"))
        Assert.Contains("GASOLINA COMUM", Pagina.Texto)
        ' Each pending fueling of the open cashier leads to recebimento with its value in cents.
        Dim Link As String = Regex.Match(Pagina.Texto, "href=""(/Home/recebimento[^""]*CdAbastecimento=101&[^""]*)""").Groups(1).Value
        Assert.Contains("VlTotal=5500", Link)
        Pagina = App.Pedir(Link)
        Assert.Contains("Abastecimento: 101 Valor: 5500", Pagina.Texto)

        Pagina = App.Pedir("/Home/dinheiro?TERMINAL=T1&VlTotal=5500")
        Assert.Contains("Pagamento em dinheiro registrado", Pagina.Texto)
        Assert.Equal(55D, CDec(App.Consultar("SELECT r.Vl_Recebimento FROM Recebimento r JOIN Abastecimento a ON a.No_Recebimento = r.No_Recebimento WHERE a.Cd_Abastecimento = 101 AND r.Cd_TipoRecebimento = 5")))

        ' Index closes the sale: the customer's CPF earns cashback at Beblue, the terminal's state goes.
        Pagina = App.Pedir("/Home/Index?TERMINAL=T1&CPFBeblue=52998224725")
        Assert.Contains("Operacao finalizada", Pagina.Texto)
        Assert.Equal(1, CInt(App.Consultar("SELECT COUNT(*) FROM AcumuloFidelidadeAdministradora WHERE Ds_CPFCliente = '52998224725' AND Ds_IdentificacaoVenda IS NOT NULL")))
        Assert.Equal(0, CInt(App.Consultar("SELECT COUNT(*) FROM TransacaoPosSitef WHERE Ds_Identificacao = 'T1'")))
    End Sub

    <Fact>
    Public Sub VendaNoCartaoConfirmaATransacaoTEF()
        Autenticar("T2")
        Dim NoTransacaoTEF As Integer = Receber("T2", 102, 11000)
        Dim Agora As String = Date.Now.ToString("yyyyMMddHHmmss")
        Dim Pagina = App.Pedir("/Home/cartao", Formulario("EMPRESA", "00000001", "TIPO_TRN", "2", "MOD_TRN", "1", "TERMINAL", "T2",
            "CODRESP", "00", "CODTRANS", "01", "VALOR", "11000", "REDE_AUT", "00005", "BANDEIRA", "00001", "NUM_PARC", "1", "TIPO_PARC", "0",
            "NSU_SITEF", "123456", "NSU_HOST", "987654321", "COD_AUTORIZACAO", "A1B2C3", "VLTROCO", "0", "COMP_CUPOM_FISCAL", NoTransacaoTEF.ToString(),
            "COMP_DATA_FISCAL", Agora.Substring(0, 8), "COMP_HORA_FISCAL", Agora.Substring(8), "DATAHORA_SITEF", Agora,
            "PAN_CARTAO_MASCARADO", "411111******1111", "VENCIMENTO_CARTAO", "1230", "NOME_PORTADOR", "MARIA SILVA", "REENVIO", "0"))
        Assert.Contains("Pagamento com cartao registrado. Terminal: T2 Funcionario: 10 Valor: 11000", Pagina.Texto)

        ' The TEF transaction is confirmed at the PDV (11) with the card's data, and its receipt is the card's.
        Assert.Equal(11, CInt(App.Consultar("SELECT No_AndamentoTransacaoTEF FROM TransacaoTEF WHERE No_TransacaoTEF = " & NoTransacaoTEF)))
        Assert.Equal("VISA CREDIT", CStr(App.Consultar("SELECT Nm_Bandeira FROM TransacaoTEF WHERE No_TransacaoTEF = " & NoTransacaoTEF)))
        Assert.Equal("Redecard VISA CREDIT", CStr(App.Consultar("SELECT REDE_AUT + ' ' + BANDEIRA FROM LogSitefPos WHERE No_TransacaoTEF = " & NoTransacaoTEF)))
        Assert.Equal(110D, CDec(App.Consultar("SELECT r.Vl_Recebimento FROM Recebimento r JOIN TransacaoTEF t ON t.No_Recebimento = r.No_Recebimento WHERE t.No_TransacaoTEF = " & NoTransacaoTEF & " AND r.Cd_TipoRecebimento = 197")))
        ' The Sitef data is kept in the terminals' folder, moved to ProcessamentoConcluido once recorded.
        Assert.Contains("NSU_HOST =987654321", IO.File.ReadAllText(IO.Path.Combine(App.PastaTerminais, "POS", "ProcessamentoConcluido", NoTransacaoTEF & ".txt")))
    End Sub

    <Fact>
    Public Sub ResgateDeCashbackBeblueComCodigoPorSms()
        Autenticar("T3")
        Receber("T3", 103, 2750)
        Dim Pagina = App.Pedir("/Home/cashbackbeblue?Terminal=T3")
        Assert.Contains("Venda Beblue iniciada. Terminal: T3", Pagina.Texto)
        Pagina = App.Pedir("/Home/realizarpagamento?Terminal=T3&CPFBeblue=39053344705")
        Assert.Contains("Codigo enviado por SMS. Terminal: T3 CPF: 39053344705", Pagina.Texto)

        Pagina = App.Pedir("/Home/realizarpagamento?Terminal=T3&CPFBeblue=39053344705&CodeBeblue=" & App.CodigoSms("39053344705"))
        Assert.Equal(HttpStatusCode.Found, Pagina.Status)
        Assert.Equal("/", Pagina.Destino)
        ' Beblue was paid the fueling's value, and the redemption opened with the sale holds that sale.
        Dim Pagamentos = Regex.Matches(App.LogBeblue(), "payment \S+ of sale (\S+) amount 27.5 by CPF 39053344705")
        Assert.NotEqual(0, Pagamentos.Count)
        Assert.Equal(Pagamentos(Pagamentos.Count - 1).Groups(1).Value, CStr(App.Consultar("SELECT Ds_IdentificacaoVenda FROM ResgateFidelidadeAdministradora WHERE Ds_CPFCliente = '39053344705'")))
    End Sub

    <Fact>
    Public Sub IndexRecusaAcumularAlemDoLimiteDoDia()
        ' The customer of DadosDoTerminal.sql already accumulated twice today, the program's daily limit.
        Dim Pagina = App.Pedir("/Home/Index?TERMINAL=T1&CPFBeblue=111.444.777-35")
        Assert.Equal(HttpStatusCode.Found, Pagina.Status)
        Assert.Equal("/Home/mensagem?DsMensagem=Não e permitido acumular mais que  : 2 por dia", Pagina.Destino)
        Assert.Contains("Nao e permitido acumular mais que  : 2 por dia", App.Pedir(Pagina.Destino).Texto)
    End Sub

    <Fact>
    Public Sub SenhaErradaDoFrentistaLevaAMensagem()
        Autenticar("T2")
        Dim Pagina = App.Pedir("/Home/bico", Formulario("TERMINAL", "T2", "CdFuncionario", "10", "Login", "9999"))
        Assert.Equal(HttpStatusCode.Found, Pagina.Status)
        Assert.Equal("/Home/mensagem?DsMensagem=Login ou Usuario invalido para Funcionario de codigo : 10", Pagina.Destino)
    End Sub

End Class
