' Records cashier activity for a fuel-station point of sale: it writes fiscal-printer document
' logs, answers whether a cashier session is open, and imports card-terminal results as receipts,
' TEF transactions and fueling updates. Every public method opens the shared BDados connection
' before its work and closes it in Finally, so calls on one instance must not overlap. The two
' POS-import methods run their writes inside a RequiresNew TransactionScope, so a receipt, its TEF
' rows, the log link and the fueling update commit together or not at all. The last method has no
' scope, so each of its writes stands alone.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class CaixaBP

    ''' <summary>
    ''' Forwards every argument unchanged to the DAL, which decides whether to insert or update the
    ''' printer log row. Callers must open nothing themselves, because the connection is opened and
    ''' closed here.
    ''' </summary>
    Public Sub IncluirOuAlterarLogDocumentoEmitidoECF(CdPessoaUsuaria As Integer,
                                                     NoImpressora As Integer,
                                                     DtEmissao As Date,
                                                     NoCOO As Long,
                                                     NoContadorGNF As Long,
                                                     NoContadorGRG As Long,
                                                     NoContadorCDC As Long,
                                                     DsTipoDocumento As String,
                                                     DtInicio As Date,
                                                     DtFim As Date,
                                                     IcSangria As Boolean,
                                                     IcSuprimento As Boolean,
                                                     VlDocumento As Decimal,
                                                     NoSerie As String)


        Dim oICaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        ' The DAL call takes BDados, so the connection must be open before it runs.
        Try
            Me.BDados.AbrirConexao()
            oICaixaDAL._incluirOuAlterarLogDocumentoEmitidoECF(Me.BDados, CdPessoaUsuaria, NoImpressora, DtEmissao, NoCOO, NoContadorGNF, NoContadorGRG, NoContadorCDC, DsTipoDocumento, DtInicio, DtFim, IcSangria, IcSuprimento, VlDocumento, NoSerie)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the DAL call
            ' throws.
            Me.BDados.FecharConexao()
        End Try


    End Sub


    ''' <summary>
    ''' Reads the cashier date through the class's own _ObterDataDoCaixa rather than the DAL, with
    ''' the connection held open for the call.
    ''' </summary>
    Public Function ObterDataDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As DateTime
        Dim oICaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Try
            BDados.AbrirConexao()
            ' The return value is computed before Finally closes the connection.
            Return Me._ObterDataDoCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns the DAL's answer for this cashier of this station; the connection is open only while
    ''' the query runs.
    ''' </summary>
    Public Function VerificarSeCaixaEstaAberto(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Boolean
        Dim oICaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Try
            BDados.AbrirConexao()
            Return oICaixaDAL._verificarSeCaixaEstaAberto(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open, call and close pattern as the open-only check, but the DAL query also covers
    ''' closed cashiers.
    ''' </summary>
    Public Function VerificarSeCaixaEstaAbertoOuFechado(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Boolean
        Dim oICaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Try
            BDados.AbrirConexao()
            Return oICaixaDAL._verificarSeCaixaEstaAbertoOuFechado(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Imports a payment made on the POS terminal: it creates the receipt, and for "CARTAO" also a
    ''' TEF transaction linked back to the terminal log, then ties the receipt and receiving
    ''' employee to the fueling.
    ''' </summary>
    Public Sub IncluirRecebimentoFeitoNoPOS(CdPessoaUsuaria As Integer, CdCaixa As Integer, CdAbastecimento As Integer, CdFuncionarioRecebeu As Integer, _
                                            CdTipoRecebimento As Integer, NmTipoRecebimento As String, VlTotal As Decimal, LogNtkPosWebBO As LogNtkPosWebBO)
        Try
            ' The scope is created before the connection opens so the connection enlists in it;
            ' leaving the Using without Complete rolls back every insert below.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Dim RecebimentoBO As New RecebimentoBO(Me.BDados)
                Dim NoRecebimento As Integer

                With RecebimentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoRecebimento = Constantes.vazio_Zero
                    .TpDocDebito = Enumerador.TipoDocumentoDebito.RecebimentoDeVenda
                    ' Cash keeps the caller's receipt type; any other name derives the type from
                    ' the card acquirer and brand reported by the terminal.
                    If NmTipoRecebimento = "DINHEIRO" Then
                        .CdTipoRecebimento = CdTipoRecebimento
                    Else
                        ' Looks up the TEF parameter for this acquirer and brand pair, passing the
                        ' names exactly as the terminal sent them.
                        Dim ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO = Me._ParametroRecebimentoTEFBP()._obter(CdPessoaUsuaria, LogNtkPosWebBO.AUTHSYSTNomeAdquirente, LogNtkPosWebBO.CARDNAMENomeDoCartaoOuEmissor)

                        If ParametroRecebimentoTEFBO IsNot Nothing Then
                            RecebimentoBO.CdTipoRecebimento = ParametroRecebimentoTEFBO.CdTipoRecebimento
                        Else
                            ' For an unknown pair, a parameter row is stored with trimmed,
                            ' upper-cased names, and this receipt falls back to the generic TEF
                            ' type below.
                            Dim oParametroRecebimentoTEFBO As New ParametroRecebimentoTEFBO(Me.BDados)

                            With oParametroRecebimentoTEFBO
                                .CdPessoaUsuaria = CdPessoaUsuaria
                                .NmAdquirente = LogNtkPosWebBO.AUTHSYSTNomeAdquirente.Trim.ToUpper
                                .NmBandeira = LogNtkPosWebBO.CARDNAMENomeDoCartaoOuEmissor.Trim.ToUpper
                                ._incluir()
                            End With

                            RecebimentoBO.CdTipoRecebimento = Me._TipoRecebimentoBP()._obterTipoRecebimentoGenericoTEF(CdPessoaUsuaria, 5)
                        End If

                    End If

                    ' VlTotal is used as given here, with no division by 100, unlike the card
                    ' amount below, which arrives in cents.
                    .VlRecebimento = VlTotal
                    .VlAmortizacao = VlTotal
                    ' Receipt and posting dates take today's date with the time stripped, not the
                    ' terminal's transaction time.
                    .DtRecebimento = Date.Now.Date
                    .DtLancamento = Date.Now.Date
                    .CdCaixa = CdCaixa
                    .DsAutorizacao = LogNtkPosWebBO.AUTHCODECodigoDeAutorizacao
                    .NoEdicaoObjeto = TipoEdicao.NovoComId
                    ' _incluir returns the new receipt number, which the TEF row and the fueling
                    ' update below both need.
                    NoRecebimento = ._incluir()

                End With

                ' Only the "CARTAO" name creates a TEF transaction; other non-cash names get a
                ' TEF-derived receipt type but no transaction row.
                If NmTipoRecebimento = "CARTAO" Then
                    Dim TransacaoTEFBO As New TransacaoTEFBO(Me.BDados)
                    Dim NoTransacaoTEF As Integer

                    With TransacaoTEFBO
                        .CdPessoaUsuaria = CdPessoaUsuaria
                        .NoTransacaoTEF = Constantes.vazio_Zero
                        .NmRede = LogNtkPosWebBO.CARDNAMENomeDoCartaoOuEmissor
                        .NoOrigemTransacao = OrigemTransacaoTEF.Indefinido
                        .NoTransacao = LogNtkPosWebBO.AUTEXTREFIdentificadorTransacaoExclusivoAdquirente
                        .DsAutorizacao = LogNtkPosWebBO.AUTHCODECodigoDeAutorizacao
                        ' The terminal timestamp is read as yyyyMMddHHmmss text: characters 0–3
                        ' give the year, then two characters each for month, day, hour, minute and
                        ' second. A shorter or non-numeric value throws and rolls back the scope.
                        .HrTransacaoHost = New DateTime(LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(0, 4),
                                                        LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(4, 2),
                                                        LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(6, 2),
                                                        LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(8, 2),
                                                        LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(10, 2),
                                                        LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(12, 2))

                        .HrTransacaoLocal = Date.Now
                        .NoTipoParcelamento = LogNtkPosWebBO.FINTYPEModalidadeFinanciamentoDaTransacao
                        .QtParcelas = LogNtkPosWebBO.INSTALLMENTSQuantidadeDeParcelas
                        .DtTransacao = New DateTime(LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(0, 4),
                                                    LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(4, 2),
                                                    LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(6, 2),
                                                    LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(8, 2),
                                                    LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(10, 2),
                                                    LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(12, 2))

                        ' A masked number such as "123456******7890" yields the BIN "123456" from
                        ' the part before the first asterisk; with no asterisk the first four
                        ' characters are used, and a Nothing value leaves the BIN unset.
                        If LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado IsNot Nothing Then
                            If LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado.IndexOf("*") <> -1 Then
                                .NoBinCartao = LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado.Split("*")(0)
                            Else
                                .NoBinCartao = LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado.Substring(0, 4)
                            End If
                        End If

                        ' The terminal amount is in cents: 1550 becomes 15.50.
                        .VlTransacao = Math.Round(New Decimal(LogNtkPosWebBO.TOTAMNTValorFinalTransacao) / 100, 2)
                        .NoTipoTransacao = LogNtkPosWebBO.OPERATIONTransacaoRealizada
                        .NoAndamentoTransacaoTEF = AndamentoTransacaoTEF.ConfirmadaPDV
                        .NoRecebimento = NoRecebimento
                        NoTransacaoTEF = ._incluir()
                    End With

                    ' Reloads the terminal log row by its key so its stored fields are kept, then
                    ' records which TEF transaction it produced.
                    Dim LogNtkPosWebBO_instancia As New LogNtkPosWebBO(Me.BDados)
                    With LogNtkPosWebBO_instancia
                        .CdPessoaUsuaria = LogNtkPosWebBO.CdPessoaUsuaria
                        .NoLogNtkPosWeb = LogNtkPosWebBO.NoLogNtkPosWeb
                        ._consultar()
                        .NoTransacaoTEF = NoTransacaoTEF
                        ._alterar()
                    End With

                End If


                ' Runs inside the same scope, so a failure here also undoes the receipt and TEF
                ' inserts.
                Me._AbastecimentoBP().AtualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(CdPessoaUsuaria, CdAbastecimento, NoRecebimento, CdFuncionarioRecebeu)

                ' Commits only when every step above has succeeded.
                scope.Complete()

            End Using


        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection after the scope has been disposed, whether it committed or
            ' rolled back.
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Método utilizado pela API Web para importar o recebimento do cancelamento feito na maquininha
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código do Posto</param>
    ''' <param name="LogNtkPosWebBO">Dados da última transação que foi feita na maquininha e que é do tipo CANCELAMENTO</param>
    ''' <remarks></remarks>
    Public Sub IncluirCancelamentoFeitoNoPOS(CdPessoaUsuaria As Integer, LogNtkPosWebBO As LogNtkPosWebBO)
        ' Converts the digits before the first asterisk of the masked card number to an Integer
        ' for the lookup of the original sale; this runs before any null check.
        Dim BinCartao As Integer = LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado.Split("*")(0)

        Dim comprovanteString As String = LogNtkPosWebBO.RCPTMERCHComprovanteViaEstabelecimento

        ' Reads the 12 characters that follow the 15-character label "TOTAL APROVADO:" in the
        ' merchant receipt text. For example, "TOTAL APROVADO:000000001550" gives 1550, which is
        ' passed as 15.5. If the label is absent, IndexOf returns -1 and the read starts at
        ' position 14.
        Dim totalAprovado As Long = CLng(comprovanteString.Substring(comprovanteString.IndexOf("TOTAL APROVADO:") + 15, 12))

        ' Finds the original TEF transaction by BIN and approved amount before the scope opens, so
        ' this lookup is not part of the transaction. A Nothing result makes the later assignment
        ' of the cancellation number throw, which rolls the scope back.
        Dim TransacaoTEFBO As TransacaoTEFBO = Me._TransacaoTEFBP().ObterTransacaoTEFParaCancelar(CdPessoaUsuaria, BinCartao, totalAprovado / 100, True)

        Try
            ' Groups the cancellation insert, the log link, the mark on the original and the
            ' fueling and receipt reversal into one unit.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                Dim NoTransacaoTEFDeCancelamento As Integer
                With New TransacaoTEFBO(Me.BDados)

                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoTransacaoTEF = Constantes.vazio_Zero
                    .NmRede = LogNtkPosWebBO.CARDNAMENomeDoCartaoOuEmissor
                    ' Origin and transaction type are both taken from the terminal's operation
                    ' code for the cancellation row.
                    .NoOrigemTransacao = LogNtkPosWebBO.OPERATIONTransacaoRealizada
                    .NoTransacao = LogNtkPosWebBO.AUTEXTREFIdentificadorTransacaoExclusivoAdquirente
                    .DsAutorizacao = LogNtkPosWebBO.AUTHCODECodigoDeAutorizacao
                    .HrTransacaoHost = New DateTime(LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(0, 4),
                              LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(4, 2),
                              LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(6, 2),
                              LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(8, 2),
                              LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(10, 2),
                              LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(12, 2))
                    .HrTransacaoLocal = Date.Now
                    .NoTipoParcelamento = LogNtkPosWebBO.FINTYPEModalidadeFinanciamentoDaTransacao
                    .QtParcelas = LogNtkPosWebBO.INSTALLMENTSQuantidadeDeParcelas
                    .DtTransacao = New DateTime(LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(0, 4),
                         LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(4, 2),
                         LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(6, 2),
                         LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(8, 2),
                         LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(10, 2),
                         LogNtkPosWebBO.DATETIMEDataHoraTransacao.ToString().Substring(12, 2))
                    ' Here the BIN is always the text before the first asterisk, with no
                    ' four-character fallback.
                    If LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado IsNot Nothing Then
                        .NoBinCartao = LogNtkPosWebBO.CARDPARCPANNumeroCartaoMascarado.Split("*")(0)
                    End If

                    ' Cents to currency, as in the payment import: 1550 becomes 15.50.
                    .VlTransacao = Math.Round(New Decimal(LogNtkPosWebBO.TOTAMNTValorFinalTransacao) / 100, 2)
                    .NoTipoTransacao = LogNtkPosWebBO.OPERATIONTransacaoRealizada
                    NoTransacaoTEFDeCancelamento = ._incluir()

                End With

                ' Links the terminal log entry to the new cancellation transaction, not to the
                ' original sale.
                Dim LogNtkPosWebBO_instancia As New LogNtkPosWebBO(Me.BDados)
                With LogNtkPosWebBO_instancia
                    .CdPessoaUsuaria = LogNtkPosWebBO.CdPessoaUsuaria
                    .NoLogNtkPosWeb = LogNtkPosWebBO.NoLogNtkPosWeb
                    ._consultar()
                    .NoTransacaoTEF = NoTransacaoTEFDeCancelamento
                    ._alterar()
                End With

                ' Marks the original transaction with the number of the cancellation that reverses
                ' it.
                TransacaoTEFBO.NoTransacaoTEFDeCancelamento = NoTransacaoTEFDeCancelamento
                TransacaoTEFBO._alterar()

                ' Reverses the fueling and the receipt through the receipt number stored on the
                ' original transaction.
                Me._atualizarAbastecimentoERecebimentoDoCancelamento(CdPessoaUsuaria, TransacaoTEFBO.NoRecebimento)

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Creates or updates the receipt for a payment from the POS card terminal and returns its
    ''' number. For the "SITEF" name it also completes the TEF transaction row already created for
    ''' it; for "CASHBACK BEBLUE" it saves the redemption.
    ''' </summary>
    Public Function IncluirOuAlterarRecebimentoFeitoNoSitefPos(CdPessoaUsuaria As Integer, TERMINAL As String, CdCaixa As Integer, CdAbastecimento As Integer, CdFuncionarioRecebeu As Integer, _
                                            CdTipoRecebimento As Integer, NmTipoRecebimento As String, VlTotal As Decimal, LogSitefPosBO As LogSitefPosBO, NoTransacaoTEF As Integer,
                                            CdResgateFidelidadeAdministradora As Integer, IcPreAbastecimento As Boolean, NoRecebimento As Integer, NoTransacao As Int64, DsAutorizacao As String) As Integer
        ' No TransactionScope here, so each _incluir or _alterar commits on its own, and a failure
        ' leaves earlier writes in place.
        Try
            Me.BDados.AbrirConexao()

            Dim RecebimentoBO As New RecebimentoBO(Me.BDados)

            With RecebimentoBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                ' A NoRecebimento of zero means a new receipt; any other value updates that
                ' receipt.
                .NoRecebimento = NoRecebimento
                .TpDocDebito = Enumerador.TipoDocumentoDebito.RecebimentoDeVenda
                ' Cash and cashback keep the caller's type; every other name uses the generic TEF
                ' type.
                If NmTipoRecebimento = "DINHEIRO" OrElse NmTipoRecebimento = "CASHBACK BEBLUE" Then

                    .CdTipoRecebimento = CdTipoRecebimento
                Else
                    ' In this branch, DsAutorizacao is set to NSUHOST but is overwritten a few
                    ' lines below by the caller's DsAutorizacao.
                    .CdTipoRecebimento = Me._TipoRecebimentoBP()._obterTipoRecebimentoGenericoTEF(CdPessoaUsuaria, 5)
                    .DsAutorizacao = LogSitefPosBO.NSUHOST
                End If

                ' VlTotal arrives in cents here: 2599 becomes 25.99.
                .VlRecebimento = Math.Round(VlTotal / 100, 2)
                .VlAmortizacao = Math.Round(VlTotal / 100, 2)
                .DtRecebimento = Date.Now.Date
                .DtLancamento = Date.Now.Date
                .CdCaixa = CdCaixa

                ' A zero NoTransacao leaves the receipt's transaction number as it is.
                If NoTransacao <> 0 Then
                    .NoTransacao = NoTransacao
                End If
                .IcTransacaoTEF = True
                .DsAutorizacao = DsAutorizacao
                .NmIdDocumentoRec = NoTransacaoTEF
                ' Both branches return the receipt number, which becomes this method's result and
                ' the key used in the steps below.
                If NoRecebimento = Constantes.vazio_Zero Then
                    NoRecebimento = ._incluir()
                Else

                    NoRecebimento = ._alterar()
                End If

            End With

            ' The TEF row must already exist under NoTransacaoTEF; _consultar loads it so that
            ' fields not set below keep their stored values.
            If NmTipoRecebimento = "SITEF" Then
                Dim TransacaoTEFBO As New TransacaoTEFBO(Me.BDados)

                With TransacaoTEFBO
                    .CdPessoaUsuaria = LogSitefPosBO.CdPessoaUsuaria
                    .NoTransacaoTEF = NoTransacaoTEF
                    ._consultar()
                    .NmRede = LogSitefPosBO.REDEAUT
                    .NmBandeira = LogSitefPosBO.BANDEIRA
                    .NoOrigemTransacao = OrigemTransacaoTEF.Indefinido
                    .NoTransacao = LogSitefPosBO.NSUHOST
                    If LogSitefPosBO.CODAUTORIZACAO IsNot Nothing Then
                        .DsAutorizacao = LogSitefPosBO.CODAUTORIZACAO
                    End If
                    ' DATAHORASITEF is parsed as yyyyMMddHHmmss text, in the same way as the
                    ' terminal timestamp in the methods above.
                    .HrTransacaoHost = New DateTime(LogSitefPosBO.DATAHORASITEF.Substring(0, 4),
                                                    LogSitefPosBO.DATAHORASITEF.Substring(4, 2),
                                                    LogSitefPosBO.DATAHORASITEF.Substring(6, 2),
                                                    LogSitefPosBO.DATAHORASITEF.Substring(8, 2),
                                                    LogSitefPosBO.DATAHORASITEF.Substring(10, 2),
                                                    LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                    ' A year earlier than the current one is replaced by the current year, keeping
                    ' month, day and time; this is applied to both the host time and the
                    ' transaction date.
                    If .HrTransacaoHost.Year < Date.Now.Year Then
                        .HrTransacaoHost = New DateTime(Date.Now.Year, LogSitefPosBO.DATAHORASITEF.Substring(4, 2),
                                                   LogSitefPosBO.DATAHORASITEF.Substring(6, 2),
                                                   LogSitefPosBO.DATAHORASITEF.Substring(8, 2),
                                                   LogSitefPosBO.DATAHORASITEF.Substring(10, 2),
                                                   LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                    End If

                    .HrTransacaoLocal = Date.Now
                    ' NUMPARC fills both the financing type and the installment count.
                    .NoTipoParcelamento = LogSitefPosBO.NUMPARC
                    .QtParcelas = LogSitefPosBO.NUMPARC
                    .DtTransacao = New DateTime(LogSitefPosBO.DATAHORASITEF.Substring(0, 4),
                                                LogSitefPosBO.DATAHORASITEF.Substring(4, 2),
                                                LogSitefPosBO.DATAHORASITEF.Substring(6, 2),
                                                LogSitefPosBO.DATAHORASITEF.Substring(8, 2),
                                                LogSitefPosBO.DATAHORASITEF.Substring(10, 2),
                                                LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                    If .DtTransacao.Year < Date.Now.Year Then
                        .DtTransacao = New DateTime(Date.Now.Year, LogSitefPosBO.DATAHORASITEF.Substring(4, 2),
                               LogSitefPosBO.DATAHORASITEF.Substring(6, 2),
                               LogSitefPosBO.DATAHORASITEF.Substring(8, 2),
                               LogSitefPosBO.DATAHORASITEF.Substring(10, 2),
                               LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                    End If

                    ' BIN rule as in the POS import: the part before the first asterisk, else the
                    ' first four characters, and nothing when the value is Nothing.
                    If LogSitefPosBO.PANCARTAOMASCARADO IsNot Nothing Then
                        If LogSitefPosBO.PANCARTAOMASCARADO.IndexOf("*") <> -1 Then
                            .NoBinCartao = LogSitefPosBO.PANCARTAOMASCARADO.Split("*")(0)
                        Else
                            .NoBinCartao = LogSitefPosBO.PANCARTAOMASCARADO.Substring(0, 4)
                        End If
                    End If
                    ' VALOR is in cents, so 1000 becomes 10.00.
                    .VlTransacao = Math.Round(LogSitefPosBO.VALOR / 100, 2)
                    .NoTipoTransacao = 1
                    .NoAndamentoTransacaoTEF = AndamentoTransacaoTEF.ConfirmadaPDV
                    .NoRecebimento = NoRecebimento
                    .CdAbastecimento = CdAbastecimento
                    .CdCaixa = CdCaixa
                    ._alterar()
                End With

                ' Links the terminal log row to the TEF transaction after reloading it, so its
                ' other fields stay as stored.
                Dim LogSitefPosBO_instancia As New LogSitefPosBO(Me.BDados)
                With LogSitefPosBO_instancia
                    .CdPessoaUsuaria = LogSitefPosBO.CdPessoaUsuaria
                    .NoLogSitefPos = LogSitefPosBO.NoLogSitefPos
                    ._consultar()
                    .NoTransacaoTEF = NoTransacaoTEF
                    ._alterar()
                End With

                ' A fresh RecebimentoBO is used only to copy the TEF transaction number, taken
                ' from NSUHOST, onto the receipt saved above.
                RecebimentoBO = New RecebimentoBO(Me.BDados)
                With RecebimentoBO
                    ._atualizarNoTransacaoNoRecebimemto(TransacaoTEFBO.CdPessoaUsuaria, TransacaoTEFBO.NoRecebimento, TransacaoTEFBO.NoTransacao)
                End With

            End If

            ' Saves the redemption against this receipt, with most arguments passed as zero or
            ' empty.
            If NmTipoRecebimento = "CASHBACK BEBLUE" Then
                Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(CdPessoaUsuaria, Constantes.vazio_Zero, Constantes.vazio_Zero, String.Empty, Constantes.vazio_Zero_Decimal, Constantes.vazio_Zero_Decimal, String.Empty, _
                                                            String.Empty, String.Empty, Constantes.vazio_Zero, CdResgateFidelidadeAdministradora, NoRecebimento, 3, False)
            End If

            ' Fueling is updated only for a positive CdAbastecimento, so zero skips that step.
            If CdAbastecimento > Constantes.vazio_Zero Then
                Me._AbastecimentoBP().AtualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(CdPessoaUsuaria, CdAbastecimento, NoRecebimento, CdFuncionarioRecebeu)
            End If

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try

        ' Runs after Finally has closed the connection and returns the receipt number that was
        ' inserted or updated.
        Return NoRecebimento

    End Function
End Class
