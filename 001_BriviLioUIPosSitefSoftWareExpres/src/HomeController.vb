' Runs a POS terminal's session as an MVC controller: autenticacao checks the bico records and
' pump automation, then shows a login view or forwards to principal with the open caixa's
' employee. principal and bico validate the employee, and Index runs loyalty accumulation and
' optional reprocessing. Each stage is recorded in a per-terminal PosSitef record through
' IncluirOuAlterarTransacaoPosSitef; autenticacao and Index delete that record. Each BP field is
' built once in the constructor with the same lazily created system user, and state shared between
' actions comes from Contexto. Failures are written to a text log and turned into a redirect to
' the mensagem action.
Imports System.Web.Mvc
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports System.Web
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports BriviLio.Valor.Comum.VO
Imports System.Web.Http

Partial Public Class HomeController
    Inherits Controller

    ''' <summary>
    ''' Cached by UsuarioVO(), so every BP built in the constructor receives this same instance.
    ''' </summary>
    Private _usuarioVO As Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Set only when the ParametroTerminalTEFBO getter runs. The catch blocks read it to decide
    ''' whether the terminal's own log folder can be used.
    ''' </summary>
    Private _ParametroTerminalTEFBO As Valor.ParametroTerminalTEFBO
    Private ParametroTerminalTEFBP As Valor.ParametroTerminalTEFBP
    Private AbastecimentoBP As Valor.AbastecimentoBP
    Private AcumuloFidelidadeAdministradoraAbastecimentoBP As Valor.AcumuloFidelidadeAdministradoraAbastecimentoBP
    Private BicoBP As Valor.BicoBP
    Private AutomacaoBombaBP As Valor.AutomacaoBombaBP
    Private LisAbastecimentoBO As List(Of Valor.AbastecimentoBO)
    Private CaixaBP As Valor.CaixaBP
    Private LogSitefPosBP As Valor.LogSitefPosBP
    Private PessoaBP As Valor.PessoaBP
    Private ProgramaFidelidadeAdministradoraBP As Valor.ProgramaFidelidadeAdministradoraBP
    Private ParametroProgramaFidelidadeAdministradoraBP As Valor.ParametroProgramaFidelidadeAdministradoraBP
    Private RecebimentoBP As Valor.RecebimentoBP
    Private TerminalTEFBP As Valor.TerminalTEFBP
    Private TransacaoTEFBP As Valor.TransacaoTEFBP
    Private ProdutoBP As Valor.ProdutoBP
    Private AcumuloFidelidadeAdministradoraBP As Valor.AcumuloFidelidadeAdministradoraBP
    Private ResgateFidelidadeAdministradoraBP As Valor.ResgateFidelidadeAdministradoraBP
    Private TipoRecebimentoBP As Valor.TipoRecebimentoBP

    ''' <summary>
    ''' Each BP is bound to the PosSitef module and the shared system user. The first UsuarioVO()
    ''' call here creates the user; the later calls reuse it.
    ''' </summary>
    Public Sub New()
        ParametroTerminalTEFBP = New Valor.ParametroTerminalTEFBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        AbastecimentoBP = New Valor.AbastecimentoBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        AcumuloFidelidadeAdministradoraAbastecimentoBP = New Valor.AcumuloFidelidadeAdministradoraAbastecimentoBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        BicoBP = New Valor.BicoBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        AutomacaoBombaBP = New Valor.AutomacaoBombaBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        LisAbastecimentoBO = New List(Of Valor.AbastecimentoBO)

        CaixaBP = New Valor.CaixaBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        LogSitefPosBP = New Valor.LogSitefPosBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        PessoaBP = New Valor.PessoaBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        ProgramaFidelidadeAdministradoraBP = New Valor.ProgramaFidelidadeAdministradoraBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        ParametroProgramaFidelidadeAdministradoraBP = New Valor.ParametroProgramaFidelidadeAdministradoraBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        RecebimentoBP = New Valor.RecebimentoBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        TerminalTEFBP = New Valor.TerminalTEFBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        TransacaoTEFBP = New Valor.TransacaoTEFBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        ProdutoBP = New Valor.ProdutoBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        AcumuloFidelidadeAdministradoraBP = New Valor.AcumuloFidelidadeAdministradoraBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        ResgateFidelidadeAdministradoraBP = New Valor.ResgateFidelidadeAdministradoraBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())

        TipoRecebimentoBP = New Valor.TipoRecebimentoBP(Enumerador.ModuloSistema.PosSitef, UsuarioVO())
    End Sub

    ''' <summary>
    ''' Lazy initialisation: the first call fills the name and password from the system-user
    ''' constants, and every later call returns the cached object unchanged.
    ''' </summary>
    Public Function UsuarioVO() As Valor.Comum.UsuarioVO

        If _usuarioVO Is Nothing Then
            _usuarioVO = New Valor.Comum.UsuarioVO()
            _usuarioVO.NmUsuario = Valor.Comum.Constante.USUARIOSISTEMA
            _usuarioVO.DsSenha = Valor.Comum.Constante.SENHAUSUARIOSISTEMA
        End If

        Return _usuarioVO
    End Function

    ''' <summary>
    ''' Not cached: every read queries the database again for Contexto.CdPessoaUsuaria and
    ''' overwrites the backing field.
    ''' </summary>
    Public ReadOnly Property ParametroTerminalTEFBO As Valor.ParametroTerminalTEFBO
        Get
            _ParametroTerminalTEFBO = ParametroTerminalTEFBP.Obter(Contexto.CdPessoaUsuaria)
            ' A missing row is an error rather than Nothing, so callers can use the result without
            ' a null check.
            If _ParametroTerminalTEFBO Is Nothing Then
                Throw New Exception("Nao existe ParametroTerminalTEF cadastrada no Banco de Dados com o Código : " & Contexto.CdPessoaUsuaria.ToString() & " verifique o cadastro da conexão Código :" & Contexto.IdConexao.ToString())
            End If
            Return _ParametroTerminalTEFBO
        End Get
    End Property

    ''' <summary>
    ''' Entry screen. An empty or Nothing CPFBeblue skips loyalty, because VB treats Nothing as
    ''' equal to String.Empty. Returning View() needs the connection, both Contexto objects and,
    ''' when a CPF is given, all loyalty checks to pass.
    ''' </summary>
    Function Index(ByVal TERMINAL As String, ByVal CPFBeblue As String, Optional IcReprocessarArquivoPendente As Boolean = False) As ActionResult
        Try
            ' Prepares Contexto. Everything below reads Contexto.CdPessoaUsuaria, so this must
            ' come first.
            ObterConexao()
            ' Context objects are loaded only when absent, so a value already in Contexto is
            ' reused and not refreshed.
            If Contexto.EmpresaUsuariaBO Is Nothing Then
                Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.PosSitef, UsuarioVO(), Contexto.CdPessoaUsuaria)
            End If
            If Contexto.ParametroTerminalTEFBO Is Nothing Then
                Contexto.ObterParametroTerminalTEFBO(Enumerador.ModuloSistema.PosSitef, UsuarioVO(), Contexto.CdPessoaUsuaria)
            End If
            ' The inner try logs and redirects loyalty or reprocessing failures itself. The outer
            ' catch then handles only failures in connection and context loading.
            Try
                If CPFBeblue <> String.Empty Then
                    ' Only element 0 is used. If no "BEBLUE" program exists, indexing (0) throws,
                    ' and the inner catch turns that into a message.
                    Dim ProgramaFidelidadeAdministradoraBO As List(Of Valor.ProgramaFidelidadeAdministradoraBO) = ProgramaFidelidadeAdministradoraBP.Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE")
                    Dim ParametroProgramaFidelidadeAdministradoraBO As Integer = ParametroProgramaFidelidadeAdministradoraBP.ConsultarRegraAcumulo(Contexto.CdPessoaUsuaria, ProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora)
                    ' The daily limit is checked before the monthly one; the True/False flag
                    ' selects a day or a month count. Example: with QtAcumuloPermitidoPorDia = 3
                    ' and three accumulations today, the count 3 >= 3 redirects with the per-day
                    ' message.
                    If AcumuloFidelidadeAdministradoraBP.ObterAcumuloPorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPFBeblue), Date.Now().Date, True) >= ProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorDia Then
                        Return RedirectToAction("mensagem", New With {.DsMensagem = "Não e permitido acumular mais que  : " & ProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorDia.ToString() & " por dia"})
                    ElseIf AcumuloFidelidadeAdministradoraBP.ObterAcumuloPorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPFBeblue), Date.Now().Date, False) >= ProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorMes Then
                        Return RedirectToAction("mensagem", New With {.DsMensagem = "Não e permitido acumular mais que  : " & ProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorMes.ToString() & " por mês"})
                    Else
                        ' Reached only when both limits still allow another accumulation. Any
                        ' status other than "FINALIZED" is raised as an exception carrying the
                        ' saleId, so it reaches the log and message path below.
                        Dim Retorno As BeblueRetorno = MontaSolicitacaoAcumulo(TERMINAL, CPFBeblue)
                        If Retorno.status <> "FINALIZED" Then
                            Throw New Exception("saleId : " & Retorno.saleId & "status : " & Retorno.status)
                        End If
                    End If
                End If
                ' Reprocessing runs after the loyalty step and only when the flag is passed. It
                ' also runs when CPFBeblue is empty.
                If IcReprocessarArquivoPendente Then
                    ReprocessarArquivosPOSSitef()
                    ReprocessarAcumuloQueEstaoNaPastaRetornoBeblue()
                End If
            Catch ex As Exception
                ' The terminal folder is used only if the parameter was read through the property
                ' earlier in this controller instance. Otherwise the log goes to the common
                ' folder.
                If Contexto.CdPessoaUsuaria <> 0 AndAlso Me._ParametroTerminalTEFBO IsNot Nothing Then
                    Comum.LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                Else
                    Comum.LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                End If
                ' Accents are stripped from the exception text before it is passed as a route
                ' value to mensagem.
                Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})

            End Try
            Return View()
        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> 0 AndAlso Me._ParametroTerminalTEFBO IsNot Nothing Then
                Comum.LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                Comum.LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        Finally
            ' This runs in Finally, so the terminal's PosSitef record is deleted after every
            ' outcome of Index, including the normal View() and each redirect.
            If TERMINAL <> String.Empty Then
                LogSitefPosBP.ExcluirTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
            End If
        End Try
    End Function


    ''' <summary>
    ''' First step of the terminal flow. The four query values are kept in ViewData, presumably for
    ''' the login view returned when NoModoIdentificarFrentista is 3.
    ''' </summary>
    Function autenticacao(ByVal TERMINAL As String, ByVal NUMERO_SERIE As String, ByVal VERSAO_APL As String, ByVal MODALIDADE_APL As String) As ActionResult
        Try
            Dim ListaCaixaBO As New List(Of Valor.CaixaBO)
            Dim ListaBico As New List(Of Valor.BicoBO)
            Dim cdCaixa As Integer = 0
            Dim messagemDeRetorno As String = String.Empty

            ViewData("TERMINAL") = TERMINAL
            ViewData("NUMERO_SERIE") = NUMERO_SERIE
            ViewData("VERSAO_APL") = VERSAO_APL
            ViewData("MODALIDADE_APL") = MODALIDADE_APL
            ObterConexao()
            If Contexto.ParametroTerminalTEFBO Is Nothing Then
                Contexto.ObterParametroTerminalTEFBO(Enumerador.ModuloSistema.PosSitef, UsuarioVO(), Contexto.CdPessoaUsuaria)
            End If

            ' Called with the current time before any checks, so it runs even if this request
            ' later ends in an error message.
            AbastecimentoBP.AtualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(Contexto.CdPessoaUsuaria, Date.Now())

            ' A record left from an earlier session of this terminal is removed, so the flow
            ' restarts from the authentication stage written below.
            Dim PosSitefVO As PosSitefVO = ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)

            If PosSitefVO IsNot Nothing Then
                LogSitefPosBP.ExcluirTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
            End If

            ' Only element 0 of this list decides the control type below; other bicos are not
            ' examined.
            ListaBico = BicoBP.Consultar(0, Contexto.CdPessoaUsuaria, 0, "", 0, -1)

            If ListaBico.Count = 0 Then
                messagemDeRetorno = "*  Nao foi encontrado bico ativo para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = messagemDeRetorno})
            End If

            Dim ListaAutomacaoBomba As New List(Of Valor.AutomacaoBombaBO)
            ListaAutomacaoBomba = AutomacaoBombaBP.Consultar(0, Contexto.CdPessoaUsuaria)

            ' The automation check comes before the NoModoIdentificarFrentista test. With type 1
            ' and no AutomacaoBombaBO, even mode 3 stops here.
            If ListaBico(0).NoTipoControleResponsabilidade = 1 Then ' = automática ?
                ' Se for automatica venfica se esta parametrizdo a Automação Bomba!
                If ListaAutomacaoBomba.Count = 0 Then
                    messagemDeRetorno = "*  Não foi possivel encontrar AutomacaoBombaBO para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = messagemDeRetorno})
                End If
            End If
            ' The authentication stage is recorded with zero and empty placeholders before
            ' branching, so every branch below starts from this saved state.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, Enumerador.NoAndamentoPosSitef.Autenticacao, NUMERO_SERIE, VERSAO_APL, MODALIDADE_APL, 0, 0, 0, 0, "", 0, 0)
            ' Mode 3 is tested first, so a first bico of type 2 is accepted only in this mode; the
            ' later type 2 branch always ends in a message.
            If Contexto.ParametroTerminalTEFBO.NoModoIdentificarFrentista = 3 Then
                'Aqui informa que tem que inserir CD e Login usuarios sistemas
                Return View()
            ElseIf ListaBico(0).NoTipoControleResponsabilidade = 1 Then
                ' = automática ?
                ListaCaixaBO = CaixaBP.Consultar(ListaBico(0).CdCaixa, 0, Contexto.CdPessoaUsuaria, 1, Date.Now().Date, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, "", 0, "", -1)
                ' Looks for a caixa with that bico's CdCaixa, status 1 and today's date. With none
                ' found, the terminal cannot continue automatically.
                If ListaCaixaBO.Count = 0 Then
                    messagemDeRetorno = "*  Nao existe caixa aberto na tabela bico para o TipoControleResponsabilidade : " & ListaBico(0).NoTipoControleResponsabilidade.ToString()
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = messagemDeRetorno})
                End If
                cdCaixa = ListaBico(0).CdCaixa

                ' The employee comes from the first open caixa, and Login is empty. principal
                ' checks Login only in mode 3, which this branch never has.
                Return RedirectToAction("principal", New With {.CdFuncionario = ListaCaixaBO(0).CdFuncionario, .Login = "", .TERMINAL = TERMINAL})
            ElseIf ListaBico(0).NoTipoControleResponsabilidade = 2 Then '= manual ?
                ' Type 2 reaching this line means the mode is not 3, which this configuration does
                ' not allow.
                messagemDeRetorno = "*  Quando no bico o NoTipoControleResponsabilidade : 2  na tabela parametroTerminalTEF o NoModoIdentificarFrentista tem que igual '3'"

                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = messagemDeRetorno})
            Else
                ' Any control type other than 1 or 2 ends here with the value shown in the
                ' message.
                messagemDeRetorno = "* O tipoControleResponsabilidade : " & ListaBico(0).NoTipoControleResponsabilidade.ToString() & " invalido"


                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = messagemDeRetorno})
            End If


        Catch ex As Exception
            ' Same logging choice as in Index: the terminal folder is used only when the backing
            ' field was already set, otherwise the common folder.
            If Contexto.CdPessoaUsuaria <> 0 AndAlso Me._ParametroTerminalTEFBO IsNot Nothing Then
                Comum.LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                Comum.LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try

    End Function

    ''' <summary>
    ''' Second step, reached through the login view or the automatic redirect from autenticacao.
    ''' Unlike autenticacao, it reads Contexto.ParametroTerminalTEFBO without loading it first; if
    ''' that is Nothing, the access throws and the catch returns a message.
    ''' </summary>
    Function principal(ByVal CdFuncionario As String, ByVal Login As String, ByVal TERMINAL As String)
        Try
            Dim ListaCaixaBO As New List(Of Valor.CaixaBO)
            Dim ListaBico As New List(Of Valor.BicoBO)
            Dim MensagemRetorno As String = String.Empty

            ViewData("CdFuncionario") = CdFuncionario
            ViewData("Terminal") = TERMINAL
            ViewData("Login") = Login
            ObterConexao()
            ' Repeats the bico check because principal can be requested directly and not only
            ' through autenticacao.
            ListaBico = BicoBP.Consultar(0, Contexto.CdPessoaUsuaria, 0, "", 0, -1)
            If ListaBico.Count = 0 Then
                MensagemRetorno = "*  Nao foi encontrado bico ativo para EmpresaUsuaria : " & Contexto.CdPessoaUsuaria.ToString()
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemRetorno})
            End If

            Dim AutomacaoBombaBO As New List(Of Valor.AutomacaoBombaBO)
            AutomacaoBombaBO = AutomacaoBombaBP.Consultar(0, Contexto.CdPessoaUsuaria)

            ' Credentials are validated only in mode 3. In other modes CdFuncionario is stored as
            ' received.
            If Contexto.ParametroTerminalTEFBO.NoModoIdentificarFrentista = 3 Then
                If CdFuncionario = String.Empty Then
                    MensagemRetorno = "*  Obrigatorio Usuario"
                    Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemRetorno})
                ElseIf CdFuncionario = 0 Then
                    MensagemRetorno = "*  Obrigatorio Usuario"
                    Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemRetorno})
                ElseIf Login = String.Empty Then
                    MensagemRetorno = "*  Obrigatorio Login"
                    Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemRetorno})
                ElseIf Not VerificarSenha(CdFuncionario, Login) Then
                    MensagemRetorno = "Login ou Usuario invalido para Funcionario de codigo : " & CdFuncionario
                    Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemRetorno})
                End If
            End If
            ' Updates the terminal's record with the employee code; the stage value 3 is passed as
            ' a literal and not through the enumerator.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, 3, "", "", "", CdFuncionario, 0, 0, 0, "", 0, 0)
            Return View()

        Catch ex As Exception
            If Contexto.CdPessoaUsuaria <> 0 AndAlso Me._ParametroTerminalTEFBO IsNot Nothing Then
                Comum.LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                Comum.LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try
    End Function

    ''' <summary>
    ''' Third step. The credentials are always checked here, whatever NoModoIdentificarFrentista is
    ''' set to.
    ''' </summary>
    <System.Web.Http.HttpPostAttribute>
    Function bico(ByVal CdFuncionario As String, ByVal Login As String, ByVal TERMINAL As String) As ActionResult
        Try
            ' The model is filled before validation, but it reaches the view only after every
            ' check passes.
            Dim Abastecimento As New Model.Abastecimento()
            If CdFuncionario <> String.Empty Then
                Abastecimento.CdFuncionario = CdFuncionario
            End If
            Abastecimento.Terminal = TERMINAL
            ' The checks run in order: empty code, zero code, empty login, then VerificarSenha.
            ' Each failure redirects with its own message, and only the first check passes
            ' TERMINAL to mensagem.
            If CdFuncionario = String.Empty Then
                Dim MensagemRetorno As String = "*  Obrigatorio Usuario"
                Return RedirectToAction("mensagem", New With {.TERMINAL = TERMINAL, .DsMensagem = MensagemRetorno})
            ElseIf CdFuncionario = 0 Then
                Dim MensagemRetorno As String = "*  Obrigatorio Usuario"
                Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemRetorno})
            ElseIf Login = String.Empty Then
                Dim MensagemRetorno As String = "*  Obrigatorio Login"
                Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemRetorno})
            ElseIf Not VerificarSenha(CdFuncionario, Login) Then
                Dim MensagemRetorno As String = "Login ou Usuario invalido para Funcionario de codigo : " & CdFuncionario
                Return RedirectToAction("mensagem", New With {.DsMensagem = MensagemRetorno})
            End If

            ' Records the bico stage for this terminal. It uses Contexto.CdPessoaUsuaria as
            ' already set, because this action does not call ObterConexao.
            IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, Enumerador.NoAndamentoPosSitef.Bico, "", "", "", CdFuncionario, 0, 0, 0, "", 0, 0)
            Return View(Abastecimento)
        Catch ex As Exception
            ' Same two-folder error logging as the other actions, then a redirect to mensagem with
            ' accents removed.
            If Contexto.CdPessoaUsuaria <> 0 AndAlso Me._ParametroTerminalTEFBO IsNot Nothing Then
                Comum.LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                Comum.LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            Return RedirectToAction("mensagem", New With {.DsMensagem = Texto.RemoveAcentos(ex.Message)})
        End Try
    End Function

End Class
