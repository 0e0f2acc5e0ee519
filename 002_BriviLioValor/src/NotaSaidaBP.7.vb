' Runs batch operations over outgoing invoice notes: querying their status at SEFAZ, voiding
' number ranges (inutilizar), marking notes as denied in the database, cancelling, and sending
' notes that were issued offline. Each public method opens the shared BDados connection once,
' loops over the supplied notes with one NotaSaidaBO that is cleared and reloaded for each note,
' and closes the connection in a Finally block. Progress is reported through the Andamento event
' as a 1-based position and the total count, and ProcessandoNotaDeSaida is raised around each
' step. There is a one-second pause after each note, so a list of N notes takes at least N
' seconds.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Funcoes
Imports BriviLio.Valor.Comum.Mensagens
Imports BriviLio.Valor.Comum.Parametro
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Log
Imports BriviLio.ValorCTe
Imports BriviLio.ValorCTe.wcfNFeDistribuicao
Imports BriviLio.ValorNFe
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.DFe.ArquivoDFe
Imports DFe.Classes.Flags

Partial Public Class NotaSaidaBP

#Region "Consultar Situação das Notas para saber se elas ja existe na SEFAZ"
    ''' <summary>
    ''' Each item must be a NotaFiscalVO, or the CType calls throw InvalidCastException. _Retorno is
    ''' overwritten for every note, so only the last note's result is returned; an empty list
    ''' returns String.Empty.
    ''' </summary>
    Public Function ConsultarStatusDaNFNoSefaz(ByVal NoNotaList As ArrayList) As String

        Dim _NotaSaidaBO As New NotaSaidaBO(BDados)
        Dim _Retorno As String = String.Empty
        Try
            BDados.AbrirConexao()
            Dim i As Integer
            For Each _item In NoNotaList
                i += 1
                RaiseEvent Andamento(i, NoNotaList.Count)
                With _NotaSaidaBO
                    ' Limpar runs before the keys are set, so values loaded for the previous note
                    ' do not leak into this note's _consultar.
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(_item, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(_item, NotaFiscalVO).NoNota
                    ._consultar()
                    RaiseEvent ProcessandoNotaDeSaida()
                    ' The SEFAZ query needs the access key that _consultar loads; a note without a
                    ' key is never sent and gets a result in the same "code*text" form, with code
                    ' 0.
                    If .DsChaveNfe <> String.Empty Then
                        _Retorno = ._verificarStatusDaNFNoSefaz(.DsChaveNfe)
                    Else
                        _Retorno = "0*Não existe chave para essa nota"
                    End If
                End With
                ' This wait happens inside the loop, after each note, and the connection stays
                ' open for the whole run.
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeSaida()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return _Retorno
    End Function
#End Region

#Region "Inutilizar Notas no Sefaz"

    ''' <summary>
    ''' Faz o Inutilizar Nfe
    ''' </summary>
    Public Function InutilizarNfe(ByVal NoNotaList As ArrayList) As Boolean
        ' One NotaSaidaBO is reused for every note; the caller's NotaFiscalVO items only provide
        ' CdTipoNF and NoNota.
        Dim _NotaSaidaBO As New NotaSaidaBO(BDados)
        ' Starts as Nothing, so the first justification prompt is blank; after that it holds the
        ' last text typed, which becomes the default for the next note.
        Dim _Justificativa As String = Nothing

        ' Becomes False if any note's _inutilizarSefaz returns False, but the loop still goes on
        ' to the remaining notes. Example: with three notes where only the second fails, the
        ' result is False.
        Dim _Retorno As Boolean = True
        Dim _RetornoItem As Boolean = True

        Dim _DsJustificativaTEF As String = String.Empty
        Dim _ExisteRecebimentoTEF As Boolean = False

        Try
            BDados.AbrirConexao()
            Dim i As Integer
            For Each _Item In NoNotaList
                i += 1
                RaiseEvent Andamento(i, NoNotaList.Count)
                ' Only notes with CdTipoNF 104 go through the TEF, cashback, fidelity-discount and
                ' sangria checks; any failed check throws, and the whole batch stops at that note.
                If CType(_Item, NotaFiscalVO).CdTipoNF = 104 Then

                    Dim _ListTransacao As New List(Of TransacaoTEFBO)

                    _ListTransacao = _TransacaoTEFBP._OberRecebimentoTEFSeExistir(Contexto.CdPessoaUsuaria, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota)

                    If _ListTransacao.Count > 0 Then

                        ' If TEF transactions exist, a non-zero parameter lets the process
                        ' continue after the user confirms; zero blocks it.
                        If _ParametroRecebimentoTEFBP._verificarSeExistePreAbastecimento(Contexto.CdPessoaUsuaria) <> 0 Then
                            _ExisteRecebimentoTEF = True
                            _DsJustificativaTEF = InputBox("Existe recebimento TEF e o mesmo vai ficar como pré recebimento", "Digite a palavra 'ENTENDI'", "Digite a palavra 'ENTENDI'")
                            ' InputBox returns an empty string when the dialog is cancelled, so
                            ' this loop repeats until the trimmed text equals ENTENDI in any
                            ' letter case. It cannot be skipped.
                            While _DsJustificativaTEF.Trim.ToUpper <> "ENTENDI"
                                _DsJustificativaTEF = InputBox("Existe recebimento TEF e o mesmo vai ficar como pré recebimento", "Digite a palavra 'ENTENDI'", "Digite a palavra 'ENTENDI'")
                            End While
                        Else
                            Throw New Exception("Não é permitido cancelar quando já tem um recebimento TEF")
                        End If

                    End If

                    Dim _ResgateFidelidadeAdministradora As New List(Of ResgateFidelidadeAdministradoraBO)

                    ' The ninth argument here is 3, while CancelarSefaz passes 0 in that position.
                    _ResgateFidelidadeAdministradora = _ResgateFidelidadeAdministradoraBP._Consultar(0, Contexto.CdPessoaUsuaria, 2, 0, String.Empty, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota, 0, 3, String.Empty, String.Empty, Nothing, Nothing)

                    For Each _ResgateFidelidade As ResgateFidelidadeAdministradoraBO In _ResgateFidelidadeAdministradora
                        ' A redemption with NoAndamento 3 or 5 blocks the operation for this note
                        ' and for every later note in the list.
                        If (_ResgateFidelidade.NoAndamento = 3 OrElse _ResgateFidelidade.NoAndamento = 5) Then
                            Throw New Exception("Não é permitido inutilizar quando já tem um recebimento em Cashback beblue")
                        End If
                    Next

                    Dim _ListDescontoFidelidade As New List(Of DescontoFidelidadeAdministradoraBO)

                    _ListDescontoFidelidade = _DescontoFidelidadeAdministradoraBP._Consultar(0, Contexto.CdPessoaUsuaria, 3, String.Empty, String.Empty, Nothing, 0, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota, 0, Nothing, Nothing)

                    For Each _DescontoFidelidade As DescontoFidelidadeAdministradoraBO In _ListDescontoFidelidade
                        If (_DescontoFidelidade.NoStatus = 3 OrElse _DescontoFidelidade.NoStatus = 5) Then
                            Throw New Exception("Não é permitido inutilizar quando já tem um desconto em 'Desconto Fidelidade administradora'")
                        End If
                    Next

                    ' Any count above zero of sangria records tied to the note's receipt blocks
                    ' the operation.
                    If _RecebimentoBP._verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(Contexto.CdPessoaUsuaria, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota) > 0 Then
                        Throw New Exception("Já houve uma Sangria para Recebimento para Nota :" & CType(_Item, NotaFiscalVO).NoNota.ToString)
                    End If

                End If
                With _NotaSaidaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(_Item, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(_Item, NotaFiscalVO).NoNota
                    ._consultar()
                    If .CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                        ' For NFCe notes, the till status from _obterSituacaoDoCaixaDaNotaSaida
                        ' must be exactly 1, or an exception naming the note's CdCaixa is thrown.
                        If Not _obterSituacaoDoCaixaDaNotaSaida(.CdPessoaUsuaria, .CdTipoNF, .NoNota) = 1 Then
                            Throw New Exception("Não é permitido inutilizar a nota com a situação do caixa diferente de aberto código caixa : " & .CdCaixa.ToString)
                        End If
                    End If

                    ' The justification is asked for each note separately, and the previous note's
                    ' text is offered as the default so it can be reused.
                    .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nota : " & .NoNota, "Digite a Justificativa", _Justificativa)
                    _Justificativa = .DsJustificativa
                    ' Cancelling or clearing the dialog returns False at once; notes processed
                    ' earlier in this call are not undone, and the Finally block still closes the
                    ' connection.
                    If .DsJustificativa.Length = 0 Then
                        Return False
                    End If


                    While .DsJustificativa.Length < 15
                        RaiseEvent ProcessandoNotaDeSaida()
                        MsgBox("A justificativa tem que ter no minimo 15 caracteres", MsgBoxStyle.Information, "Aviso")
                        ' Only the current note is prompted again; notes already handled in
                        ' this call are kept as they are.
                        .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nota : " & .NoNota, "Digite a Justificativa", _Justificativa)
                        _Justificativa = .DsJustificativa
                        If .DsJustificativa.Length = 0 Then
                            Return False
                        End If
                    End While

                    ' Only a False return changes _Retorno, so a later success cannot turn an
                    ' earlier failure back into True.
                    _RetornoItem = ._inutilizarSefaz()
                    If Not _RetornoItem Then
                        _Retorno = _RetornoItem
                    End If
                End With
                ' These TEF variables are reset at the end of each note, so each note's TEF prompt
                ' starts from a clean state.
                _DsJustificativaTEF = String.Empty
                _ExisteRecebimentoTEF = False

                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeSaida()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return _Retorno
    End Function

    ''' <summary>
    ''' Voids a numeric range in one call instead of iterating notes. Unlike the list overload, it
    ''' does not call Limpar or _consultar, does not prompt, and raises no Andamento events; the
    ''' caller supplies the justification.
    ''' </summary>
    Public Function InutilizarNfe( _
       ByVal CdTipoNF As Integer, _
        ByVal NoSerie As Integer, _
        ByVal NoNotaInicial As Integer, _
        ByVal NoNotaFinal As Integer, _
        ByVal DsJustificativa As String, _
        ByVal IcNotaExisteNoSistema As Boolean) As Boolean


        Dim _NotaSaidaBO As New NotaSaidaBO(BDados)
        Dim _Retorno As Boolean = True
        Dim _RetornoItem As Boolean = True
        Try
            BDados.AbrirConexao()

            With _NotaSaidaBO
                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                .CdTipoNF = CdTipoNF
                .DsJustificativa = DsJustificativa
                ' The range and the IcNotaExisteNoSistema flag are passed straight to
                ' _inutilizarSefaz, which decides the outcome; this method only relays its
                ' Boolean.
                _RetornoItem = ._inutilizarSefaz(CdTipoNF, NoSerie, NoNotaInicial, NoNotaFinal, IcNotaExisteNoSistema)
                If Not _RetornoItem Then
                    _Retorno = _RetornoItem
                End If
            End With

            RaiseEvent ProcessandoNotaDeSaida()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return _Retorno
    End Function

#End Region

#Region "Denegar Notas no Sefaz"

    ''' <summary>
    ''' Faz o Denegar Nfe no Banco
    ''' </summary>
    Public Function DenegarNfeNoBanco(ByVal NoNotaList As ArrayList) As Boolean
        ' Changes the database only and does not call SEFAZ. The result is always True, and
        ' failures come back as exceptions.
        Dim _NotaSaidaBO As New NotaSaidaBO(BDados)
        Dim _Retorno As Boolean = True
        Try
            ' All notes are processed inside one RequiresNew scope opened before the connection.
            ' If any note throws, Complete is never reached and the scope is disposed without
            ' committing the work enlisted in it.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                Dim i As Integer
                For Each _Item In NoNotaList
                    i += 1
                    RaiseEvent Andamento(i, NoNotaList.Count)
                    RaiseEvent ProcessandoNotaDeSaida()
                    With _NotaSaidaBO
                        .Limpar()
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdTipoNF = CType(_Item, NotaFiscalVO).CdTipoNF
                        .NoNota = CType(_Item, NotaFiscalVO).NoNota
                        ._consultar()
                        ' The Denegada status and the cleared CdContaAReceber are set in memory
                        ' first and are only saved by _alterar after the unlink steps below.
                        .NoStatusNFe = Comum.Enumerador.StatusNFE.Denegada
                        .CdContaAReceber = 0
                        ' Faturadas links, cupom fiscal, fuel-dispense/kardex links, the NFCe
                        ' receipt and the Beblue cashback are each detached, in this order, using
                        ' the keys loaded by _consultar.
                        ._desvincularNotaFaturadas(.CdPessoa, .CdTipoNF, .NoNota)
                        ._desvincularCupomFiscal(.NoNota)
                        ._desvincularAbastecimentoEKardexDoItemNotaSaida(.CdTipoNF, .NoNota)
                        ._excluirRecebimentoDeNFCeCancelada(.CdTipoNF, .NoNota)
                        .ArquivoBeBlue.CancelamentoBeblue(False, .CdTipoNF, .NoNota, String.Empty, 0, 0)
                        ' _alterar runs last, so the saved row reflects the new status and the
                        ' zeroed receivable after the links have been removed.
                        ._alterar()
                    End With
                    ' This pause is inside the transaction scope, so the transaction stays open at
                    ' least one second per note.
                    Threading.Thread.Sleep(1000)
                Next
                ' Complete is only called after every note has succeeded.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return _Retorno
    End Function

#End Region

#Region "Cancelar no Sefaz"

    ''' <summary>
    ''' Faz o Cancelamento Nfe
    ''' </summary>
    Public Function CancelarSefaz(ByVal NoNotaList As ArrayList) As Boolean
        ' Runs the same CdTipoNF 104 pre-checks, till check and justification prompts as the list
        ' InutilizarNfe, then queries SEFAZ to choose between doing nothing, voiding and
        ' cancelling.
        Dim _NotaSaidaBO As New NotaSaidaBO(BDados)
        Dim _Justificativa As String = Nothing

        Dim _Retorno As Boolean = True
        Dim _RetornoItem As Boolean = True
        Dim _resultadoInutilizar As String

        Dim _DsJustificativaTEF As String = String.Empty
        Dim _ExisteRecebimentoTEF As Boolean = False

        Try
            BDados.AbrirConexao()
            Dim i As Integer
            For Each _Item In NoNotaList
                i += 1
                RaiseEvent Andamento(i, NoNotaList.Count)
                If CType(_Item, NotaFiscalVO).CdTipoNF = 104 Then

                    Dim _ListTransacao As New List(Of TransacaoTEFBO)

                    _ListTransacao = _TransacaoTEFBP._OberRecebimentoTEFSeExistir(Contexto.CdPessoaUsuaria, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota)

                    If _ListTransacao.Count > 0 Then

                        If _ParametroRecebimentoTEFBP._verificarSeExistePreAbastecimento(Contexto.CdPessoaUsuaria) <> 0 Then
                            _ExisteRecebimentoTEF = True
                            _DsJustificativaTEF = InputBox("Existe recebimento TEF e o mesmo vai ficar como pré recebimento", "Digite a palavra 'ENTENDI'", "Digite a palavra 'ENTENDI'")
                            While _DsJustificativaTEF.Trim.ToUpper <> "ENTENDI"
                                _DsJustificativaTEF = InputBox("Existe recebimento TEF e o mesmo vai ficar como pré recebimento", "Digite a palavra 'ENTENDI'", "Digite a palavra 'ENTENDI'")
                            End While
                        Else
                            Throw New Exception("Não é permitido cancelar quando já tem um recebimento TEF")
                        End If

                    End If

                    Dim _ResgateFidelidadeAdministradora As New List(Of ResgateFidelidadeAdministradoraBO)

                    ' Same redemption query as in InutilizarNfe, except that the ninth argument is
                    ' 0 instead of 3.
                    _ResgateFidelidadeAdministradora = _ResgateFidelidadeAdministradoraBP._Consultar(0, Contexto.CdPessoaUsuaria, 2, 0, String.Empty, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota, 0, 0, String.Empty, String.Empty, Nothing, Nothing)

                    For Each _ResgateFidelidade As ResgateFidelidadeAdministradoraBO In _ResgateFidelidadeAdministradora
                        If (_ResgateFidelidade.NoAndamento = 3 OrElse _ResgateFidelidade.NoAndamento = 5) Then
                            Throw New Exception("Não é permitido cancelar quando já tem um recebimento em Cashback beblue")
                        End If
                    Next

                    Dim _ListDescontoFidelidade As New List(Of DescontoFidelidadeAdministradoraBO)

                    _ListDescontoFidelidade = _DescontoFidelidadeAdministradoraBP._Consultar(0, Contexto.CdPessoaUsuaria, 3, String.Empty, String.Empty, Nothing, 0, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota, 0, Nothing, Nothing)

                    For Each _DescontoFidelidade As DescontoFidelidadeAdministradoraBO In _ListDescontoFidelidade
                        If (_DescontoFidelidade.NoStatus = 3 OrElse _DescontoFidelidade.NoStatus = 5) Then
                            Throw New Exception("Não é permitido cancelar quando já tem um desconto em Desconto Fidelidade administradora")
                        End If
                    Next

                    If _RecebimentoBP._verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(Contexto.CdPessoaUsuaria, CType(_Item, NotaFiscalVO).CdTipoNF, CType(_Item, NotaFiscalVO).NoNota) > 0 Then
                        Throw New Exception("Já houve uma Sangria para Recebimento para Nota :" & CType(_Item, NotaFiscalVO).NoNota.ToString)
                    End If

                End If
                With _NotaSaidaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(_Item, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(_Item, NotaFiscalVO).NoNota
                    ._consultar()
                    If .CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                        If Not _obterSituacaoDoCaixaDaNotaSaida(.CdPessoaUsuaria, .CdTipoNF, .NoNota) = 1 Then
                            Throw New Exception("Não é permitido inutilizar a nota com a situação do caixa diferente de aberto código caixa : " & .CdCaixa.ToString)
                        End If
                    End If

                    ' The justification is collected before the SEFAZ status is known, so the user
                    ' is prompted even for notes that this loop later leaves untouched.
                    .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nota : " & .NoNota, "Digite a Justificativa", _Justificativa)
                    _Justificativa = .DsJustificativa
                    If .DsJustificativa.Length = 0 Then
                        Return False
                    End If

                    While .DsJustificativa.Length < 15
                        MsgBox("A justificativa tem que ter no minimo 15 caracteres", MsgBoxStyle.Information, "Aviso")
                        ' Only the current note is prompted again; notes already handled in
                        ' this call are kept as they are.
                        .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nota : " & .NoNota, "Digite a Justificativa", _Justificativa)
                        _Justificativa = .DsJustificativa
                        If .DsJustificativa.Length = 0 Then
                            Return False
                        End If
                    End While

                    RaiseEvent ProcessandoNotaDeSaida()
                    ' The status text has the form "code*message", as the "0*..." result in
                    ' ConsultarStatusDaNFNoSefaz shows.
                    _resultadoInutilizar = ._verificarStatusDaNFNoSefaz(.DsChaveNfe)

                    ' Only the first element after splitting on '*' is used; if it is not numeric,
                    ' Integer.Parse throws and the batch stops.
                    Dim resultadoSplited As String() = _resultadoInutilizar.Split("*"c)

                    ' For codes 205 and 206 nothing is sent for this note, and _RetornoItem keeps
                    ' its earlier value.
                    If Integer.Parse(resultadoSplited(0)) = 205 Then
                    ElseIf Integer.Parse(resultadoSplited(0)) = 206 Then
                    ElseIf Integer.Parse(resultadoSplited(0)) = 217 Then

                        ' Fazer o inutilizar para a 'Nota\cupom Fiscal não existe no Sefaz
                        .DsJustificativa = "Nota feita de indevidamente pelo usuario"
                        ' The user's justification is replaced with a fixed text before voiding,
                        ' so what was typed for this note is discarded.
                        _RetornoItem = ._inutilizarSefaz()
                    Else
                        ' Every code other than 205, 206 and 217 leads to a regular cancellation
                        ' with the user's justification.
                        _RetornoItem = ._cancelarSefaz()
                    End If

                    If Not _RetornoItem Then
                        _Retorno = _RetornoItem
                    End If
                End With
                _DsJustificativaTEF = String.Empty
                _ExisteRecebimentoTEF = False

                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeSaida()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return _Retorno
    End Function

#End Region

#Region "Fazer envio de notas Off Line"


    ''' <summary>
    ''' Sends offline-issued NFCe notes to SEFAZ. Each note runs in its own Try, so one note's error
    ''' is logged and the loop moves on; only a False return from a send makes the result False.
    ''' </summary>
    Public Function EnviarParaSefazNotaOffLine(ByVal ListNotaSaidaBO As List(Of NotaSaidaBO)) As Boolean
        Dim _Retorno As Boolean = True
        Dim _Sefaz As Boolean = True
        Dim _HoraDeEnvio As DateTime = Nothing
        Dim i As Integer

        ' The value is in seconds and is read before the connection is opened. A stored 0 falls
        ' back to 50.
        Dim _TempoParaEntrarOffLine As Integer = _ComputadorBP.ObterTempoParaEntrarOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
        If _TempoParaEntrarOffLine = 0 Then
            _TempoParaEntrarOffLine = 50
        End If

        Try
            BDados.AbrirConexao()

            ' If this computer is not set for sending at this moment, no notes are processed and
            ' True is returned.
            If _ComputadorBP.VerificarSeComputadorVaiFazerNotaOnLineOuOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"), Now) Then

                For Each ItemNotaSaidaBO As NotaSaidaBO In ListNotaSaidaBO
                    Try
                        i += 1
                        RaiseEvent Andamento(i, ListNotaSaidaBO.Count)
                        RaiseEvent ProcessandoNotaDeSaida()

                        With ItemNotaSaidaBO
                            ' Notes of any other CdTipoNF are skipped without being logged.
                            If .CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then

                                ' A match throws, but the per-note Catch only logs it, so every
                                ' NFCe note in the list is skipped one after another.
                                If Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.10,1500" OrElse Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.11,1500" Then
                                    Throw New Exception("Não é permitido enviar NFCe pelo Banco Hospedado")
                                End If

                                ' Without an internet connection the note is skipped, and the
                                ' elapsed-time check below is also not reached.
                                If Computador.ExisteConexaoInternet Then
                                    If .DsChaveNfe <> Nothing Then
                                        ' For a note that already has a key, SEFAZ is queried
                                        ' first. Only code 217 leads to a send; 205, 206 and any
                                        ' other code leave the note as it is.
                                        Dim resultado As String = ._verificarStatusDaNFNoSefaz(ItemNotaSaidaBO.DsChaveNfe)
                                        Dim resultado2() As String = resultado.Split("*"c)
                                        If Integer.Parse(resultado2(0)) = 205 Then
                                        ElseIf Integer.Parse(resultado2(0)) = 206 Then
                                        ElseIf Integer.Parse(resultado2(0)) = 217 Then
                                            ' Reads the single character at index 34 of the key. A
                                            ' key shorter than 35 characters throws
                                            ' ArgumentOutOfRangeException, which the per-note
                                            ' Catch logs.
                                            If ItemNotaSaidaBO.DsChaveNfe.Substring(34, 1) = "9" Then
                                                _HoraDeEnvio = Now
                                                ' _HoraDeEnvio is refreshed on every send, so the
                                                ' time limit is measured from the most recent send
                                                ' and not from the start of the batch.
                                                _Sefaz = ._enviarParaSefazOffLine(.DsChaveNfe, .NoStatusNFe)
                                            Else
                                                ' When the stored rejection reason contains "704",
                                                ' the note is saved as offline again instead of
                                                ' being sent.
                                                If ItemNotaSaidaBO.DsMotivoRejeicao <> String.Empty AndAlso ItemNotaSaidaBO.DsMotivoRejeicao.IndexOf("704") > -1 Then
                                                    ._salvarNFCeOffLine()
                                                Else
                                                    _HoraDeEnvio = Now
                                                    _Sefaz = ._enviarParaSefaz(False)
                                                End If
                                            End If
                                        End If
                                    Else
                                        If ItemNotaSaidaBO.DsMotivoRejeicao <> String.Empty AndAlso ItemNotaSaidaBO.DsMotivoRejeicao.IndexOf("704") > -1 Then
                                            ._salvarNFCeOffLine()
                                        Else
                                            _HoraDeEnvio = Now
                                            _Sefaz = ._enviarParaSefaz(False)
                                        End If
                                    End If
                                    ' _Sefaz keeps its last value across notes, so once a send
                                    ' returns False, _Retorno stays False.
                                    If Not _Sefaz Then _Retorno = _Sefaz
                                    ' _HoraDeEnvio starts as DateTime.MinValue and is set only
                                    ' when a send is attempted. If no send has happened yet in
                                    ' this call, the time check is skipped.
                                    If _HoraDeEnvio <> DateTime.MinValue AndAlso DateDiff(DateInterval.Second, _HoraDeEnvio, Now) > _TempoParaEntrarOffLine Then
                                        ' Example: with the limit at 50 and the last send at
                                        ' 10:00:00, a check at 10:00:51 gives 51 > 50 and stops
                                        ' the batch; the remaining notes are left for a later run,
                                        ' and the one-second pause is skipped.
                                        Exit For
                                    End If
                                End If
                            End If
                        End With
                        Threading.Thread.Sleep(1000)
                    Catch ex As Exception
                        ' Logging replaces rethrowing here, so per-note failures never reach the
                        ' caller and do not change the Boolean result.
                        LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
                    End Try
                Next

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return _Retorno
    End Function

#End Region

End Class
