' Sells fuel through a POS payment terminal in three steps: start a direct sale, list pending
' fuelings, and receive payment for one fueling. Each action first reads the user company's active
' nozzles and then finds an open cash register. For control type 1 the register is the one named
' on the first nozzle; for type 2 it is the employee's register; any other type, or an empty
' result, redirects to "mensagem" with an error text. preAbastecimento and recebimento then insert
' a receipt and a pending TEF transaction and pass its number to the view, while abastecimento
' lists the fuelings for the terminal. Each action records its stage with
' IncluirOuAlterarTransacaoPosSitef, and any exception is written to a text log before redirecting
' with the message stripped of accents.
Imports System.Web.Mvc
Imports BriviLio.BancoDados
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor
Imports BriviLio.UI.PosSitefSoftWareExpress.Model
Imports Newtonsoft.Json

Partial Public Class HomeController
    Inherits Controller

    ''' <summary>
    ''' Método vindo do SOFTWARE_EXPRESS
    ''' Nesta ação modificada é realizada uma venda direta no PosSitef.
    ''' O mesmo não passa pela ação Abastecimento
    ''' </summary>
    <System.Web.Http.HttpPost()>
    Function preAbastecimento(ByVal CdFuncionario As String, ByVal TERMINAL As String) As ActionResult

        ' Steps run in this order: nozzle, register, receipt, zero-value TEF transaction, employee
        ' check, PosSitef stage record. A failure at any step returns before the later ones run.
        Try
            Dim ListaCaixa As New List(Of CaixaBO)
            Dim ListaBico As New List(Of BicoBO)
            Dim MensagemErro As String
            Dim CdCaixa As Integer
            Dim NoTransacao As Integer


            Call ObterConexao()

            ' Only the first nozzle returned is examined, so its NoTipoControleResponsabilidade
            ' decides how the register is found for the whole sale.
            ListaBico = BicoBP.Consultar(0, Contexto.CdPessoaUsuaria, 0, "", 0, -1)

            If ListaBico.Count = 0 Then
                MensagemErro = "*  Nao foi encontrado bico ativo para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemErro})
            End If

            ' Type 1 looks the register up by the code stored on the nozzle, with the employee
            ' argument as 0.
            If ListaBico(0).NoTipoControleResponsabilidade = 1 Then
                ListaCaixa = CaixaBP.Consultar(ListaBico(0).CdCaixa, 0, Contexto.CdPessoaUsuaria, 1, Nothing, Nothing, Nothing, Nothing, Nothing, "", Nothing, "", -1)
                If ListaCaixa.Count = 0 Then
                    MensagemErro = "*  Nao existe caixa aberto na tabela bico para o TipoControleResponsabilidade : " & ListaBico(0).NoTipoControleResponsabilidade.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemErro})
                End If
            ElseIf ListaBico(0).NoTipoControleResponsabilidade = 2 Then
                ' Type 2 looks the register up by employee code. It passes yesterday's and today's
                ' dates in the later date positions, whereas abastecimento and recebimento pass
                ' only Now.Date in the first date position.
                ListaCaixa = CaixaBP.Consultar(0, CdFuncionario, Contexto.CdPessoaUsuaria, 1, Nothing, Now.Date.AddDays(-1), Now.Date, Nothing, Nothing, "", Nothing, "", -1)
                If ListaCaixa.Count = 0 Then
                    MensagemErro = "*  Nao existe caixa aberto para funcionario : " & CdFuncionario.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemErro})
                End If
            Else
                MensagemErro = "*  O TipoControleResponsabilidade: " & ListaBico(0).NoTipoControleResponsabilidade.ToString() & " na tabela bico e inválido"
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemErro})
            End If

            ' The receipt is labelled "Pré-Recebimento", and a returned code of 0 is treated as a
            ' failed insert. Stopping here means no TEF row is created without a receipt.
            Dim CdRecebimento = InluirRecebimentoDoPreAbastecimento(Contexto.CdPessoaUsuaria, ListaCaixa(0).CdCaixa, "Pré-Recebimento")
            If CdRecebimento = 0 Then
                MensagemErro = "Nao foi possivel incluir o registro na tabela Recebimento com NoTransacaoTEF = 0"
                Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemErro})
            End If

            ' The value and fueling code are both 0 because no fueling is chosen yet in this
            ' direct sale. The final argument is True here and False in recebimento. The returned
            ' number links the view and the PosSitef record to this transaction.
            Dim ResultadoInclusaoTransacaoTEF = IncluirOuAlterarTransacaoTEF(Contexto.CdPessoaUsuaria, 0, Enumerador.AndamentoTransacaoTEF.Pendente, 0, Now, 0, CdRecebimento, ListaCaixa(0).CdCaixa, True)
            If ResultadoInclusaoTransacaoTEF = 0 Then
                MensagemErro = "Nao foi possivel incluir o registro na tabela TransacaoTEF com NoTransacaoTEF = 0"
                Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemErro})
            End If

            ViewData("Terminal") = TERMINAL
            ViewData("NoTransacaoTEF") = ResultadoInclusaoTransacaoTEF

            ' CdFuncionario is a String, so comparing it with 0 converts the text to a number. ""
            ' takes the first branch and "0" takes the second, whose redirect omits TERMINAL.
            ' Non-numeric text such as "abc" throws, and the Catch below handles it.
            If CdFuncionario = String.Empty Then
                MensagemErro = "*  Obrigatorio Usuario"
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemErro})
            ElseIf CdFuncionario = 0 Then
                MensagemErro = "*  Obrigatorio Usuario"
                Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemErro})
            End If

            ' Records the PreAbastecimento stage with the chosen register and the new TEF number.
            ' The employee and fueling arguments are 0.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, Enumerador.NoAndamentoPosSitef.PreAbastecimento, "", "", "", 0, 0, ListaCaixa(0).CdCaixa, 0, "", ResultadoInclusaoTransacaoTEF, 0)

            Return View()

        Catch ex As Exception
            ' Logs to the terminal's folder under "POSTEF" only when a user company is set and the
            ' terminal parameters are loaded. Otherwise it logs to the common folder under
            ' "LogErroDoPOSTEF".
            If Contexto.CdPessoaUsuaria <> Nothing AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If

            ' This redirect carries no TERMINAL, only the accent-free exception text.
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try


    End Function

    <System.Web.Http.HttpPost()>
    Function abastecimento(ByVal CdFuncionario As String, ByVal TERMINAL As String) As ActionResult
        Dim CdCaixa As Integer
        Dim ListaCaixa As New List(Of CaixaBO)
        Dim ListaBico As New List(Of BicoBO)

        ' This call sits outside the Try, so an exception it raises skips the logging handler
        ' below.
        Call ObterConexao()

        Try
            ListaBico = BicoBP.Consultar(0, Contexto.CdPessoaUsuaria, 0, "", 0, -1)

            Dim ErroAbastecimento As String
            If ListaBico.Count = 0 Then
                ErroAbastecimento = "*  Nao foi encontrado bico ativo para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = ErroAbastecimento})
            End If

            ' The type 1 lookup passes today's date. CdCaixa is assigned only in this branch, so
            ' under type 2 it stays 0.
            If ListaBico(0).NoTipoControleResponsabilidade = 1 Then
                ListaCaixa = CaixaBP.Consultar(ListaBico(0).CdCaixa, 0, Contexto.CdPessoaUsuaria, 1, Now.Date, Nothing, Nothing, Nothing, Nothing, "", Nothing, "", -1)
                If ListaCaixa.Count = 0 Then
                    ErroAbastecimento = "*  Nao existe caixa aberto na tabela bico para o TipoControleResponsabilidade : " & ListaBico(0).NoTipoControleResponsabilidade.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = ErroAbastecimento})
                Else
                    ' The nozzle's register code is kept to filter fuelings by register in the
                    ' non-RFID case further down.
                    CdCaixa = ListaBico(0).CdCaixa
                End If
            ElseIf ListaBico(0).NoTipoControleResponsabilidade = 2 Then
                ListaCaixa = CaixaBP.Consultar(0, CdFuncionario, Contexto.CdPessoaUsuaria, 1, Now.Date, Nothing, Nothing, Nothing, Nothing, "", Nothing, "", -1)
                If ListaCaixa.Count = 0 Then
                    ErroAbastecimento = "*  Nao existe caixa aberto para funcionario : " & CdFuncionario.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = ErroAbastecimento})
                End If
            Else
                ErroAbastecimento = "*  O TipoControleResponsabilidade: " & ListaBico(0).NoTipoControleResponsabilidade.ToString() & " na tabela bico e inválido"
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = ErroAbastecimento})
            End If

            Dim AbastecimentoModel As New Abastecimento
            ' The model receives the employee code before validation; an empty code leaves the
            ' model's default in place.
            If CdFuncionario <> String.Empty Then
                AbastecimentoModel.CdFuncionario = CdFuncionario
            End If

            AbastecimentoModel.Terminal = TERMINAL

            ' Uses the same String-to-number comparison as preAbastecimento: "" and "0" are
            ' rejected, and non-numeric text raises an exception.
            If CdFuncionario = String.Empty Then
                ErroAbastecimento = "*  Obrigatorio Usuario"
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = ErroAbastecimento})
            ElseIf CdFuncionario = 0 Then
                ErroAbastecimento = "*  Obrigatorio Usuario"
                Return RedirectToAction("mensagem", New With {.DsMensagem = ErroAbastecimento})
            End If

            ' First stage record, carrying the employee code with zero register and fueling
            ' values.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, Enumerador.NoAndamentoPosSitef.Abastecimento, "", "", "", CdFuncionario, 0, 0, 0, "", Nothing, Nothing)

            ' Picks the fuelings filter. Type 1 with RFID attendant identification and pump
            ' automation model 3 or 10 filters by employee. Type 1 in any other case filters by
            ' the nozzle's register. Type 2 always filters by employee. Every query is restricted
            ' to this terminal.
            If ListaBico(0).NoTipoControleResponsabilidade = 1 Then
                Dim ListaAutomacaoBombaBO = New List(Of AutomacaoBombaBO)()
                ' Only the first automation entry returned is checked for its model.
                ListaAutomacaoBombaBO = AutomacaoBombaBP.Consultar(0, Contexto.CdPessoaUsuaria)

                If ListaAutomacaoBombaBO.Count = 0 Then
                    ErroAbastecimento = "*  Não foi possivel encontrar AutomacaoBombaBO para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = ErroAbastecimento})
                End If

                If Contexto.ParametroTerminalTEFBO.NoModoIdentificarFrentista = Enumerador.NoModoIdentificarFrentista.Rfid AndAlso (ListaAutomacaoBombaBO(0).CdModeloAutomacaoBombas = 3 OrElse ListaAutomacaoBombaBO(0).CdModeloAutomacaoBombas = 10) Then
                    AbastecimentoModel.ListAbastecimentos = AbastecimentoBP.Consultar(0, Contexto.CdPessoaUsuaria, Nothing, Nothing, "", "", "", 0, 0, -1, Nothing, AbastecimentoModel.CdFuncionario, 0, 0, 0, True, AbastecimentoModel.Terminal, "", False, True)
                Else
                    AbastecimentoModel.ListAbastecimentos = AbastecimentoBP.Consultar(0, Contexto.CdPessoaUsuaria, Nothing, Nothing, "", "", "", 0, 0, -1, Nothing, Nothing, 0, CdCaixa, 0, True, AbastecimentoModel.Terminal, "", False, True)
                End If
            Else
                AbastecimentoModel.ListAbastecimentos = AbastecimentoBP.Consultar(0, Contexto.CdPessoaUsuaria, Nothing, Nothing, "", "", "", 0, 0, -1, Nothing, AbastecimentoModel.CdFuncionario, 0, 0, 0, True, AbastecimentoModel.Terminal, "", False, True)
            End If

            ' Called again with the same stage, this time with zero employee, register and TEF
            ' values, after the list has been loaded.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, AbastecimentoModel.Terminal, Enumerador.NoAndamentoPosSitef.Abastecimento, "", "", "", 0, 0, 0, 0, "", 0, 0)


            ' The view receives the model with the employee, terminal and fuelings list.
            Return View(AbastecimentoModel)
        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> Nothing AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If

            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try


    End Function

    ''' <summary>
    ''' Retorna concluido transação no PosSitef
    ''' </summary>
    <System.Web.Http.HttpGet()>
    Function recebimento(ByVal Terminal As String, ByVal CdFuncionario As Integer, ByVal CdCaixa As Integer, ByVal CdAbastecimento As Integer, ByVal VlTotal As String, ByVal DtTermino As String) As ActionResult

        ' Parameters arrive by GET. VlTotal is read as cents, and the other values are copied to
        ' ViewData before any check so the view can show them.
        Try
            ViewData("CdFuncionario") = CdFuncionario
            ViewData("Terminal") = Terminal
            ViewData("VlTotal") = VlTotal
            ViewData("DtTermino") = DtTermino
            Dim ListaCaixa As New List(Of CaixaBO)
            Dim ListaBico As New List(Of BicoBO)
            Dim CaixaAberto As String
            Dim AbastecimentoARecarregar As String
            ' A CdAbastecimento of 0 or less skips this early check. Otherwise an already
            ' written-off fueling is rejected before any row is inserted.
            If CdAbastecimento > 0 Then
                If AbastecimentoBP.VerificarSeAbastecimentoFoiBaixado(Contexto.CdPessoaUsuaria, CdAbastecimento) Then
                    AbastecimentoARecarregar = "*  O abastecimento de codigo : " & CdAbastecimento.ToString() & " ja foi baixado"
                    Return RedirectToAction("mensagem", New With {.TERMINAL = Terminal, .DsMensagem = AbastecimentoARecarregar})
                End If
            End If

            ListaBico = BicoBP.Consultar(0, Contexto.CdPessoaUsuaria, 0, "", 0, -1)


            If ListaBico.Count = 0 Then
                CaixaAberto = "*  Nao foi encontrado bico ativo para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                Return RedirectToAction("mensagem", New With {.TERMINAL = Terminal, .DsMensagem = CaixaAberto})
            End If

            ' Same register selection as abastecimento, but type 2 uses the integer CdFuncionario
            ' received here.
            If ListaBico(0).NoTipoControleResponsabilidade = 1 Then
                ListaCaixa = CaixaBP.Consultar(ListaBico(0).CdCaixa, 0, Contexto.CdPessoaUsuaria, 1, Now.Date, Nothing, Nothing, Nothing, Nothing, "", Nothing, "", -1)
                If ListaCaixa.Count = 0 Then
                    CaixaAberto = "*  Nao existe caixa aberto na tabela bico para o TipoControleResponsabilidade : " & ListaBico(0).NoTipoControleResponsabilidade.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = Terminal, .DsMensagem = CaixaAberto})
                End If
            ElseIf ListaBico(0).NoTipoControleResponsabilidade = 2 Then
                ListaCaixa = CaixaBP.Consultar(0, CdFuncionario, Contexto.CdPessoaUsuaria, 1, Now.Date, Nothing, Nothing, Nothing, Nothing, "", Nothing, "", -1)
                If ListaCaixa.Count = 0 Then
                    CaixaAberto = "*  Nao existe caixa aberto para funcionario : " & CdFuncionario.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = Terminal, .DsMensagem = CaixaAberto})
                End If
            Else
                CaixaAberto = "*  O TipoControleResponsabilidade: " & ListaBico(0).NoTipoControleResponsabilidade.ToString() & " na tabela bico e inválido"
                Return RedirectToAction("mensagem", New With {.TERMINAL = Terminal, .DsMensagem = CaixaAberto})
            End If

            ' The receipt label here is "Pré-Abastecimento", different from the one
            ' preAbastecimento uses.
            Dim RecebimentoAbastecimento = InluirRecebimentoDoPreAbastecimento(Contexto.CdPessoaUsuaria, ListaCaixa(0).CdCaixa, "Pré-Abastecimento")
            If RecebimentoAbastecimento = 0 Then
                CaixaAberto = "Nao foi possivel incluir o registro na tabela Recebimento com NoTransacaoTEF = 0"
                Return RedirectToAction("mensagem", New With {.DsMensagem = CaixaAberto})
            End If

            ' VlTotal is converted from cents: "1550" becomes 1550 / 100 = 15.50, rounded to two
            ' places. A non-numeric VlTotal throws and is handled by the Catch.
            Dim ResultadoInclusaoTransacaoTEF = IncluirOuAlterarTransacaoTEF(Contexto.CdPessoaUsuaria, 0, Enumerador.AndamentoTransacaoTEF.Pendente, Math.Round(CDec(VlTotal) / 100, 2), Now, CdAbastecimento, RecebimentoAbastecimento, ListaCaixa(0).CdCaixa, False)
            If ResultadoInclusaoTransacaoTEF = 0 Then
                CaixaAberto = "Existe uma TransacaoTEF com código 0 ,exclua a mesma na tabela TransacaoTEF para continuar"
                Return RedirectToAction("mensagem", New With {.DsMensagem = CaixaAberto})
            End If


            ' The register shown to the view comes from the lookup, not from the CdCaixa
            ' parameter.
            ViewData("CdCaixa") = ListaCaixa(0).CdCaixa.ToString()
            ViewData("NoTransacaoTEF") = ResultadoInclusaoTransacaoTEF.ToString()
            ViewData("CdAbastecimento") = CdAbastecimento.ToString()


            ' The stage record uses the CdCaixa parameter from the request, not
            ' ListaCaixa(0).CdCaixa, together with the new TEF number.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, Terminal, Enumerador.NoAndamentoPosSitef.Recebimento, "", "", "", CdFuncionario, CdAbastecimento, CdCaixa, 0, "", ResultadoInclusaoTransacaoTEF, 0)

            ' A second status check runs after the receipt and TEF rows exist. If the fueling is
            ' no longer pending, the message is logged to the terminal folder without an exception
            ' object.
            If Not AbastecimentoBP.VerificaSeAbastecimentoEstaPendente(Contexto.CdPessoaUsuaria, CdAbastecimento) Then
                Dim mensagem = "O abastecimento : " & CdAbastecimento.ToString() & " ja foi baixado"
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", mensagem, Nothing, Contexto.IdClienteBD)
                Return RedirectToAction("mensagem", New With {.DsMensagem = mensagem})
            End If

            ' Marks the fueling as part of this terminal's current POS sale with the current time.
            ' This runs only after every check above has passed.
            AbastecimentoBP.AtualizarAndamentoAbastecimentoParaVendaPOSAtual(Contexto.CdPessoaUsuaria, Terminal, CdAbastecimento, Now)


            Return View()
        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> Nothing AndAlso _ParametroTerminalTEFBO IsNot Nothing Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If


            ' The Catch mirrors the other actions: it picks the terminal or common log folder,
            ' then redirects without TERMINAL.
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try

    End Function

End Class
