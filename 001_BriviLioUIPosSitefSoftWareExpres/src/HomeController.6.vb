' Builds and sends fuel-sale documents from a POS terminal to the cashback API, and keeps a local
' record of each accrual. For an accrual, one call validates the transaction, saves a status 1
' accrual row, POSTs the sale, saves the reply and then saves the row again as status 2 with the
' returned saleId. For a redemption, another call PUTs the finished sale to the existing sale's
' URL and then records the payment in the till. Both resolve the same chain of data: the single
' loyalty program row, the POS transaction for the terminal, its fueling record and the terminal's
' TEF row. A recovery pass reads saved reply files named by accrual code, completes the status 2
' update, and moves each handled file into a folder of finished files.
Imports System.IO
Imports System.Text
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO
Partial Public Class HomeController
    Inherits System.Web.Mvc.Controller

#Region "Propriedades"
#End Region
    ''' <summary>
    ''' Sends the finished sale (PUT) for a cashback redemption, then records the fuel sale's
    ''' "CASHBACK BEBLUE" receipt in the till. Exactly one BEBLUE program row is required.
    ''' </summary>
    Private Function FinalizarVendaBeblue(TERMINAL As String, CPFCliente As String) As BeblueRetorno
        Dim ListaProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = ProgramaFidelidadeAdministradoraBP.Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If ListaProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ListaProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If
        ' An empty URL returns Nothing instead of throwing, so callers must
        ' handle Nothing.
        If ListaProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            Return Nothing
        End If
        ' The POS transaction is found by terminal alone, and its fueling, cash register,
        ' employee, receipt type and redemption codes drive every later lookup and the till
        ' record; unlike the accrual method, a zero fueling code is not rejected here.
        Dim PosSitefVO As PosSitefVO = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
        If PosSitefVO Is Nothing Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela TransacaoPosSitef")
        End If
        Dim AbastecimentoBO As AbastecimentoBO = AbastecimentoBP.Obter(PosSitefVO.CdAbastecimento, PosSitefVO.CdPessoaUsuaria)
        If AbastecimentoBO Is Nothing Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar de Codigo : " & PosSitefVO.CdAbastecimento.ToString & " que esta na tabela TransacaoPosSitef")
        End If
        Dim ListaTerminalTEFBO As New List(Of TerminalTEFBO)
        ListaTerminalTEFBO = TerminalTEFBP.Consultar(PosSitefVO.CdPessoaUsuaria, 0, TERMINAL, "", "", "")
        If ListaTerminalTEFBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar o cadastrado do terminal : " & TERMINAL & " na tabela TerminalTEF")
        End If
        Dim Info As New Info
        Info.documentType = "NFCe"
        ' The key joins the terminal number padded to 3 digits and the fueling code padded to 10,
        ' e.g. terminal 7 and fueling 1234 give "NFCe007-NFCe0000001234", series "007" and number
        ' "0000001234".
        Info.documentKey = "NFCe" & Format(ListaTerminalTEFBO(0).CdTerminalTEF, "000") & "-NFCe" & Format(PosSitefVO.CdAbastecimento, "0000000000")
        Info.documentNumber = Format(PosSitefVO.CdAbastecimento, "0000000000")
        Info.documentSeries = Format(ListaTerminalTEFBO(0).CdTerminalTEF, "000")
        ' Receipts are matched by the fueling's receipt number, and each one becomes a cashback
        ' payment numbered from 1 in list order, whatever its real receipt type; an empty list
        ' sends an empty payments array instead of throwing.
        Dim ListaRecebimentoBO As List(Of RecebimentoBO) = RecebimentoBP.Consultar(0, "", 0, Contexto.CdPessoaUsuaria, 0, 0, Nothing, Nothing, Nothing, Nothing, 0, 0, AbastecimentoBO.NoRecebimento, "", 0, "", 0, False, -1, -1, "")
        Dim Payment As New List(Of Payment)
        Dim I As Integer = 0
        For Each RecebimentoBO As RecebimentoBO In ListaRecebimentoBO
            Dim Pagamento As New Payment
            I = I + 1
            Pagamento.number = I
            Pagamento.type = "cashback"
            Pagamento.brand = "beblue"
            ' Rounds to two decimals through a formatted string and back to Decimal, so 50.456 is
            ' sent as 50.46.
            Pagamento.amount = CDec(FormatNumber(RecebimentoBO.VlRecebimento, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            Pagamento.paymentReference = RecebimentoBO.NoRecebimento
            Pagamento.metadata = "null"
            Pagamento.status = "FINALIZED"
            Payment.Add(Pagamento)
        Next
        Info.payments = Payment
        ' Each product found gets the same quantity and unit price from the fueling record; if
        ' none is found, the products list is sent empty.
        Dim ListaProdutoBO As List(Of ProdutoBO) = ProdutoBP.Consultar(Contexto.CdPessoaUsuaria, AbastecimentoBO.CdProduto, 0, "", "", 0, -1, -1, "", False, "")
        Dim ListaProduto As New List(Of Product)
        For Each ProdutoBO As ProdutoBO In ListaProdutoBO
            Dim Product As New Product
            Product.productReference = ProdutoBO.CdProduto
            Product.status = "included"
            Product.barcode = ProdutoBO.CdProduto
            Product.description = ProdutoBO.NmProduto
            Product.quantity = CDec(FormatNumber(AbastecimentoBO.QtLitros, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            Product.price = CDec(FormatNumber(AbastecimentoBO.VlPreco, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            Product.discount = CDec(0)
            Product.addition = CDec(0)
            ' The line total is litres times unit price rounded to 2 places, e.g. 20.5 litres at
            ' 5.799 gives 118.8795, sent as 118.88.
            Product.netPrice = CDec(FormatNumber(AbastecimentoBO.QtLitros * CDbl(AbastecimentoBO.VlPreco), 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            ListaProduto.Add(Product)
        Next
        Info.products = ListaProduto
        Dim DtFimVendaAcumulo As String
        ' The date part uses the date separator and is then turned into dashes, followed by "T"
        ' and the TimeSpan text hh:mm:ss, which gains a seven-digit fraction when the end time has
        ' fractional seconds.
        DtFimVendaAcumulo = Format(AbastecimentoBO.DtTermino, "yyyy/MM/dd") & "T" & AbastecimentoBO.DtTermino.TimeOfDay.ToString
        Info.data = DtFimVendaAcumulo.Replace("/", "-")
        Info.netAmount = CDec(FormatNumber(AbastecimentoBO.VlTotal, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
        Info.taxId = ValidarCampo.RetirarMarcadores(CPFCliente)
        ' The seller tax id is the literal text "null" here, while the accrual request sends the
        ' employee's document digits.
        Info.sellerTaxId = "null"
        ' The length check keeps Substring(0, 8) from throwing on short computer names; a name of
        ' exactly eight characters skips the whole test, and a match sends the request to the
        ' alternative base URL.
        If My.Computer.Name.Length > 8 Then
            If My.Computer.Name.Substring(0, 8) = "NBDEVPC1" Or My.Computer.Name = "DESKTOP-DEV0001" Or My.Computer.Name.Substring(0, 8) = "NBBYTEON" Or My.Computer.Name = "DESKTOP-DEV0002" Or My.Computer.Name = "NBBYTEON-TESTE" Or My.Computer.Name = "NBBYTEON6" Or My.Computer.Name = "DESKTOP-DEV0003" Then
                ListaProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
            End If
        End If
        Dim EnviarJson As New EnviarJson()
        ' The payload is written before sending, with "FinalizarVenda" passed in the last argument
        ' where the accrual method passes its accrual code.
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, Nothing, Nothing, Info, Nothing, "FinalizarVenda")
        ' The target is the base URL plus "/sales/" plus the sale id stored on the redemption row
        ' from the POS transaction; if the send throws, the till record on the next line is never
        ' written.
        Dim BeblueRetorno As BeblueRetorno = EnviarJson.Enviar(Of BeblueRetorno)(Info, "PUT", Global.BriviLio.Valor.Comum.BeBlue.DsChaveSistemaNaBeblue, ListaProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales/" & ResgateFidelidadeAdministradoraBP.Obter(PosSitefVO.CdPessoaUsuaria, PosSitefVO.CdResgateFidelidadeAdministradora).DsIdentificacaoVenda, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\POS\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
        ' The fueling total is passed scaled by 100, so 118.88 becomes 11888, labelled "CASHBACK
        ' BEBLUE" and tied to the redemption code.
        CaixaBP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(Contexto.CdPessoaUsuaria, TERMINAL, PosSitefVO.CdCaixa, PosSitefVO.CdAbastecimento, PosSitefVO.CdFuncionario.ToString.Trim, PosSitefVO.CdTipoRecebimento, "CASHBACK BEBLUE", AbastecimentoBO.VlTotal * 100, Nothing, 0, PosSitefVO.CdResgateFidelidadeAdministradora, False, 0, 0, 0)
        Return BeblueRetorno
    End Function

    ''' <summary>
    ''' Runs checks, a status 1 save, the POST and a status 2 save in that order and returns the API
    ''' reply, or Nothing when the program row has no URL; every failed check throws before any
    ''' accrual row exists.
    ''' </summary>
    Private Function MontaSolicitacaoAcumulo(TERMINAL As String, CPFCliente As String) As BeblueRetorno
        Dim Dados As New StringBuilder

        ' Stays 0 until the first save returns the new accrual row's code, which then links the
        ' saved files and the second save.
        Dim CdAcumuloFidelidadeAdministradora As Integer = 0
        Dim ListaProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = ProgramaFidelidadeAdministradoraBP.Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If ListaProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ListaProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If
        If ListaProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            Return Nothing
        End If
        Dim PosSitefVO As PosSitefVO = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
        If PosSitefVO Is Nothing Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela TransacaoPosSitef")
        End If
        ' A POS transaction with no fueling code is treated as pre-fueling and cannot accrue.
        If PosSitefVO.CdAbastecimento = 0 Then
            Throw New Exception("Nao e permitido acumular BeBlue no pre abastecimento")
        End If

        Dim AbastecimentoBO As AbastecimentoBO = AbastecimentoBP.Obter(PosSitefVO.CdAbastecimento, PosSitefVO.CdPessoaUsuaria)
        If AbastecimentoBO Is Nothing Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar de Codigo : " & PosSitefVO.CdAbastecimento.ToString & " que esta na tabela TransacaoPosSitef")
        End If
        ' Stops a second accrual for a fueling that already has one recorded.
        If AcumuloFidelidadeAdministradoraAbastecimentoBP.VerificarSeHouveAcumulo(PosSitefVO.CdPessoaUsuaria, PosSitefVO.CdAbastecimento) = True Then
            Throw New Exception("Já houve acumulo para o abastecimento de Codigo : " & PosSitefVO.CdAbastecimento.ToString & " que esta na tabela AcumuloFidelidadeAdministradoraAbastecimento")
        End If
        Dim ListaTerminalTEFBO As New List(Of TerminalTEFBO)
        ListaTerminalTEFBO = TerminalTEFBP.Consultar(PosSitefVO.CdPessoaUsuaria, 0, TERMINAL, "", "", "")
        If ListaTerminalTEFBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar o cadastrado do terminal : " & TERMINAL & " na tabela TerminalTEF")
        End If
        ' The status 1 row with an empty saleId is stored before any network call, so a send that
        ' fails still leaves the accrual on record.
        CdAcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradoraBP.SalvarAcumoloBeBlue(PosSitefVO.CdPessoaUsuaria, _
                    ValidarCampo.RetirarMarcadores(CPFCliente), PosSitefVO.CdAbastecimento, AbastecimentoBO.VlTotal, String.Empty, 1, 0)

        Dim DadosBeblue As New Beblue
        ' On the listed computer names the store key is the fixed literal; everywhere else,
        ' including names of eight characters or fewer, it comes from the program row.
        If My.Computer.Name.Length > 8 Then
            If My.Computer.Name.Substring(0, 8) = "NBDEVPC1" Or My.Computer.Name = "DESKTOP-DEV0001" Or My.Computer.Name.Substring(0, 8) = "NBBYTEON" Or My.Computer.Name = "DESKTOP-DEV0002" Or My.Computer.Name = "NBBYTEON-TESTE" Or My.Computer.Name = "NBBYTEON6" Or My.Computer.Name = "DESKTOP-DEV0003" Then
                DadosBeblue.storeKey = "00000000-0000-0000-0000-000000000000"
            Else
                DadosBeblue.storeKey = ListaProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
            End If
        Else
            DadosBeblue.storeKey = ListaProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
        End If
        DadosBeblue.terminalId = Format(ListaTerminalTEFBO(0).CdTerminalTEF, "000")
        ' The sale reference is built exactly like the document key, so both carry the same
        ' terminal and fueling numbers.
        DadosBeblue.saleReference = "NFCe" & Format(ListaTerminalTEFBO(0).CdTerminalTEF, "000") & "-NFCe" & Format(PosSitefVO.CdAbastecimento, "0000000000")
        DadosBeblue.metadata = "null"
        DadosBeblue.completed = True
        Dim Info As New Info
        Info.documentType = "NFCe"
        Info.documentKey = "NFCe" & Format(ListaTerminalTEFBO(0).CdTerminalTEF, "000") & "-NFCe" & Format(PosSitefVO.CdAbastecimento, "0000000000")
        Info.documentNumber = Format(PosSitefVO.CdAbastecimento, "0000000000")
        Info.documentSeries = Format(ListaTerminalTEFBO(0).CdTerminalTEF, "000")
        DadosBeblue.info = Info
        Dim ListaRecebimentoBO As List(Of RecebimentoBO) = RecebimentoBP.Consultar(0, "", 0, Contexto.CdPessoaUsuaria, 0, 0, Nothing, Nothing, Nothing, Nothing, 0, 0, AbastecimentoBO.NoRecebimento, "", 0, "", 0, False, -1, -1, "")
        Dim Payment As New List(Of Payment)
        Dim I As Integer = 0
        ' Unlike the redemption call, an accrual with no receipts is refused.
        If ListaRecebimentoBO.Count = 0 Then
            Throw New Exception("Não foi possivel encontrar recebimento para abastecimento : " & AbastecimentoBO.CdAbastecimento.ToString & " para fazer o acumulo")
        End If
        For Each RecebimentoBO As RecebimentoBO In ListaRecebimentoBO
            Dim Pagamento As New Payment
            I = I + 1
            Pagamento.number = I
            ' The receipt type code wins first and the card kind only decides the rest, e.g. a
            ' receipt of another type with NoTipoBandeiraCartao 2 becomes "credit", and anything
            ' unmatched falls back to "money".
            If RecebimentoBO.CdTipoRecebimento = 5 Then
                Pagamento.type = "money"
            ElseIf RecebimentoBO.CdTipoRecebimento = 198 Then
                Pagamento.type = "cashback"
            ElseIf RecebimentoBO.NoTipoBandeiraCartao = 1 Then
                Pagamento.type = "debit"
            ElseIf RecebimentoBO.NoTipoBandeiraCartao = 2 Then
                Pagamento.type = "credit"
            Else
                Pagamento.type = "money"
            End If
            If RecebimentoBO.CdTipoRecebimento = 198 Then
                Pagamento.brand = "beblue"
            Else
                ' The brand is a case-insensitive search of the receipt type name, checking "visa"
                ' before "master", so "MasterCard Credito" gives "master".
                If InStr(1, RecebimentoBO.NmTipoRecebimento, "visa", CompareMethod.Text) > 0 Then
                    Pagamento.brand = "visa"
                ElseIf InStr(1, RecebimentoBO.NmTipoRecebimento, "master", CompareMethod.Text) > 0 Then
                    Pagamento.brand = "master"
                Else
                    Pagamento.brand = "none"
                End If
            End If
            Pagamento.amount = CDec(FormatNumber(RecebimentoBO.VlRecebimento, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            Pagamento.paymentReference = RecebimentoBO.NoRecebimento
            Pagamento.metadata = "null"
            Pagamento.status = "FINALIZED"
            Payment.Add(Pagamento)
        Next
        Info.payments = Payment
        Dim ListaProdutoBO As List(Of ProdutoBO) = ProdutoBP.Consultar(Contexto.CdPessoaUsuaria, AbastecimentoBO.CdProduto, 0, "", "", 0, -1, -1, "", False, "")
        Dim ListaProduto As New List(Of Product)
        ' An accrual for a fueling whose product cannot be found is refused.
        If ListaProdutoBO.Count = 0 Then
            Throw New Exception("Não foi possivel encontrar o item do abastecimento  CdProduto : " & AbastecimentoBO.CdProduto.ToString & " para fazer o acumulo")
        End If
        For Each ProdutoBO As ProdutoBO In ListaProdutoBO
            Dim Product As New Product
            Product.productReference = ProdutoBO.CdProduto
            Product.status = "included"
            Product.barcode = ProdutoBO.CdProduto
            Product.description = ProdutoBO.NmProduto
            Product.quantity = CDec(FormatNumber(AbastecimentoBO.QtLitros, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            Product.price = CDec(FormatNumber(AbastecimentoBO.VlPreco, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            Product.discount = CDec(0)
            Product.addition = CDec(0)
            Product.netPrice = CDec(FormatNumber(AbastecimentoBO.QtLitros * CDbl(AbastecimentoBO.VlPreco), 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            ListaProduto.Add(Product)
        Next
        Info.products = ListaProduto
        Dim DtFimVendaAcumulo As String
        DtFimVendaAcumulo = Format(AbastecimentoBO.DtTermino, "yyyy/MM/dd") & "T" & AbastecimentoBO.DtTermino.TimeOfDay.ToString
        Info.data = DtFimVendaAcumulo.Replace("/", "-")
        Info.netAmount = CDec(FormatNumber(AbastecimentoBO.VlTotal, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
        Info.taxId = ValidarCampo.RetirarMarcadores(CPFCliente)
        ' The seller tax id is the employee's CNPJ or CPF with its markers removed, matching how
        ' the customer's CPF is cleaned.
        Info.sellerTaxId = ValidarCampo.RetirarMarcadores(PessoaBP.ObterCnpjOuCPF(PosSitefVO.CdFuncionario))
        If My.Computer.Name.Length > 8 Then
            If My.Computer.Name.Substring(0, 8) = "NBDEVPC1" Or My.Computer.Name = "DESKTOP-DEV0001" Or My.Computer.Name.Substring(0, 8) = "NBBYTEON" Or My.Computer.Name = "DESKTOP-DEV0002" Or My.Computer.Name = "NBBYTEON-TESTE" Or My.Computer.Name = "NBBYTEON6" Or My.Computer.Name = "DESKTOP-DEV0003" Then
                ListaProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
            End If
        End If
        Dim EnviarJson As New EnviarJson()
        ' The request is saved under the accrual code before sending.
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, DadosBeblue, Nothing, Nothing, Nothing, CdAcumuloFidelidadeAdministradora)
        ' The sale is POSTed to the base URL plus "/sales", after the URL may have been switched
        ' by the computer name check.
        Dim BeblueRetorno As BeblueRetorno = EnviarJson.Enviar(Of BeblueRetorno)(DadosBeblue, "POST", Global.BriviLio.Valor.Comum.BeBlue.DsChaveSistemaNaBeblue, ListaProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales", _
            Constante.CAMIMHO_ARQUIVOS_COMUNS & "\POS\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
        ' The reply is saved under the same accrual code before the database update.
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, Nothing, Nothing, Nothing, BeblueRetorno, CdAcumuloFidelidadeAdministradora)
        ' The second save passes the accrual code from the first save, status 2 and the returned
        ' saleId, and uses the rounded net amount rather than the raw fueling total.
        AcumuloFidelidadeAdministradoraBP.SalvarAcumoloBeBlue(PosSitefVO.CdPessoaUsuaria, _
                ValidarCampo.RetirarMarcadores(CPFCliente), PosSitefVO.CdAbastecimento, Info.netAmount, BeblueRetorno.saleId, 2, CdAcumuloFidelidadeAdministradora)
        Return BeblueRetorno
    End Function

    ''' <summary>
    ''' Reads each saved reply in BeBlueRetorno and finishes the status 2 update for its accrual. A
    ''' file name that is not an integer plus ".txt" makes Integer.Parse throw. The error is logged,
    ''' the file stays in place and the pass goes on with the next file.
    ''' </summary>
    Public Sub ReprocessarAcumuloQueEstaoNaPastaRetornoBeblue()
        Dim Arquivo As StreamReader
        Dim Dados As String = String.Empty
        Dim CashBack As String = String.Empty
        Dim CdAcumuloFidelidadeAdministradora As Integer = 0
        Try
            ' If this folder does not exist, GetFiles throws, the outer catch logs it and no file
            ' is handled in that pass.
            Dim MyFolder As String = ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlueRetorno"
            Dim ArquivosRetornoBeBlue As DirectoryInfo = New DirectoryInfo(MyFolder)
            Dim MyFileInfo As FileInfo() = ArquivosRetornoBeBlue.GetFiles
            For Each file As FileInfo In MyFileInfo
                Arquivo = New StreamReader(file.FullName)
                Dados = Arquivo.ReadToEnd
                Arquivo.Close()
                ' Only the first comma-separated piece is ever examined, because the loop either
                ' throws or exits on its first turn, so saleId must appear before the first comma
                ' of the reply.
                Dim ListaDados As String() = Dados.Split(",")
                Try
                For I = 0 To ListaDados.Length - 1
                    If ListaDados(I).IndexOf("saleId") < 0 Then
                        Throw New Exception("Retorno BeBlue sem saleId no arquivo : " & file.Name)
                    End If
                    ' Skipping 9 characters passes over saleId and the three characters quote,
                    ' colon, quote after it, so a first piece of {"saleId":"A1B2" yields A1B2" and
                    ' the quotes are stripped later.
                    CashBack = ListaDados(I).Substring((ListaDados(I).IndexOf("saleId") + 9))
                    ' The accrual code is the file name without ".txt", so "42.txt" gives 42.
                    CdAcumuloFidelidadeAdministradora = Integer.Parse(file.Name.Replace(".txt", ""))
                    Arquivo.Dispose()
                    Arquivo.Close()
                    Exit For
                Next
                Catch ex As Exception
                    Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
                    ' A file with no saleId or a bad name is skipped for this pass and left in the
                    ' folder.
                    Continue For
                End Try
                Try
                    ' Quotes are removed from the saleId before the status 2 update for the
                    ' accrual code taken from the file name.
                    AcumuloFidelidadeAdministradoraBP.ReprocessarAcumoloBeBlueNotaSaida(Contexto.CdPessoaUsuaria, CashBack.Replace("""", ""), 2, CdAcumuloFidelidadeAdministradora)
                    ' The file is moved only after the update succeeds; if the update throws, the
                    ' file stays and is tried again in a later pass.
                    RemoverArquivoDeTransacaoConfirmada(CdAcumuloFidelidadeAdministradora)
                Catch ex As Exception
                    Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
                End Try
            Next
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Sub
    ''' <summary>
    ''' Takes a confirmed reply file for one accrual code out of BeBlueRetorno, so the recovery pass
    ''' does not handle it again; any error is logged and not rethrown, so the caller's database
    ''' update stands.
    ''' </summary>
    Private Sub RemoverArquivoDeTransacaoConfirmada(CdAcumuloFidelidadeAdministradora As Integer)
        Try
            ' The destination folder is created on first use, so the move below has a place to go.
            If Not Directory.Exists(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluido") Then
                Directory.CreateDirectory(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluido")
            End If
            Dim ArquivosRetornoBeBlue As DirectoryInfo = New DirectoryInfo(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlueRetorno")
            Dim MyFileInfo As FileInfo() = ArquivosRetornoBeBlue.GetFiles
            For Each file As FileInfo In MyFileInfo
                ' The match is on the exact file name, code plus ".txt", and stops at the first
                ' hit.
                If file.Name = CdAcumuloFidelidadeAdministradora.ToString & ".txt" Then
                    ' When a file with the same name is already in the finished folder, the source
                    ' is deleted instead of moved, since a move onto an existing file would throw
                    ' and leave the file to be processed again.
                    If My.Computer.FileSystem.FileExists(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluido\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(file.FullName)
                    Else
                        My.Computer.FileSystem.MoveFile(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlueRetorno\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluido\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Sub
End Class
