' Handles a cash register's link to the general cash book and to bank accounts: undoing a register
' union, previewing and posting the money, supply and bank-transfer entries of a closing, and
' reading period cash differences. Public methods open the shared BDados connection and close it
' in Finally, and the methods that write several records wrap the work in a RequiresNew
' TransactionScope, so a throw before scope.Complete rolls every write back. The Friend and
' Private helpers open no connection of their own and expect a caller to have BDados open. Posted
' cash-book entries carry NoSequenciaLancamentoCaixa 1 for money and 2 for supply, and the delete
' helpers select entries by those same numbers.
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador


Partial Public Class CaixaBP
    ''' <summary>
    ''' Splits every register joined to CaixaBO back into its own open register and saves them all
    ''' in one transaction.
    ''' </summary>
    Public Sub SalvarDesfazerUniaoCaixa(CaixaBO As CaixaBO)
        Dim CaixaBOSecundario As New CaixaBO(BDados)
        Dim LCCaixasASeremDesunidos As New List(Of CaixaBO)
        ' Both checks run before any connection or transaction is opened, so a rejected call
        ' writes nothing.
        LCCaixasASeremDesunidos = CaixaUnidoAEsse(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
        If LCCaixasASeremDesunidos.Count = 0 Then
            Throw New Exception("Não encontrado caixa unido a esse.")
        End If
        ' Situation 1 is the only state accepted here, and each secondary register is put back
        ' into that same situation below.
        If CaixaBO.CdSituacao <> 1 Then
            Throw New Exception("Permitido desfazer a união apenas com o caixa aberto.")
        End If
        Try
            Using scope As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The primary register is unlinked first; its own changes are only persisted by
                ' the _alterar after the loop.
                CaixaBO._desfazerUniaoDesseCaixa()
                For Each LCCaixaSecundaria As CaixaBO In LCCaixasASeremDesunidos
                    ' One CaixaBO instance is reused for every secondary register, so Limpar must
                    ' run first to drop the previous register's loaded values before the keys are
                    ' set and _consultarCaixa reloads it.
                    With CaixaBOSecundario
                        .Limpar()
                        .CdPessoaUsuaria = CaixaBO.CdPessoaUsuaria
                        .CdCaixa = LCCaixaSecundaria.CdCaixa
                        ._consultarCaixa(False)
                        .CdSituacao = 1
                        ._alterar()
                    End With
                Next
                CaixaBO._alterar()
                ' Only reached when every secondary and the primary were saved; any earlier
                ' exception leaves the scope incomplete and disposal rolls all of them back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Public entry point that opens the connection around the Friend query of the same name, which
    ''' cannot open it itself.
    ''' </summary>
    Public Function VerificarSeExisteUniaoCaixaParaDataEmQuestao(CdPessoaUsuaria As Integer, DtAbertura As Date) As Integer
        Try
            BDados.AbrirConexao()
            Return _verificarSeExisteUniaoCaixaParaDataEmQuestao(CdPessoaUsuaria, DtAbertura)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Computes, without writing anything, the values a general cash posting would use, reading
    ''' through the same data-layer calls as the posting helpers below.
    ''' </summary>
    Public Function ObterLançamentoDoCaixaGeral(CdPessoaUsuaria As Integer, CdCaixa As Integer, CdFuncionario As Integer, NmFuncionario As String, DtAbertura As Date, DtLancamentoCaixaGeral As Date, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As CaixaGeralVO
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim CaixaGeralVO = New CaixaGeralVO

        Try
            BDados.AbrirConexao()
            'Lançamento do dinheiro
            CaixaGeralVO.VlDinheiroNoCaixaNaoSangrado = CaixaDAL._valorRecebimentosEmDinheiroNaoSangrado(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)
            'Lançamento do Suprimento
            CaixaGeralVO.VlSuprimentoNoCaixa = CaixaDAL._valorSuprimentoEmDinheiroNaoLancadoCaixaGeral(BDados, CdCaixa)
            ' Same rule as _lancarSuprimentoCaixaGeral, so a preview fails exactly where the real
            ' posting would.
            If CaixaGeralVO.VlSuprimentoNoCaixa < 0 Then
                Throw New Exception("Não é permitido valor negativo no caixa geral")
            End If
            'SOMAR os recebimentos do tipo transferencia bancaria feitos NESTE DIA 
            Dim LCRecebimentoTransferenciaBanco As New List(Of RecebimentoBO)
            ' Bank-transfer receipts are summed into VlRecebimentoDinheiro; zero amounts are
            ' skipped, which leaves the total unchanged.
            LCRecebimentoTransferenciaBanco = _RecebimentoBP._recebimentoTransferenciaBanco(CdPessoaUsuaria, CdCaixa, True)
            For Each recebimentoTransf As RecebimentoBO In LCRecebimentoTransferenciaBanco
                If recebimentoTransf.VlRecebimento <> 0 Then
                    CaixaGeralVO.VlRecebimentoDinheiro += recebimentoTransf.VlRecebimento
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return CaixaGeralVO

    End Function

    ''' <summary>
    ''' Posts a register's closing to the general cash book and bank accounts as one unit: money,
    ''' then supply, then bank credits, then a consistency check, then optional reconciliation.
    ''' </summary>
    Public Sub LancarValoresNoCaixaGeral(CaixaBO As CaixaBO, IcConciliarCaixaGeral As Boolean)
        Try
            Using scope As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                _lancarDinheiroCaixaGeral(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.CdFuncionario, CaixaBO.NmFuncionario, CaixaBO.DtAbertura, CaixaBO.DtLancamentoCaixaGeral, CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos)
                _lancarSuprimentoCaixaGeral(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.CdFuncionario, CaixaBO.NmFuncionario, CaixaBO.DtAbertura, CaixaBO.DtLancamentoCaixaGeral)
                _lancarCreditoContaBanco(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                ' The check runs after all three postings inside the open transaction, so a
                ' mismatch throws before Complete and every entry just inserted is rolled back.
                If _existeErroLancamentoCaixaGeral(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos) Then
                    ' Mode 2 compares against the sum of money withdrawals; any other mode
                    ' compares against money receipts, and only the error text differs.
                    If CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then
                        Throw New Exception("A soma das sangrias em dinheiro não confere com o valor lançado no caixa geral.")
                    Else
                        Throw New Exception("A soma dos recebimentos em dinheiro não confere com o valor lançado no caixa geral.")
                    End If
                End If
                ' Reconciliation shares the same transaction, so a failure there also undoes the
                ' postings.
                If IcConciliarCaixaGeral Then
                    _conciliarCaixaGeral(CaixaBO)
                End If
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cash difference of one employee for a window derived from the month and from
    ''' company parameter type 5.
    ''' </summary>
    Public Function ObterDiferencaDeCaixaDoFuncionario(CdPessoaUsuaria As Integer, CdFuncionario As Integer, NoAno As Integer, NoMes As Integer) As Decimal
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim VlDifencaCaixa As Decimal

        Try
            BDados.AbrirConexao()
            ' The parameter is read for Contexto.CdPessoaUsuaria, not for the CdPessoaUsuaria
            ' argument; only the first returned row is used.
            Dim LCParametroEmpresaUsuariaBO = _ParametroEmpresaUsuariaBP._consultar(0, Contexto.CdPessoaUsuaria, 5, "", Date.MinValue, Date.MinValue, "", -1)
            If LCParametroEmpresaUsuariaBO.Count = 0 Then
                Throw New Exception("Não foi possivel encontrar registro na tabela 'ParametroEmpresaUsuaria' com o CdTipoParametroEmpresaUsuaria = 5")
            End If

            ' Window example: for a 30-day month and a parameter value of 25, Abs(30 - 25) = 5, so
            ' DtInicio is the 1st of the month minus 5 days and DtFim is day 25. A non-numeric
            ' parameter throws on Integer.Parse, and a value larger than the month's days makes
            ' the DtFim constructor throw.
            Dim NoCongelamentoSaldoVendedor As Integer = Math.Abs(Integer.Parse(DateTime.DaysInMonth(NoAno, NoMes)) - Integer.Parse(LCParametroEmpresaUsuariaBO(0).DsValorParametroEmpresaUsuaria))
            Dim DtInicio As Date = New Date(NoAno, NoMes, "01")
            DtInicio = New Date(NoAno, NoMes, "01").AddDays(0 - NoCongelamentoSaldoVendedor) ' Total de dias menos referente ao congelamento
            Dim DtFim As Date = New Date(NoAno, NoMes, Integer.Parse(LCParametroEmpresaUsuariaBO(0).DsValorParametroEmpresaUsuaria))
            VlDifencaCaixa = CaixaDAL._obterDiferencaDeCaixaDoFuncionario(BDados, CdPessoaUsuaria, CdFuncionario, DtInicio, DtFim)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return VlDifencaCaixa
    End Function

    ''' <summary>
    ''' Refreshes the general cash balance before recording this register's reconciliation at
    ''' DtLancamentoCaixaGeral; it has no connection or transaction handling and in this file is
    ''' called only from LancarValoresNoCaixaGeral, inside that scope.
    ''' </summary>
    Friend Sub _conciliarCaixaGeral(CaixaBO As CaixaBO)
        _LanCaixaGeralBP._atualizaSaldoCaixaGeral(CaixaBO.CdPessoaUsuaria)
        _LanCaixaGeralBP._incluirConciliacaoDoCaixa(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.DtLancamentoCaixaGeral)
    End Sub
    ''' <summary>
    ''' This and the following Friend wrappers only build the data-layer object and forward BDados
    ''' with the arguments, so the caller must already hold the connection open.
    ''' </summary>
    Friend Function _obterSequencialDoCaixa(CdPessoaUsuaria As Integer, CdFuncionario As Integer, DtAbertura As Date) As Integer
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._obterSequencialDoCaixa(BDados, CdPessoaUsuaria, CdFuncionario, DtAbertura)
    End Function

    Friend Function _ObterDataDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Date
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._obterDataDoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Friend Function _consultarValorTotalDeAbastecimentoPendente(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Decimal
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._consultarValorTotalDeAbastecimentoPendente(BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Friend Function _obterValorRecebimento(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, CdTipoRecebimento As Integer) As Decimal
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._obterValorRecebimento(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, CdTipoRecebimento)
    End Function

    ''' <summary>
    ''' Returns the first row the data layer yields as a NotaSaidaRecebimentoVO, or Nothing when
    ''' there are no rows.
    ''' </summary>
    Friend Function _verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As NotaSaidaRecebimentoVO
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim DataReader As DbDataReader = Nothing

        Dim RetornoVO As NotaSaidaRecebimentoVO = Nothing

        Try
            DataReader = CaixaDAL._verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
            If DataReader.Read() Then
                Dim NotaSaidaRecebimentoVO = New NotaSaidaRecebimentoVO()
                With NotaSaidaRecebimentoVO
                    ' Database nulls in any of the three columns become zero rather than failing
                    ' the assignment.
                    If Not IsDBNull(DataReader("No_Nota")) Then
                        .NoNota = DataReader("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If Not IsDBNull(DataReader("Vl_TotalLiquidoDaNota")) Then
                        .VlTotalLiquidoDaNota = DataReader("Vl_TotalLiquidoDaNota")
                    Else
                        .VlTotalLiquidoDaNota = 0D
                    End If
                    If Not IsDBNull(DataReader("Vl_TotalDoRecebimento")) Then
                        .VlTotalDoRecebimento = DataReader("Vl_TotalDoRecebimento")
                    Else
                        .VlTotalDoRecebimento = 0D
                    End If
                End With
                RetornoVO = NotaSaidaRecebimentoVO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether reading succeeded or threw, since the shared connection
            ' stays open for the caller.
            If DataReader IsNot Nothing Then DataReader.Close()
        End Try

        _verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa = RetornoVO

    End Function

    Friend Sub _atualizarSangriaCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer, VlSobraSangria As Decimal, VlFaltaSangria As Decimal)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        CaixaDAL._atualizarSangriaCaixa(BDados, CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria)
    End Sub

    Friend Sub _ressincronizarTodosRegistrosDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        CaixaDAL._ressincronizarTodosRegistrosDoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Friend Sub _excluirUltimoItemDuplicadoNoFechamentoDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        CaixaDAL._excluirUltimoItemDuplicadoNoFechamentoDoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Friend Function _obterAbatecimentoPendentePorCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Decimal
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._obterAbatecimentoPendentePorCaixa(BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Friend Function _verificarSeExisteNotaSaidaParaAjustarPreRecebimento(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Decimal
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._verificarSeExisteNotaSaidaParaAjustarPreRecebimento(BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Friend Function _verificarSeExisteUniaoCaixaParaDataEmQuestao(CdPessoaUsuaria As Integer, DtAbertura As Date) As Integer
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return CaixaDAL._verificarSeExisteUniaoCaixaParaDataEmQuestao(BDados, CdPessoaUsuaria, DtAbertura)
    End Function

    ''' <summary>
    ''' Applies the payroll to the employee's registers over the same window as
    ''' ObterDiferencaDeCaixaDoFuncionario, computed the same way from parameter type 5; no
    ''' connection is opened here despite being Public.
    ''' </summary>
    Public Sub _atualizaCaixaComFolhaDePagamento(CdPessoaUsuaria As Integer, CdFuncionario As Integer, CdFolhaDePagamento As Integer, NoAno As Integer, NoMes As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

        Dim LCParametroEmpresaUsuariaBOBonus = _ParametroEmpresaUsuariaBP._consultar(0, Contexto.CdPessoaUsuaria, 5, "", Date.MinValue, Date.MinValue, "", -1)
        If LCParametroEmpresaUsuariaBOBonus.Count = 0 Then
            Throw New Exception("Não foi possivel encontrar registro na tabela 'ParametroEmpresaUsuaria' com o CdTipoParametroEmpresaUsuaria = 5")
        End If

        Dim NoCongelamentoSaldoVendedor As Integer = Math.Abs(Integer.Parse(DateTime.DaysInMonth(NoAno, NoMes)) - Integer.Parse(LCParametroEmpresaUsuariaBOBonus(0).DsValorParametroEmpresaUsuaria))
        Dim DtInicio As Date = New Date(NoAno, NoMes, "01")
        DtInicio = New Date(NoAno, NoMes, "01").AddDays(0 - NoCongelamentoSaldoVendedor) ' Total de dias menos referente ao congelamento
        Dim DtFim As Date = New Date(NoAno, NoMes, Integer.Parse(LCParametroEmpresaUsuariaBOBonus(0).DsValorParametroEmpresaUsuaria))

        CaixaDAL._atualizaCaixaComFolhaDePagamento(BDados, CdPessoaUsuaria, CdFuncionario, CdFolhaDePagamento, DtInicio, DtFim)

    End Sub
    ''' <summary>
    ''' Returns the identifier of the first RFID card found for the employee and throws when none
    ''' exists.
    ''' </summary>
    Private Function _inserirCartaoRfIdNaAutomacao(CdPessoaUsuaria As Integer, CdFuncionario As Integer) As String
        Dim LCCartaoRfIdBO As New List(Of CartaoRfIdBO)
        LCCartaoRfIdBO = _CartaoRfIdBP._consultar(CdFuncionario, CdPessoaUsuaria, 0, "", "", "", "", 0)

        If LCCartaoRfIdBO.Count = 0 Then
            Throw New Exception("Nao foi atributo cartão RFID ao funcionário, não é possível abrir o caixa")
        End If
        Return LCCartaoRfIdBO(0).DsIdentificadorCartao
    End Function

    ''' <summary>
    ''' Queues a semicolon-separated message of current time, command name and card identifier for
    ''' module "GAB" on the automation computer held in Contexto.
    ''' </summary>
    Private Sub _incluirensagemModuloSistema(DsIdentificadorCartao As String)
        Dim MensagemModuloSistemaBO = New MensagemModuloSistemaBO(BDados)
        With MensagemModuloSistemaBO
            .NmComputador = Contexto.AutomacaoBombaBO.NmComputadorAutomacao
            .NmModuloSistema = "GAB"
            .DsMensagem = Now.ToLongTimeString & _
                            ";IncluirCartaoDeIdentificacao;" & _
                            DsIdentificadorCartao
            ._incluir()
        End With

    End Sub


    ''' <summary>
    ''' Posts the unsangrado money amount as sequence 1 in the general cash book; a zero amount
    ''' posts nothing.
    ''' </summary>
    Private Sub _lancarDinheiroCaixaGeral(CdPessoaUsuaria As Integer, CdCaixa As Integer, CdFuncionario As Integer, NmFuncionario As String, DtAbertura As Date, DtLancamentoCaixaGeral As Date, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim LCLanCaixaGeralBO As New LanCaixaGeralBO(BDados)
        Dim VlDinheiro As Decimal

        VlDinheiro = CaixaDAL._valorRecebimentosEmDinheiroNaoSangrado(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)
        If VlDinheiro <> 0 Then
            With LCLanCaixaGeralBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .DtLancamento = DtLancamentoCaixaGeral
                .VlLancamento = VlDinheiro
                ' The sign only chooses the history text; the value keeps its sign, so an amount
                ' of -50 is posted as -50 under an ESTORNO history.
                If VlDinheiro > 0 Then
                    .DsHistorico = "DINHEIRO CAIXA FUNCIONARIO:" & CdFuncionario & " EM:" & Format(DtAbertura, "dd/MM/yyyy") & "(" & Trim(NmFuncionario) & ")"
                Else
                    .DsHistorico = "ESTORNO DINHEIRO CAIXA FUNCIONARIO:" & CdFuncionario & " EM:" & Format(DtAbertura, "dd/MM/yyyy") & "(" & Trim(NmFuncionario) & ")"
                End If
                .CdCaixa = CdCaixa
                .IcLancamentoFeitoPeloSistema = True
                ' Sequence 1 is what _excluirDinheiroCaixaGeral filters on to find this entry
                ' again.
                .NoSequenciaLancamentoCaixa = 1
                ._incluir()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Posts the supply amount not yet sent to the general cash book as sequence 2; negatives are
    ''' rejected and zero posts nothing.
    ''' </summary>
    Private Sub _lancarSuprimentoCaixaGeral(CdPessoaUsuaria As Integer, CdCaixa As Integer, CdFuncionario As Integer, NmFuncionario As String, DtAbertura As Date, DtLancamentoCaixaGeral As Date)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim LCLanCaixaGeralBO As New LanCaixaGeralBO(BDados)
        Dim VlSuprimento As Decimal


        'Lançamento do Suprimento
        VlSuprimento = CaixaDAL._valorSuprimentoEmDinheiroNaoLancadoCaixaGeral(BDados, CdCaixa)
        If VlSuprimento < 0 Then
            Throw New Exception("Não é permitido valor negativo no caixa geral")
        End If
        If VlSuprimento <> 0 Then
            With LCLanCaixaGeralBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .DtLancamento = DtLancamentoCaixaGeral
                ' Stored with the sign flipped, so a supply of 100 becomes an entry of -100.
                .VlLancamento = VlSuprimento * -1 'Pois é valor de sangria do caixa de entrada
                .DsHistorico = "SUPRIMENTO CAIXA FUNCIONARIO:" & CdFuncionario & " EM:" & Format(DtAbertura, "dd/MM/yyyy") & "(" & Trim(NmFuncionario) & ")"
                .CdCaixa = CdCaixa
                .IcLancamentoFeitoPeloSistema = True
                .NoSequenciaLancamentoCaixa = 2
                ._incluir()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Creates one bank-account entry per non-zero transfer receipt, then refreshes the balance of
    ''' each account returned by the second query.
    ''' </summary>
    Private Sub _lancarCreditoContaBanco(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

        'SOMAR os recebimentos do tipo transferencia bancaria feitos NESTE DIA 
        Dim LCRecebimentoTransferenciaBanco As New List(Of RecebimentoBO)
        LCRecebimentoTransferenciaBanco = _RecebimentoBP._recebimentoTransferenciaBanco(CdPessoaUsuaria, CdCaixa, True)
        Dim LCLanCCBancariaBO As LanCcBancariaBO

        For Each recebimentoTransf As RecebimentoBO In LCRecebimentoTransferenciaBanco
            If recebimentoTransf.VlRecebimento <> 0 Then
                LCLanCCBancariaBO = New LanCcBancariaBO(BDados)
                With LCLanCCBancariaBO
                    .CdPessoaUsuaria = recebimentoTransf.CdPessoaUsuaria
                    .CdBanco = recebimentoTransf.CdBancoRec
                    .CdAgencia = recebimentoTransf.CdAgenciaRec
                    ' CdContaRec is converted with CInt, so an account code that is not numeric
                    ' throws and, within LancarValoresNoCaixaGeral, rolls back the whole posting.
                    .CdConta = CInt(recebimentoTransf.CdContaRec)
                    ' Entries are created as type 99, unreconciled, and flagged as system-made,
                    ' with the receipt date as the planned date.
                    .CdTipoLanCCBancaria = 99
                    .IcConciliado = False
                    .DtLanPrevisto = recebimentoTransf.DtRecebimento
                    .VlLancamento = recebimentoTransf.VlRecebimento
                    .IdLancamento = recebimentoTransf.NmIdDocumentoRec
                    If recebimentoTransf.TpDocDebito = Enumerador.TipoDocumentoDebito.RecebimentoDeConta Then
                        .DsHistorico = "RECEBIMENTO CONTA:" & CStr(recebimentoTransf.CdContaAReceber)
                        ' In Visual Basic a string compared with Nothing equals an empty string,
                        ' so both a missing and an empty name skip the suffix.
                        If recebimentoTransf.NmPessoa <> Nothing Then
                            .DsHistorico = .DsHistorico & "-" & Trim(recebimentoTransf.NmPessoa)
                        End If
                    Else
                        .DsHistorico = "RECEBIMENTO DE VENDA"
                    End If
                    ' History is cut to its first 200 characters after the name is appended.
                    .DsHistorico = Mid(.DsHistorico, 1, 200)
                    .IcLancamentoFeitoPeloSistema = True
                    ._incluir()
                End With
            End If
        Next
        Dim LCConBanBO As New ConBanBO(BDados)
        Dim LCRecebimentoTransferenciaBanco2 As New List(Of RecebimentoBO)
        LCRecebimentoTransferenciaBanco2 = _RecebimentoBP._conBanEmRecebimentoTransferenciaBanco(CdPessoaUsuaria, CdCaixa)
        For Each recebimentoTransf As RecebimentoBO In LCRecebimentoTransferenciaBanco2
            ' One ConBanBO is reused: keys are set, the account is reloaded, and its balance is
            ' recomputed from the date of the last managerial closing; an account appearing in
            ' several rows is recomputed once per row.
            With LCConBanBO
                .CdPessoaUsuaria = recebimentoTransf.CdPessoaUsuaria
                .CdBanco = recebimentoTransf.CdBancoRec
                .CdAgencia = recebimentoTransf.CdAgenciaRec
                .CdConta = CInt(recebimentoTransf.CdContaRec)
                ._consultar()

                ._AtualizaSaldoConBan(.CdPessoaUsuaria, .CdBanco, .CdAgencia, .CdConta, _
                 _fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria))
            End With
        Next
    End Sub

    ''' <summary>
    ''' Creates a pre-receipt (type 5, document type 20, dated today) for each NFC-e note whose
    ''' receipts do not cover its total; returns True both when there is nothing to do and after the
    ''' loop.
    ''' </summary>
    Private Function _gerarRecebimentoDaDiferencaDeNfce(CdPessoaUsuaria As Integer, CdCaixa As Integer, CdFuncionario As Integer) As Boolean

        Dim LCNotaSaida As New List(Of NotaSaidaBO)
        LCNotaSaida = _NotaSaidaBP._recebimentosETrocoNfce(CdPessoaUsuaria, CdCaixa)
        If LCNotaSaida.Count = 0 Then
            Return True
        End If

        For Each NotaSaidaBO As NotaSaidaBO In LCNotaSaida

            Dim RecebimentoBO = New RecebimentoBO(BDados)
            With RecebimentoBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdFuncionario = CdFuncionario
                .TpDocDebito = 20
                .CdTipoRecebimento = 5 ' Pre recebimento
                .DtLancamento = Now.Date
                .DtRecebimento = Now.Date
                .DtVencPro = Now.Date
                .NmIdDocumentoRec = "DIFERENÇA NFCE"
                .CdTipoNF = NotaSaidaBO.CdTipoNF
                .NoNota = NotaSaidaBO.NoNota
                ' The difference is total minus received, e.g. a total of 100 with 80 received
                ' gives 20; with nothing received the whole total is used, and amortization is set
                ' equal to it with no interest.
                If NotaSaidaBO.SomaVlRecebimento = 0 Then
                    .VlRecebimento = NotaSaidaBO.VlTotalLiquido
                Else
                    .VlRecebimento = NotaSaidaBO.VlTotalLiquido - NotaSaidaBO.SomaVlRecebimento
                End If
                .VlAmortizacao = .VlRecebimento
                .VlJurosRec = 0
                .CdCaixa = CdCaixa
                ._incluir()
            End With

        Next

        Return True

    End Function
    ''' <summary>
    ''' Deletes the sequence-1 money entries of the register, reloading each by key into one reused
    ''' object before deleting.
    ''' </summary>
    Private Sub _excluirDinheiroCaixaGeral(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim LCLanCaixaGeralBO As New List(Of LanCaixaGeralBO)
        Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)

        LCLanCaixaGeralBO = _LanCaixaGeralBP._lancamentoCaixaGeralSemRelacaoSuprimentoESangrias(CdPessoaUsuaria, CdCaixa)

        For Each LCLanCaixaGeralBO1 In LCLanCaixaGeralBO
            If LCLanCaixaGeralBO1.NoSequenciaLancamentoCaixa = 1 Then
                With LanCaixaGeralBO
                    .CdPessoaUsuaria = LCLanCaixaGeralBO1.CdPessoaUsuaria
                    .NoLancamentoCaixaGeral = LCLanCaixaGeralBO1.NoLancamentoCaixaGeral
                    ._consultar()
                    ' With auto-reconciliation on inclusion enabled for the company, entries are
                    ' deleted whatever their reconciliation flag; otherwise only entries still
                    ' unreconciled are deleted.
                    If Contexto.EmpresaUsuariaBO.IcAutoConciliarLancamentoCaixaGeralNaInclusao Then
                        ._excluir()
                    Else
                        If Not LCLanCaixaGeralBO1.IcConciliado Then
                            ._excluir()
                        End If
                    End If
                End With
            End If
        Next
    End Sub
    ''' <summary>
    ''' Deletes the sequence-2 supply entries of the register, reloaded by key into one reused
    ''' object.
    ''' </summary>
    Private Sub _excluirSuprimentoCaixaGeral(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim LCLanCaixaGeralBO As New List(Of LanCaixaGeralBO)
        Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)

        LCLanCaixaGeralBO = _LanCaixaGeralBP._lancamentoCaixaGeralSemRelacaoSuprimentoESangrias(CdPessoaUsuaria, CdCaixa)

        For Each LCLanCaixaGeralBO1 In LCLanCaixaGeralBO
            If LCLanCaixaGeralBO1.NoSequenciaLancamentoCaixa = 2 Then
                With LanCaixaGeralBO
                    .CdPessoaUsuaria = LCLanCaixaGeralBO1.CdPessoaUsuaria
                    .NoLancamentoCaixaGeral = LCLanCaixaGeralBO1.NoLancamentoCaixaGeral
                    ._consultar()
                    ' Only entries whose reloaded IcConciliado is True are deleted here; the
                    ' others are left in place.
                    If .IcConciliado Then
                        ._excluir()
                    End If
                End With
            End If
        Next
    End Sub

End Class
