' Receives the payment results a POS SiTef terminal sends for card, cash and Beblue cashback
' sales, and turns each one into records through the BriviLio.Valor business classes. Each action
' ends with a view or a redirect to the mensagem action. The card action logs the attempt and then
' takes one of two paths: it reverts a declined sale or records a confirmed receipt, with a
' transaction file saved around the work and ReprocessarArquivosPOSSitef run at the end. The cash
' and Beblue actions first load the company context and insert or update the terminal's
' TransacaoPosSitef row, then read that row back to drive the caixa or Beblue calls. Each action
' writes exceptions to a text log and redirects to mensagem with accents removed.
Imports System.Web.Mvc

Imports BriviLio.Valor
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Imports BriviLio.Valor.Comum.VO
Imports BriviLio.Valor.Comum.ModeloFiscal
Imports System.Web

Partial Public Class HomeController
    Inherits System.Web.Mvc.Controller


#Region "Coonstrutor"


#End Region

#Region "Vars Globais"

#End Region

#Region "Business Process"

#End Region


#Region "Web Sevices da Sefit"

    ''' <summary>
    ''' Card result callback, with one string argument per field the terminal posts. Numeric fields
    ''' are parsed only when IsNumeric accepts them, so a blank or malformed value leaves the
    ''' matching log property at its default instead of throwing. A NSU_SITEF that is missing or
    ''' "000000" selects the declined path; any other NSU selects the confirmed-receipt path.
    ''' </summary>
    <System.Web.Http.HttpPost()> _
   Public Function cartao(ByVal EMPRESA As String, ByVal TIPO_TRN As String, ByVal MOD_TRN As String, ByVal TERMINAL As String, ByVal COD_CLIENTE As String, ByVal CODRESP As String, ByVal CODTRANS As String, _
                           ByVal VALOR As String, ByVal REDE_AUT As String, ByVal BANDEIRA As String, ByVal NUM_PARC As String, ByVal TIPO_PARC As String, ByVal NSU_SITEF As String, ByVal NSU_SITEF_RECARGA As String, _
                           ByVal NSU_HOST As String, ByVal NSU_HOST_RECARGA As String, ByVal NSU_HOST_DIGITADO As String, ByVal COD_AUTORIZACAO As String, ByVal VLTROCO As String, ByVal COMP_CUPOM_FISCAL As String, _
                           ByVal COMP_DATA_FISCAL As String, ByVal COMP_HORA_FISCAL As String, ByVal DATAHORA_SITEF As String, ByVal PAN_CARTAO_MASCARADO As String, ByVal VENCIMENTO_CARTAO As String, ByVal NOME_PORTADOR As String, ByVal SUB_NOME_FANTASIA As String, ByVal REENVIO As String, ByVal CAMPO_BIN_CARTAO As String) As ActionResult
        Try

            ' Fills a new log object from the posted fields. It is written to the database only
            ' after the receipt-type check passes.
            Dim LogSitefPosBO As LogSitefPosBO = LogSitefPosBP.Novo()
            With LogSitefPosBO
                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                ' Left at zero here; the number is not read back in this method after
                ' LogSitefPosBP.Incluir.
                .NoLogSitefPos = 0
                ' The coupon number doubles as the TEF transaction number. On the confirmed path
                ' the coupon is later parsed again without this guard, so a non-numeric coupon
                ' throws there and ends in the outer catch.
                If IsNumeric(COMP_CUPOM_FISCAL) Then .NoTransacaoTEF = Integer.Parse(COMP_CUPOM_FISCAL)
                .EMPRESA = EMPRESA
                If IsNumeric(TIPO_TRN) Then .TIPOTRN = CInt(TIPO_TRN)
                If IsNumeric(MOD_TRN) Then .MODTRN = CInt(MOD_TRN)
                .TERMINAL = TERMINAL
                .CODCLIENTE = COD_CLIENTE
                .CODRESP = CODRESP
                .CODTRANS = CODTRANS
                If IsNumeric(VALOR) Then .VALOR = CDec(VALOR)
                ' The authorising network and brand pass through the controller's
                ' ObterRedeAutorizadora and ObterBandeira helpers rather than being stored as
                ' received.
                .REDEAUT = ObterRedeAutorizadora(REDE_AUT)
                .BANDEIRA = ObterBandeira(BANDEIRA)
                If IsNumeric(NUM_PARC) Then .NUMPARC = CInt(NUM_PARC)
                .TIPOPARC = TIPO_PARC
                .NSUSITEF = NSU_SITEF
                .NSUSITEFRECARGA = NSU_SITEF_RECARGA
                .NSUHOST = NSU_HOST
                .NSUHOSTRECARGA = NSU_HOST
                .NSUHOSTDIGITADO = NSU_HOST_DIGITADO
                .CODAUTORIZACAO = COD_AUTORIZACAO
                If IsNumeric(VLTROCO) Then .VLTROCO = CDec(VLTROCO)
                .COMPCUPOMFISCAL = COMP_CUPOM_FISCAL
                .COMPDATAFISCAL = COMP_DATA_FISCAL
                .COMPHORAFISCAL = COMP_HORA_FISCAL
                .DATAHORASITEF = DATAHORA_SITEF
                .PANCARTAOMASCARADO = PAN_CARTAO_MASCARADO
                .VENCIMENTOCARTAO = VENCIMENTO_CARTAO
                ' Holder name and trade name are read from Request.Form, so only values posted in
                ' the form body are logged, not ones bound from the query string.
                .NOMEPORTADOR = Request.Form.Item("NOME_PORTADOR")
                .SUBNOMEFANTASIA = Request.Form.Item("SUB_NOME_FANTASIA")
                ' The form value is used as a Boolean condition, so VB converts the string: "1"
                ' stores REENVIO = 1, "0" skips the assignment, and text that cannot convert to
                ' Boolean throws into the outer catch.
                If REENVIO IsNot Nothing Then
                    If Request.Form.Item("REENVIO") Then
                        .REENVIO = CInt(Request.Form.Item("REENVIO"))
                    End If
                End If
            End With
            ' Looks up the receipt type using the literal "SITEF" as a filter. Only the first
            ' match is used later, for the code and name written onto the terminal's transaction
            ' row.
            Dim ListaTipoRecebimentoBO As List(Of TipoRecebimentoBO) = TipoRecebimentoBP.Consultar(0, 0, 0, 0, 0, "", "SITEF", 0, 0, -1, -1, 1, -1)

            ' The empty check makes index 0 safe on the confirmed path, and it returns before
            ' anything is logged or changed.
            If ListaTipoRecebimentoBO.Count = 0 Then
                Dim msg As String = "Nao foi encontrado Codigo para o Tipo Recimento 'SITEF'"
                Return RedirectToAction("mensagem", New With {.DsMensagem = msg})
            End If

            ' Logging happens before the branch, so declined and confirmed attempts are both
            ' recorded.
            LogSitefPosBP.Incluir(LogSitefPosBO)

            ' VB's OrElse stops after the Nothing test, so the string comparison never runs on a
            ' null NSU.
            If NSU_SITEF Is Nothing OrElse NSU_SITEF = "000000" Then
                ' The terminal's pending row supplies the TEF transaction number and the fuelling
                ' code that the declined path needs.
                Dim TransacaoPosSitefVO As PosSitefVO = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)

                ' Marks the TEF transaction as Negada. VALOR is divided by 100 with no IsNumeric
                ' guard, so "1050" becomes 10.50, while a blank value throws into the outer catch.
                IncluirOuAlterarTransacaoTEF(Contexto.CdPessoaUsuaria, TransacaoPosSitefVO.NoTransacaoTEF, Enumerador.AndamentoTransacaoTEF.Negada, CDec(VALOR) / 100, Now)

                ' Removes the terminal's pending row only after the TEF status is written, because
                ' that row was needed for NoTransacaoTEF.
                LogSitefPosBP.ExcluirTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)

                ' All raw posted strings are passed through unparsed, including any that were
                ' skipped above.
                SalvarArquivoDeTransacaoCancelada(EMPRESA, TIPO_TRN, MOD_TRN, TERMINAL, COD_CLIENTE, CODRESP, CODTRANS, VALOR, REDE_AUT, BANDEIRA, NUM_PARC, TIPO_PARC, NSU_SITEF, NSU_SITEF_RECARGA, NSU_HOST, NSU_HOST_RECARGA, NSU_HOST_DIGITADO, COD_AUTORIZACAO, VLTROCO, COMP_CUPOM_FISCAL, COMP_DATA_FISCAL, COMP_HORA_FISCAL, DATAHORA_SITEF, PAN_CARTAO_MASCARADO, VENCIMENTO_CARTAO, NOME_PORTADOR, SUB_NOME_FANTASIA, REENVIO, CAMPO_BIN_CARTAO)

                ' Failures in the fuelling reset are logged here and swallowed, so the redirect
                ' that reports the cancellation still happens.
                Try

                    ' The reset is needed only when the cancelled sale was tied to a fuelling. It
                    ' runs the bulk update of unfinished POS fuellings before sending this
                    ' specific fuelling back to pending.
                    If TransacaoPosSitefVO.CdAbastecimento > 0 Then
                        'iniciar o reprocessamento dos abastecimentos pendentes
                        AbastecimentoBP.AtualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(Contexto.CdPessoaUsuaria, Now)

                        AbastecimentoBP.VoltarAbastecimentoParaPendente(Contexto.CdPessoaUsuaria, TransacaoPosSitefVO.CdAbastecimento)
                    End If

                Catch ex As Exception
                    ' Checks the _ParametroTerminalTEFBO field first and reads
                    ' ParametroTerminalTEFBO only when that field is set and a user id exists.
                    ' Otherwise the log goes to the shared folder under a different prefix. The
                    ' same choice is repeated in each catch below.
                    If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    Else
                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    End If
                End Try

                ' Runs on both paths after the current transaction is settled.
                ReprocessarArquivosPOSSitef()

                Return RedirectToAction("mensagem", New With {.DsMensagem = "Transacao Cancelada"})
            Else


                '==================================================================

                IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, Enumerador.NoAndamentoPosSitef.Recebimento, CdTipoRecebimento:=ListaTipoRecebimentoBO(0).CdTipoRecebimento, NmTipoRecebimento:=ListaTipoRecebimentoBO(0).NmTipoRecebimento)

                ' The confirmed file is saved before the caixa call and removed only after it
                ' succeeds. If any step in between throws, the removal is skipped and the file
                ' stays in place.
                SalvarArquivoDeTransacaoConfirmada(EMPRESA, TIPO_TRN, MOD_TRN, TERMINAL, COD_CLIENTE, CODRESP, CODTRANS, VALOR, REDE_AUT, BANDEIRA, NUM_PARC, TIPO_PARC, NSU_SITEF, NSU_SITEF_RECARGA, NSU_HOST, NSU_HOST_RECARGA, NSU_HOST_DIGITADO, COD_AUTORIZACAO, VLTROCO, COMP_CUPOM_FISCAL, COMP_DATA_FISCAL, COMP_HORA_FISCAL, DATAHORA_SITEF, PAN_CARTAO_MASCARADO, VENCIMENTO_CARTAO, NOME_PORTADOR, SUB_NOME_FANTASIA, REENVIO, CAMPO_BIN_CARTAO)

                ' Read after the row update just above, so the record reflects the receipt-stage
                ' status and the SITEF receipt type.
                Dim TransacaoPosSitefVO As PosSitefVO = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)

                ' These values are handed to the confirmation view.
                ViewData("CdFuncionario") = TransacaoPosSitefVO.CdFuncionario
                ViewData("TERMINAL") = TERMINAL
                ViewData("VALOR") = VALOR


                ' Fetches the TEF transaction by user and coupon number, which supplies its
                ' receipt and transaction numbers for the caixa call.
                Dim TransacaoTEFVO As TransacaoTEFBO = New TransacaoTEFBP(ModuloSistema.PosSitef, UsuarioVO).Obter(TransacaoPosSitefVO.CdPessoaUsuaria, Integer.Parse(COMP_CUPOM_FISCAL))

                ' Records the receipt in the cash register. The raw VALOR string is converted
                ' implicitly, and the log object and authorisation code travel with it. The
                ' Boolean argument is True only when the terminal row's NoAndamento equals 5.
                CaixaBP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(Contexto.CdPessoaUsuaria, TERMINAL, TransacaoPosSitefVO.CdCaixa, TransacaoPosSitefVO.CdAbastecimento, Integer.Parse(TransacaoPosSitefVO.CdFuncionario.ToString().Trim), TransacaoPosSitefVO.CdTipoRecebimento, "SITEF", VALOR, LogSitefPosBO, Integer.Parse(COMP_CUPOM_FISCAL), 0, (TransacaoPosSitefVO.NoAndamento = 5), TransacaoTEFVO.NoRecebimento, TransacaoTEFVO.NoTransacao, LogSitefPosBO.CODAUTORIZACAO)

                ' Uses the terminal parameter path directly, so an unset ParametroTerminalTEFBO
                ' fails here and the file is kept.
                RemoverArquivoDeTransacaoConfirmada(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, Integer.Parse(COMP_CUPOM_FISCAL))

                ReprocessarArquivosPOSSitef()

                Return View()

                '==================================================================

            End If

        Catch ex As Exception

            ' Any failure in the callback ends here: the exception is logged and its message is
            ' shown without accents.
            If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If

            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try
    End Function

    ''' <summary>
    ''' Starts a Beblue sale with redemption for the terminal. The company context is loaded first
    ''' so the Beblue helpers can run for the current user.
    ''' </summary>
    Function cashbackbeblue(ByVal Terminal As String) As ActionResult
        Try
            Contexto.ObterEmpresaUsuariaBO(ModuloSistema.PosSitef, UsuarioVO, Contexto.CdPessoaUsuaria)
            ' "PENDING" is the only accepted status here; any other status throws with the sale id
            ' and status, which the catch then shows as the message.
            Dim Resultado As BeblueRetorno = IniciarVendaComResgateBeblue(Terminal)
            If Resultado.status = "PENDING" Then
            Else
                'mostar mensage que não foi possivel iniciar a venda 
                Throw New Exception("saleId : " & Resultado.saleId & "status : " & Resultado.status)
            End If
            ' The terminal is the only value passed on to the view.
            ViewData("TERMINAL") = Terminal

            Return View()
        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If

            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try

    End Function

    ''' <summary>
    ''' Two-step Beblue payment. The first call, with no code, asks Beblue to send an SMS token. The
    ''' second call, with the code, pays and then closes the sale.
    ''' </summary>
    Function realizarpagamento(ByVal Terminal As String, ByVal CPFBeblue As String, ByVal CodeBeblue As String) As ActionResult
        Try

            Contexto.ObterEmpresaUsuariaBO(ModuloSistema.PosSitef, UsuarioVO, Contexto.CdPessoaUsuaria)
            ' The upsert's arguments are positional: 198 and "CASHBACK BEBLUE" fill
            ' CdTipoRecebimento and NmTipoRecebimento. Because both are set, the helper forwards
            ' them rather than clearing them.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, Terminal, 0, "", "", "", 0, 0, 0, 198, "CASHBACK BEBLUE")

            Dim TransacaoPosSitefVO As PosSitefVO = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, Terminal)

            ' A missing row stops the flow before any Beblue call is made.
            If TransacaoPosSitefVO Is Nothing Then
                Return RedirectToAction("mensagem", New With {.DsMensagem = "Nao foi possivel encontrar registro na tabela TransacaoPosSitef"})
            Else
                ' In VB, a string compared with = treats Nothing as equal to String.Empty, so a
                ' missing code also takes the SMS path.
                If CodeBeblue = String.Empty Then
                    SolicitarEnvioDoTokenViaSMSBeblue(Terminal, CPFBeblue)
                ElseIf CodeBeblue <> String.Empty Then
                    Dim Resultado As BeblueRetorno = realizarpagamentocomcashBackBeblue(Terminal, CPFBeblue, CodeBeblue)

                    ' Here a status other than "PENDING" leads to finalising the sale, while
                    ' "PENDING" throws, which is the reverse of the check in cashbackbeblue.
                    If Resultado.status <> "PENDING" Then
                        FinalizarVendaBeblue(Terminal, CPFBeblue)
                        Return RedirectToAction("")
                    Else
                        Throw New Exception("saleId : " & Resultado.saleId & "status : " & Resultado.status)
                    End If
                End If

                ' Only non-empty values are passed to the view, so it can tell which step it is
                ' on.
                If Terminal <> String.Empty Then ViewData("TERMINAL") = Terminal
                If CPFBeblue <> String.Empty Then ViewData("CPFBeblue") = CPFBeblue
                If CodeBeblue <> String.Empty Then ViewData("CodeBeblue") = CodeBeblue

                Return View()
            End If

        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If

            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try
    End Function

    ''' <summary>
    ''' Records a cash payment of VlTotal for the terminal's current sale.
    ''' </summary>
    Function dinheiro(ByVal TERMINAL As String, ByVal VlTotal As Decimal) As ActionResult
        Try

            Contexto.ObterEmpresaUsuariaBO(ModuloSistema.PosSitef, UsuarioVO, Contexto.CdPessoaUsuaria)
            ' The values 5 and "DINHEIRO" fall into CdTipoRecebimento and NmTipoRecebimento by
            ' position; every other field is reset to 0 or an empty string.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, 0, "", "", "", 0, 0, 0, 5, "DINHEIRO")


            Dim TransacaoPosSitefVO As PosSitefVO = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)


            If TransacaoPosSitefVO Is Nothing Then
                Return RedirectToAction("mensagem", New With {.DsMensagem = "Nao foi possivel encontrar registro na tabela TransacaoPosSitef"})
            End If

            ' No SiTef log, coupon, TEF or authorisation data applies here, so those arguments are
            ' Nothing, zeros or False. The employee code is rendered as text, trimmed and
            ' converted back with CInt.
            CaixaBP.IncluirOuAlterarRecebimentoFeitoNoSitefPos(Contexto.CdPessoaUsuaria, TERMINAL, TransacaoPosSitefVO.CdCaixa, TransacaoPosSitefVO.CdAbastecimento, CInt(TransacaoPosSitefVO.CdFuncionario.ToString().Trim), TransacaoPosSitefVO.CdTipoRecebimento, "DINHEIRO", VlTotal, Nothing, 0, 0, False, 0, 0, 0)

            ViewData("TERMINAL") = TERMINAL

            Return View()

        Catch ex As Exception

            If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If

            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try


    End Function

    ''' <summary>
    ''' Shared page for results and errors. The text is stripped of accents again because callers
    ''' may pass raw text.
    ''' </summary>
    Function mensagem(ByVal DsMensagem As String) As ActionResult
        Try

            ViewData("DsMensagem") = Texto.RemoveAcentos(DsMensagem)
            Return View()

        Catch ex As Exception

            If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            ' If the view itself fails, the catch redirects back to this same action with the
            ' error text.
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try
    End Function

#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Renders the Index view under the same logging and redirect handling used by the actions.
    ''' </summary>
    Private Function Retornar() As ActionResult

        Try

            Return View("Index")

        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> 0 AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try
    End Function

    ''' <summary>
    ''' Wraps LogSitefPosBP for the POS module. All parameters are optional, so callers pass only
    ''' the leading positions they need.
    ''' </summary>
    Private Sub IncluirOuAlterarTransacaoPosSitef(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                         Optional ByVal Terminal As String = "", _
                                         Optional ByVal NoAndamento As Integer = 0, _
                                         Optional ByVal NumeroSerie As String = "", _
                                         Optional ByVal VersaoAPL As String = "", _
                                         Optional ByVal ModalidadeAPL As String = "", _
                                         Optional ByVal CdFuncionario As Integer = 0, _
                                         Optional ByVal CdAbastecimento As Integer = 0, _
                                         Optional ByVal CdCaixa As Integer = 0, _
                                         Optional ByVal CdTipoRecebimento As Integer = 0, _
                                         Optional ByVal NmTipoRecebimento As String = "", _
                                         Optional ByVal NoTransacaoTEF As Integer = 0, _
                                         Optional ByVal CdResgateFidelidadeAdministradora As Integer = 0)

        With New LogSitefPosBP(ModuloSistema.PosSitef, UsuarioVO)

            ' The receipt type is forwarded only when both the code and the name are filled in.
            ' Otherwise both are sent as 0 and an empty string, which means a zero code with a
            ' valid name still clears the type.
            If CdTipoRecebimento <> 0 AndAlso NmTipoRecebimento <> String.Empty Then

                ' The terminal is passed twice: once as the key and again in a later slot,
                ' followed by three empty strings.
                .IncluirOuAlterarTransacaoPosSitef(CdPessoaUsuaria, Terminal, NoAndamento, CdAbastecimento, CdCaixa, CdFuncionario, CdTipoRecebimento, NmTipoRecebimento, Terminal, "", "", "", NoTransacaoTEF, CdResgateFidelidadeAdministradora)

            Else

                .IncluirOuAlterarTransacaoPosSitef(CdPessoaUsuaria, Terminal, NoAndamento, CdAbastecimento, CdCaixa, CdFuncionario, 0, "", Terminal, "", "", "", NoTransacaoTEF, CdResgateFidelidadeAdministradora)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Passes the call through to TransacaoTEFBP under the PosSitef module with the current user,
    ''' returning its integer result unchanged. The optional fuelling, receipt, cash-register and
    ''' pre-fuelling arguments default to zero or False.
    ''' </summary>
    Private Function IncluirOuAlterarTransacaoTEF(ByVal CdPessoaUsuaria As Integer, ByVal NoTransacaoTEF As Integer, ByVal NoAndamentoTransacaoTEF As Integer, _
                                                  ByVal VlTransacao As Decimal, ByVal HrTransacaoLocal As DateTime, Optional ByVal CdAbastecimento As Integer = 0, _
                                                  Optional ByVal NoRecebimento As Integer = 0, Optional ByVal CdCaixa As Integer = 0, _
                                                  Optional ByVal IcPreAbastecimento As Boolean = False) As Integer
        Return New BriviLio.Valor.TransacaoTEFBP(ModuloSistema.PosSitef, UsuarioVO).IncluirOuAlterarTransacaoTEF(CdPessoaUsuaria, NoTransacaoTEF, NoAndamentoTransacaoTEF, VlTransacao, HrTransacaoLocal, CdAbastecimento, NoRecebimento, CdCaixa, IcPreAbastecimento)
    End Function

    ''' <summary>
    ''' Same pass-through pattern for RecebimentoBP, returning the integer that the business class
    ''' gives back.
    ''' </summary>
    Private Function InluirRecebimentoDoPreAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal DsDescricao As String) As Integer
        Return New BriviLio.Valor.RecebimentoBP(ModuloSistema.PosSitef, UsuarioVO).InluirRecebimentoDoPreAbastecimento(CdPessoaUsuaria, CdCaixa, DsDescricao)
    End Function

#End Region

End Class
