' Implements saving, creating, inserting, updating and deleting outgoing notes, plus batch
' transmission of notes to the Sefaz service. Each write operation opens BDados and binds the
' NotaSaidaBO objects to it with DefinirBDados. It then runs their private persistence method
' inside a new TransactionScope, which commits only when every step finishes. Where there is a
' permission check, it runs on a separate opening of the connection before the scope starts.
' Factory functions build collaborating BP objects that share the same BDados and usuarioVO.
' EnviarParaSefaz walks a list of note keys, validates each NFC-e, picks online or offline
' transmission for this computer, and switches the computer to offline emission on recognized
' connection failures.
Option Strict Off

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions
Imports System.Security.Cryptography.X509Certificates
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Imports System.ServiceModel
Imports DFe.Classes.Flags.Versao
Imports DFe.Classes.Entidades
Imports DFe.Classes.Assinatura
Imports DFe.Utils

Partial Public Class NotaSaidaBP

    ''' <summary>
    ''' Saves a batch in one transaction. The connection is opened for the permission check, closed,
    ''' then reopened inside the scope so the saves run while the transaction is active. If any
    ''' item's _salvar throws, Complete is never reached and disposing the scope rolls back every
    ''' item already saved in the loop. An empty list, or one with no changed items, completes an
    ''' empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NotaSaidaBO As List(Of NotaSaidaBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Agora tem que sempre ser iniciada a transacao antes
            'da verificacao se foi atualizado para poder controlar
            'quantos itens ja foram modificados

            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each NotaSaidaBOItem As NotaSaidaBO In NotaSaidaBO

                    ' Items whose FoiAtualizado is False are skipped, so for [A changed, B
                    ' unchanged] only A reaches _salvar.
                    If Not NotaSaidaBOItem.FoiAtualizado Then
                        Continue For
                    End If

                    ' Each item is bound to this BP's BDados before _salvar so its database work
                    ' goes through the connection opened inside the scope.
                    NotaSaidaBOItem.DefinirBDados(BDados)

                    NotaSaidaBOItem._salvar()
                Next

                transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every exit path, including the permission failure thrown before the scope
            ' exists.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the batch save, with the same permission check and transaction pattern.
    ''' FoiAtualizado is not consulted, so the object is saved whether or not it changed.
    ''' </summary>
    Public Sub Salvar(ByRef NotaSaidaBO As NotaSaidaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                NotaSaidaBO.DefinirBDados(BDados)
                NotaSaidaBO._salvar()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns a fresh NotaSaidaBO built with BDados. The
    ''' connection is closed in Finally before the caller gets the object, so later operations on it
    ''' must open it again, as Salvar and Incluir do.
    ''' </summary>
    Public Function Novo() As NotaSaidaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Novo = New NotaSaidaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the note and, in the same transaction, recomputes its totals, tax information and
    ''' PIS/COFINS CST and nature. No permission check runs here. The number returned by _incluir
    ''' becomes both the function result and the NoNota passed to the three follow-up routines; if
    ''' any of them throws, the insert is rolled back with them.
    ''' </summary>
    Public Function Incluir(ByRef NotaSaida As NotaSaidaBO) As Integer
        Try
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                NotaSaida.DefinirBDados(BDados)

                ' Assigning to Incluir sets the return value early, so the next three calls read
                ' the new note number through the function name.
                Incluir = NotaSaida._incluir()

                _totalizarNotaSaida(BDados, Contexto.CdPessoaUsuaria, NotaSaida.CdTipoNF, Incluir)

                _atualizarInformacaoImpostosNotaSaida(BDados, Contexto.CdPessoaUsuaria, NotaSaida.CdTipoNF, Incluir)

                _atualizarCstENaturezaPisCofins(BDados, Contexto.CdPessoaUsuaria, NotaSaida.CdTipoNF, Incluir)

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates the note, then reruns the same totalizing, tax and PIS/COFINS routines as Incluir,
    ''' keyed by the note's existing NoNota, all inside one RequiresNew transaction. No permission
    ''' check runs here either.
    ''' </summary>
    Public Sub Alterar(ByRef NotaSaida As NotaSaidaBO)
        Try
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                NotaSaida.DefinirBDados(BDados)

                ' _ajustar runs only for notes being edited at the till, and always before
                ' _alterar, so the adjusted values are the ones written.
                If NotaSaida.IcEstaSendoEditadoNoCaixa Then

                    _ajustar(NotaSaida)

                End If

                NotaSaida._alterar()

                _totalizarNotaSaida(BDados, Contexto.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)

                _atualizarInformacaoImpostosNotaSaida(BDados, Contexto.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)

                _atualizarCstENaturezaPisCofins(BDados, Contexto.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one transaction after the "Excluir" permission check;
    ''' unlike the batch save, there is no FoiAtualizado filter. A failure on any item rolls back
    ''' the deletions already made.
    ''' </summary>
    Public Sub Excluir(ByRef NotaSaidaBO As List(Of NotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each NotaSaidaBOItem As NotaSaidaBO In NotaSaidaBO
                    NotaSaidaBOItem.DefinirBDados(BDados)

                    NotaSaidaBOItem._excluir()
                Next

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission check and transaction pattern as the batch form.
    ''' </summary>
    Public Sub Excluir(ByRef NotaSaidaBO As NotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                NotaSaidaBO.DefinirBDados(BDados)

                NotaSaidaBO._excluir()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Raised by EnviarParaSefaz once per note with the 1-based position and the list size, for
    ''' example (3, 10) while the third of ten notes is processed.
    ''' </summary>
    Public Event Andamento As AndamentoEventHandler
    ''' <summary>
    ''' Raised with no arguments right after Andamento for each note.
    ''' </summary>
    Public Event ProcessandoNotaDeSaida As ProcessandoNotaDeSaidaEventHandler
    Public Event IcProcessando As IcProcessandoEventHandler

    ''' <summary>
    ''' Each of these factory functions builds a new BP instance sharing this object's BDados and
    ''' usuarioVO, so work done through it uses the same connection and user. Every call makes a
    ''' separate instance, as the repeated _ComputadorBP calls in EnviarParaSefaz do.
    ''' </summary>
    Public Function _CupomFiscalBP() As CupomFiscalBP
        Return New CupomFiscalBP(BDados, usuarioVO)
    End Function

    Public Function _AbastecimentoBP() As AbastecimentoBP
        Return New AbastecimentoBP(BDados, usuarioVO)
    End Function

    Public Function _VeiculoBP() As VeiculoBP
        Return New VeiculoBP(BDados, usuarioVO)
    End Function

    Public Function _ItemNotaSaidaBP() As ItemNotaSaidaBP
        Return New ItemNotaSaidaBP(BDados, usuarioVO)
    End Function

    Public Function _ComputadorBP() As ComputadorBP
        Return New ComputadorBP(BDados, usuarioVO)
    End Function

    Public Function _tipoRecebimentoBP() As TipoRecebimentoBP
        Return New TipoRecebimentoBP(BDados, usuarioVO)
    End Function

    Public Function _RecebimentoBP() As RecebimentoBP
        Return New RecebimentoBP(BDados, usuarioVO)
    End Function

    Public Function _TransacaoTEFBP() As TransacaoTEFBP
        Return New TransacaoTEFBP(BDados, usuarioVO)
    End Function

    Public Function _LancamentoPontoProgramaFidelidadeBP() As LancamentoPontoProgramaFidelidadeBP
        Return New LancamentoPontoProgramaFidelidadeBP(BDados, usuarioVO)
    End Function

    Public Function _ProdutoBP() As ProdutoBP
        Return New ProdutoBP(BDados, usuarioVO)
    End Function

    Public Function _ParametroRecebimentoTEFBP() As ParametroRecebimentoTEFBP
        Return New ParametroRecebimentoTEFBP(BDados, usuarioVO)
    End Function

    Public Function _ResgateFidelidadeAdministradoraBP() As ResgateFidelidadeAdministradoraBP
        Return New ResgateFidelidadeAdministradoraBP(BDados, usuarioVO)
    End Function

    Public Function _DescontoFidelidadeAdministradoraBP() As DescontoFidelidadeAdministradoraBP
        Return New DescontoFidelidadeAdministradoraBP(BDados, usuarioVO)
    End Function

    Public Function _estoqueBP() As EstoqueBP
        Return New EstoqueBP(BDados, usuarioVO)
    End Function

    Public Function _clienteBP() As ClienteBP
        Return New ClienteBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Private factories with the same sharing rule, returning their result through the function
    ''' name.
    ''' </summary>
    Private Function _parametroConciliadoraCartaoBP() As ParametroConciliadoraCartaoBP
        _parametroConciliadoraCartaoBP = New ParametroConciliadoraCartaoBP(BDados, usuarioVO)
    End Function

    Private Function _sincronizacaoBP() As SincronizacaoBP
        _sincronizacaoBP = New SincronizacaoBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Maps an operation name to a permission result. The five listed names return True, and any
    ''' other name throws rather than returning False. Callers must pass these exact strings,
    ''' including "Impremir" as spelled here.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        _acessoPermitido = False
        Dim obUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True

            Case "Incluir"
                _acessoPermitido = True

            Case "Alterar"
                _acessoPermitido = True

            Case "Excluir"
                _acessoPermitido = True

            Case "Impremir"
                _acessoPermitido = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

    End Function

    ''' <summary>
    ''' Sends each listed note to Sefaz and returns False if any send reported failure, True
    ''' otherwise. NoNotaList holds NotaFiscalVO keys, and one NotaSaidaBO is reused for all of
    ''' them. NoNotaSubstituta is set only when a recognized connection failure occurs and
    ''' IdClienteBD is 197. In that case the exception is absorbed, the rest of the list is not
    ''' processed, and the method returns the flag as it stood.
    ''' </summary>
    Public Function EnviarParaSefaz(NoNotaList As ArrayList, ByRef NoNotaSubstituta As Integer) As Boolean
        Dim notasaidabo As New NotaSaidaBO(BDados)
        Dim lIcValidou As Boolean = True
        Dim lBoEnviou As Boolean = True
        Dim dtAgora As DateTime = Nothing
        Dim tempoParaEntrarOffline As Integer

        ' The allowed seconds for one send come from this computer's configuration, identified by
        ' user, machine name and the serial of drive C. A value of 0 falls back to 50 seconds.
        tempoParaEntrarOffline = _ComputadorBP.ObterTempoParaEntrarOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
        If tempoParaEntrarOffline = 0 Then
            tempoParaEntrarOffline = 50
        End If

        Try

            BDados.AbrirConexao()

            Dim i As Integer = 0
            For Each notaSaida As Object In NoNotaList

                i = i + 1

                RaiseEvent Andamento(i, NoNotaList.Count)
                RaiseEvent ProcessandoNotaDeSaida()

                With notasaidabo

                    ' Limpar resets the shared object so fields from the previous note cannot
                    ' carry over before _consultar loads the next one by user, NF type and number.
                    .Limpar()

                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(notaSaida, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(notaSaida, NotaFiscalVO).NoNota

                    ._consultar()

                    'Ajusta o destinatario
                    If notasaidabo.CdPessoa > 0 Then
                        ' When the note's person differs from its recipient, the recipient is
                        ' rewritten with CdPessoa before the note is validated and sent.
                        If notasaidabo.CdPessoa <> notasaidabo.CdDestinatario Then
                            notasaidabo._atualizarDestinatarioComValorQueEstaEmCdPessoa(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.Nonota)
                        End If
                    End If


                    If notasaidabo.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then

                        ' NFC-e transmission is refused when the database instance string equals
                        ' either of these two fixed values.
                        If Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.10,1500" OrElse Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.11,1500" Then
                            Throw New Exception("Não é permitido enviar NFCe pelo Banco Hospedado")
                        End If

                        ' Totals are recomputed first, so the receipt check below compares against
                        ' an up-to-date note total.
                        _totalizarNotaSaida(BDados, Contexto.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                        ' Each of the three checks returns Nothing when the note is consistent and
                        ' a VO describing the mismatch otherwise. Any mismatch aborts the whole
                        ' batch through the Catch below, where it is rethrown because its message
                        ' matches none of the handled cases.
                        Dim notaSaidaProduto As NotaSaidaProdutoVO = _VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.Nonota)

                        If Not notaSaidaProduto Is Nothing Then
                            Throw New Exception(" O item : " & notaSaidaProduto.NoItem & " da nota : " & notaSaidaProduto.NoNota & " está com o produto de código : " & notaSaidaProduto.CdProduto & " e o mesmo é usado no abastecimento é o campo CdAbastecimento está NULL")
                        End If

                        Dim notaSaidaRecebimento As NotaSaidaRecebimentoVO = _verificaSeValorDoRecebimentoComValorDaNotaFiscal(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.Nonota)

                        If Not notaSaidaRecebimento Is Nothing Then
                            Throw New Exception("A Nota : " & notasaidabo.Nonota & " esta com valor total de : " & notaSaidaRecebimento.VlTotalLiquidoDaNota & " e valor total do recebimento é : " & notaSaidaRecebimento.VlTotalDoRecebimento & " os mesmo estão diferentes.")
                        End If

                        notaSaidaRecebimento = _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.Nonota)

                        If Not notaSaidaRecebimento Is Nothing Then
                            Throw New Exception("O caixa da  nota : " & notasaidabo.Nonota & " , caixa : " & notaSaidaRecebimento.CdCaixaNotaSaida & " e o caixa do recebimento é : " & notaSaidaRecebimento.CdCaixaRecebimento & " os mesmo estão diferentes.")
                        End If

                        ' True means this computer currently emits online for the note's emission
                        ' date. A note with DtLimiteTransmissaoNf set is sent with its existing
                        ' key and status; otherwise it goes through the normal send. When the
                        ' computer is offline, the NFC-e is only stored through
                        ' _salvarNFCeOffLine.
                        If _ComputadorBP.VerificarSeComputadorVaiFazerNotaOnLineOuOffLine(notasaidabo.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"), notasaidabo.DtEmissao) Then

                            If notasaidabo.DtLimiteTransmissaoNf <> Date.MinValue Then
                                ' dtAgora marks the start of a send, so the elapsed time can be
                                ' checked after the note.
                                dtAgora = Now

                                lBoEnviou = notasaidabo._enviarParaSefazOffLine(notasaidabo.DsChaveNfe, notasaidabo.NoStatusNFe)

                            Else
                                dtAgora = Now

                                lBoEnviou = notasaidabo._enviarParaSefaz(False)

                            End If


                        Else

                            lBoEnviou = notasaidabo._salvarNFCeOffLine()

                        End If

                    Else

                        dtAgora = Now

                        lBoEnviou = notasaidabo._enviarParaSefaz(False)

                    End If

                    ' lIcValidou only ever moves from True to False, so one failed note among ten
                    ' makes the call return False while the other nine are still sent.
                    If Not lBoEnviou Then
                        lIcValidou = lBoEnviou
                    End If
                End With


                'verifica se entrou em modo off line
                If DateDiff(DateInterval.Second, dtAgora, Now) > tempoParaEntrarOffline Then
                    ' If a send took longer than the allowed time, for example 62 seconds against
                    ' the default 50, this computer is marked for offline NFC-e emission.
                    _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                End If

                'Para não ficar sobrecarregando o servidor
                System.Threading.Thread.Sleep(1000)
            Next
        Catch ex As Exception

            ' Failures are classified by message text: some by substring, most by exact equality,
            ' covering both Portuguese and English runtime messages. A change in wording or
            ' runtime language sends the error to the final Else, which rethrows without switching
            ' to offline. Every recognized case first marks this computer for offline NFC-e
            ' emission.
            If Not ex.Message.IndexOf("extremidade em escuta") = -1 Then

                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))

                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    ' The note being processed, still held in notasaidabo, is recreated for
                    ' offline emission, and its new number goes back to the caller through
                    ' NoNotaSubstituta. The method then returns normally instead of throwing.
                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            ElseIf ex.Message = "O serviço da Sefaz não esta respondendo 'O sistema vai entrar em contingência'" Then

                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))

                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            ElseIf ex.Message = "Erro de conexão com a internet 'O sistema vai entrar em contingência'" Then

                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))

                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            ElseIf ex.Message = "Unable to connect to the remote server" OrElse ex.Message = "The request failed with HTTP status 503: Service Temporarily Unavailable" OrElse ex.Message = "The operation has timed out" Then

                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            ElseIf ex.Message.IndexOf("Erro de Timeout") <> -1 OrElse Not ex.Message.IndexOf("atingiu o tempo limite") = -1 Then
                ' Matched by substring, so any message containing either phrase counts as a
                ' timeout.
                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            ElseIf ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message = "A conexão subjacente estava fechada: Erro inesperado em um envio." Then

                ' Here the match is on the direct inner exception's message, not the outer one.
                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

                '"System.ServiceModel.Security.SecurityNegotiationException: Foi forçado o cancelamento de uma conexão existente pelo host remoto --->
            ElseIf ex.InnerException IsNot Nothing AndAlso ex.InnerException.GetBaseException.Message = "Foi forçado o cancelamento de uma conexão existente pelo host remoto" Then

                ' GetBaseException walks to the innermost exception, so the match holds however
                ' deeply the connection reset is wrapped.
                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            ElseIf ex.Message IsNot Nothing AndAlso ex.Message = "Nenhum elemento inicial correspondente está aberto." Then

                _ComputadorBP._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                'Apenas para este cliente a nota fiscal é feita em offline.
                If Contexto.IdClienteBD = 197 Then

                    NoNotaSubstituta = RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(notasaidabo.CdPessoaUsuaria, notasaidabo.CdTipoNF, notasaidabo.NoNota)

                Else

                    Throw ex

                End If

            Else

                ' Any other error, including the validation exceptions raised in the loop above,
                ' propagates to the caller and leaves NoNotaSubstituta unchanged.
                Throw ex

            End If

        Finally
            ' Closes the connection whether the batch finished, was absorbed as an offline switch,
            ' or was rethrown.
            BDados.FecharConexao()
        End Try

        Return lIcValidou
    End Function

End Class
