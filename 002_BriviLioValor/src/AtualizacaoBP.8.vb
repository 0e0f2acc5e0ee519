' Copies single records from the server database into the local database, one pending sync entry
' at a time, for eleven account, contract, correction and tax-credit tables. Each method splits
' the entry's DsChave on semicolons into that table's key parts, loads the record through a BP
' bound to ServidorBDados, points the loaded object at LocalBDados and saves it there, then
' deletes the entry on the server. All methods share ServidorBDados, LocalBDados and usuarioVO
' with the rest of the partial class and report errors through the Andamento event. A caught error
' yields False, except a lost connection, which is rethrown to the caller.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador


Partial Public Class AtualizacaoBP

#Region "## _receberDados ##"

    ''' <summary>
    ''' Key layout is "CdConta;NrNivel". For example, DsChave "1.1;2" gives SplitDsChave {"1.1",
    ''' "2"}, and _obter receives "1.1" and "2" as strings, so any conversion to other types happens
    ''' inside _obter.
    ''' </summary>
    Private Function _receberContaContabil(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaContabilBOLocal As ContaContabilBO = Nothing
        Try
            Dim ContaContabilBPServidor As New ContaContabilBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContaContabilBPLocal As New ContaContabilBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContaContabilBOServidor As ContaContabilBO
            ContaContabilBOLocal = New ContaContabilBO(Me.LocalBDados)
            ' The key must have at least as many parts as the indexes read below. With a single
            ' part, SplitDsChave(1) throws IndexOutOfRangeException, which lands in the Catch and
            ' returns False. Parts beyond index 1 are ignored.
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitCdConta_ As String = SplitDsChave(0)
            Dim SplitNrNivel_ As String = SplitDsChave(1)
            ' The lookup goes through the server BP, so the record comes from ServidorBDados and
            ' may be Nothing when the server has no matching row.
            ContaContabilBOServidor = ContaContabilBPServidor._obter(SplitCdConta_, SplitNrNivel_)
            ' This is a reference assignment: the local variable now holds the very object loaded
            ' from the server, and the steps below change that object in place.
            ContaContabilBOLocal = ContaContabilBOServidor
            ' When the server returned Nothing, nothing is written locally, but control still
            ' reaches the deletion and True. A key with no server row therefore still clears its
            ' sync entry.
            If Not (ContaContabilBOLocal Is Nothing) Then
                ' The flag is set on the object before _salvar runs, so the save sees it as part
                ' of this sync pass.
                ContaContabilBOLocal.IcSincronizando = True
                ' The object was loaded through the server BP, so passing LocalBDados here is what
                ' aims the following _salvar at the local database.
                ContaContabilBOLocal.DefinirBDados(Me.LocalBDados)
                ContaContabilBOLocal._salvar()
            End If
            ' Deletion runs only after a successful local save, so a save that throws leaves the
            ' server entry in place. If the deletion itself throws, the local row is already saved
            ' while the method still returns False or rethrows.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The progress event carries the current processed count and total, a table label and
            ' the exception text, using the TempoIndeterminado mode.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaContabil", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            ' The full exception is written to the text log under "Sincronizacao" before deciding
            ' whether to rethrow, so both paths are logged.
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only two message fragments are treated as fatal: a closed-connection message and a
            ' TCP provider message about the remote host cancelling the connection. The match is a
            ' substring test on this exact Portuguese wording, so the same failure reported in
            ' other words falls through to False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                ' Every other error is absorbed here; the caller only sees False, and the details
                ' exist solely in the event and the log.
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is "IdConta;NrNivel", two parts like ContaContabil, but the first part is named
    ''' as an id rather than a code.
    ''' </summary>
    Private Function _receberContaDRE(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaDREBOLocal As ContaDREBO = Nothing
        Try
            Dim ContaDREBPServidor As New ContaDREBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContaDREBPLocal As New ContaDREBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContaDREBOServidor As ContaDREBO
            ContaDREBOLocal = New ContaDREBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdConta_ As String = SplitDsChave(0)
            Dim SplitNrNivel_ As String = SplitDsChave(1)
            ' Both key parts are passed in split order, so swapping the order in DsChave looks up
            ' a different or missing row without raising an error.
            ContaDREBOServidor = ContaDREBPServidor._obter(SplitIdConta_, SplitNrNivel_)
            ContaDREBOLocal = ContaDREBOServidor
            If Not (ContaDREBOLocal Is Nothing) Then
                ContaDREBOLocal.IcSincronizando = True
                ContaDREBOLocal.DefinirBDados(Me.LocalBDados)
                ContaDREBOLocal._salvar()
            End If
            ' Reached both after a save and after a Nothing lookup, so True here does not by
            ' itself mean a row was written.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaDRE", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same two-message test as the other receivers; a rethrow leaves the sync entry on
            ' the server because the deletion above was not reached.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is a single part, IdConta; _obter takes just one argument here.
    ''' </summary>
    Private Function _receberContaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaFidelidadeBOLocal As ContaFidelidadeBO = Nothing
        Try
            Dim ContaFidelidadeBPServidor As New ContaFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContaFidelidadeBPLocal As New ContaFidelidadeBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContaFidelidadeBOServidor As ContaFidelidadeBO
            ContaFidelidadeBOLocal = New ContaFidelidadeBO(Me.LocalBDados)
            ' Only SplitDsChave(0) is read, so a DsChave with extra segments such as "15;x" still
            ' loads id "15". A DsChave of Nothing throws NullReferenceException on Split and
            ' returns False through the Catch.
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdConta_ As String = SplitDsChave(0)
            ContaFidelidadeBOServidor = ContaFidelidadeBPServidor._obter(SplitIdConta_)
            ContaFidelidadeBOLocal = ContaFidelidadeBOServidor
            If Not (ContaFidelidadeBOLocal Is Nothing) Then
                ContaFidelidadeBOLocal.IcSincronizando = True
                ContaFidelidadeBOLocal.DefinirBDados(Me.LocalBDados)
                ContaFidelidadeBOLocal._salvar()
            End If
            ' The entry is removed whether or not a ContaFidelidade row was found on the server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is "IdContaGerencial;IdEmpresa", the account first and the company second.
    ''' </summary>
    Private Function _receberContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaGerencialBOLocal As ContaGerencialBO = Nothing
        Try
            Dim ContaGerencialBPServidor As New ContaGerencialBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContaGerencialBPLocal As New ContaGerencialBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContaGerencialBOServidor As ContaGerencialBO
            ContaGerencialBOLocal = New ContaGerencialBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdContaGerencial_ As String = SplitDsChave(0)
            Dim SplitIdEmpresa_ As String = SplitDsChave(1)
            ' The company id takes part in the lookup, so the same account id under two companies
            ' is fetched as two separate records by two separate entries.
            ContaGerencialBOServidor = ContaGerencialBPServidor._obter(SplitIdContaGerencial_, SplitIdEmpresa_)
            ContaGerencialBOLocal = ContaGerencialBOServidor
            If Not (ContaGerencialBOLocal Is Nothing) Then
                ContaGerencialBOLocal.IcSincronizando = True
                ContaGerencialBOLocal.DefinirBDados(Me.LocalBDados)
                ContaGerencialBOLocal._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A rethrow here propagates out of this method, so the caller receives the exception
            ' instead of a Boolean.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is "IdEmpresa;IdContaPosicaoLiquidez", company first, the reverse of
    ''' ContaGerencial's order.
    ''' </summary>
    Private Function _receberContaPosicaoLiquidez(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaPosicaoLiquidezBOLocal As ContaPosicaoLiquidezBO = Nothing
        Try
            Dim ContaPosicaoLiquidezBPServidor As New ContaPosicaoLiquidezBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContaPosicaoLiquidezBPLocal As New ContaPosicaoLiquidezBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContaPosicaoLiquidezBOServidor As ContaPosicaoLiquidezBO
            ContaPosicaoLiquidezBOLocal = New ContaPosicaoLiquidezBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdEmpresa_ As String = SplitDsChave(0)
            Dim SplitIdContaPosicaoLiquidez_ As String = SplitDsChave(1)
            ' For DsChave "3;40" the call is _obter("3", "40"): company 3, account 40. Writing the
            ' account first would query company 40 instead.
            ContaPosicaoLiquidezBOServidor = ContaPosicaoLiquidezBPServidor._obter(SplitIdEmpresa_, SplitIdContaPosicaoLiquidez_)
            ContaPosicaoLiquidezBOLocal = ContaPosicaoLiquidezBOServidor
            If Not (ContaPosicaoLiquidezBOLocal Is Nothing) Then
                ContaPosicaoLiquidezBOLocal.IcSincronizando = True
                ContaPosicaoLiquidezBOLocal.DefinirBDados(Me.LocalBDados)
                ContaPosicaoLiquidezBOLocal._salvar()
            End If
            ' The deletion uses IdSincronizacao, not DsChave, so it removes exactly this entry
            ' even if another entry carries the same key.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaPosicaoLiquidez", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is "CdContrato;IdEmpresa", the contract code first and then the company.
    ''' </summary>
    Private Function _receberContratoAdministradoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContratoAdministradoraCartaoBOLocal As ContratoAdministradoraCartaoBO = Nothing
        Try
            Dim ContratoAdministradoraCartaoBPServidor As New ContratoAdministradoraCartaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContratoAdministradoraCartaoBPLocal As New ContratoAdministradoraCartaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContratoAdministradoraCartaoBOServidor As ContratoAdministradoraCartaoBO
            ContratoAdministradoraCartaoBOLocal = New ContratoAdministradoraCartaoBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitCdContrato_ As String = SplitDsChave(0)
            Dim SplitIdEmpresa_ As String = SplitDsChave(1)
            ' A missing contract on the server gives Nothing, which skips the local save but still
            ' lets the entry be deleted below.
            ContratoAdministradoraCartaoBOServidor = ContratoAdministradoraCartaoBPServidor._obter(SplitCdContrato_, SplitIdEmpresa_)
            ContratoAdministradoraCartaoBOLocal = ContratoAdministradoraCartaoBOServidor
            If Not (ContratoAdministradoraCartaoBOLocal Is Nothing) Then
                ContratoAdministradoraCartaoBOLocal.IcSincronizando = True
                ContratoAdministradoraCartaoBOLocal.DefinirBDados(Me.LocalBDados)
                ContratoAdministradoraCartaoBOLocal._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContratoAdministradoraCartao", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout has three parts, "NrCPF;IdUsuario;IdEmpresa"; a key with only two parts fails at
    ''' SplitDsChave(2) and returns False.
    ''' </summary>
    Private Function _receberContratoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContratoEDIBOLocal As ContratoEDIBO = Nothing
        Try
            Dim ContratoEDIBPServidor As New ContratoEDIBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ContratoEDIBPLocal As New ContratoEDIBP(Me.LocalBDados, Me.usuarioVO)
            Dim ContratoEDIBOServidor As ContratoEDIBO
            ContratoEDIBOLocal = New ContratoEDIBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitNrCPF_ As String = SplitDsChave(0)
            Dim SplitIdUsuario_ As String = SplitDsChave(1)
            Dim SplitIdEmpresa_ As String = SplitDsChave(2)
            ' All three parts go to _obter in split order, so the server lookup needs the CPF, the
            ' user and the company to match together.
            ContratoEDIBOServidor = ContratoEDIBPServidor._obter(SplitNrCPF_, SplitIdUsuario_, SplitIdEmpresa_)
            ContratoEDIBOLocal = ContratoEDIBOServidor
            If Not (ContratoEDIBOLocal Is Nothing) Then
                ContratoEDIBOLocal.IcSincronizando = True
                ContratoEDIBOLocal.DefinirBDados(Me.LocalBDados)
                ContratoEDIBOLocal._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContratoEDI", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection-loss messages are rethrown after logging, so the error is recorded once
            ' here even when the caller also handles it.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is "IdCte;IdUsuario".
    ''' </summary>
    Private Function _receberCorrecaoCte(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CorrecaoCteBOLocal As CorrecaoCteBO = Nothing
        Try
            ' The BP type is written CorrecaoCTeBP while the BO is CorrecaoCteBO; Visual Basic
            ' identifiers are case-insensitive, so either spelling names the same type.
            Dim CorrecaoCteBPServidor As New CorrecaoCTeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CorrecaoCteBPLocal As New CorrecaoCTeBP(Me.LocalBDados, Me.usuarioVO)
            Dim CorrecaoCteBOServidor As CorrecaoCteBO
            CorrecaoCteBOLocal = New CorrecaoCteBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdCte_ As String = SplitDsChave(0)
            Dim SplitIdUsuario_ As String = SplitDsChave(1)
            ' The second key part is a user id, so corrections are looked up per CT-e and per
            ' user.
            CorrecaoCteBOServidor = CorrecaoCteBPServidor._obter(SplitIdCte_, SplitIdUsuario_)
            CorrecaoCteBOLocal = CorrecaoCteBOServidor
            If Not (CorrecaoCteBOLocal Is Nothing) Then
                CorrecaoCteBOLocal.IcSincronizando = True
                CorrecaoCteBOLocal.DefinirBDados(Me.LocalBDados)
                CorrecaoCteBOLocal._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CorrecaoCte", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout is "IdNotaFiscal;IdUsuario", the same shape as CorrecaoCte but keyed by invoice.
    ''' </summary>
    Private Function _receberCorrecaoNotaFiscal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CorrecaoNotaFiscalBOLocal As CorrecaoNotaFiscalBO = Nothing
        Try
            Dim CorrecaoNotaFiscalBPServidor As New CorrecaoNotaFiscalBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CorrecaoNotaFiscalBPLocal As New CorrecaoNotaFiscalBP(Me.LocalBDados, Me.usuarioVO)
            Dim CorrecaoNotaFiscalBOServidor As CorrecaoNotaFiscalBO
            CorrecaoNotaFiscalBOLocal = New CorrecaoNotaFiscalBO(Me.LocalBDados)
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdNotaFiscal_ As String = SplitDsChave(0)
            Dim SplitIdUsuario_ As String = SplitDsChave(1)
            ' Both parts are passed as strings in split order.
            CorrecaoNotaFiscalBOServidor = CorrecaoNotaFiscalBPServidor._obter(SplitIdNotaFiscal_, SplitIdUsuario_)
            CorrecaoNotaFiscalBOLocal = CorrecaoNotaFiscalBOServidor
            If Not (CorrecaoNotaFiscalBOLocal Is Nothing) Then
                CorrecaoNotaFiscalBOLocal.IcSincronizando = True
                CorrecaoNotaFiscalBOLocal.DefinirBDados(Me.LocalBDados)
                CorrecaoNotaFiscalBOLocal._salvar()
            End If
            ' As in every receiver here, the server entry is cleared only after the local save; a
            ' save exception skips this line.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CorrecaoNotaFiscal", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout has five parts,
    ''' "IdUsuario;IdEmpresa;IdCalculoCofins;CodModeloCreditoCofins;NrCreditoCofins". For DsChave
    ''' "7;2;10;101;1", _obter receives "7", "2", "10", "101", "1" in that order.
    ''' </summary>
    Private Function _receberCreditoCofins(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CreditoCofinsBOLocal As CreditoCofinsBO = Nothing
        Try
            Dim CreditoCofinsBPServidor As New CreditoCofinsBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CreditoCofinsBPLocal As New CreditoCofinsBP(Me.LocalBDados, Me.usuarioVO)
            Dim CreditoCofinsBOServidor As CreditoCofinsBO
            CreditoCofinsBOLocal = New CreditoCofinsBO(Me.LocalBDados)
            ' Any DsChave with fewer than five parts throws at the first missing index and returns
            ' False; the entry is not deleted, because deletion comes later.
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdUsuario_ As String = SplitDsChave(0)
            Dim SplitIdEmpresa_ As String = SplitDsChave(1)
            Dim SplitIdCalculoCofins_ As String = SplitDsChave(2)
            Dim SplitCodModeloCreditoCofins_ As String = SplitDsChave(3)
            Dim SplitNrCreditoCofins_ As String = SplitDsChave(4)
            CreditoCofinsBOServidor = CreditoCofinsBPServidor._obter(SplitIdUsuario_, SplitIdEmpresa_, SplitIdCalculoCofins_, SplitCodModeloCreditoCofins_, SplitNrCreditoCofins_)
            CreditoCofinsBOLocal = CreditoCofinsBOServidor
            If Not (CreditoCofinsBOLocal Is Nothing) Then
                CreditoCofinsBOLocal.IcSincronizando = True
                CreditoCofinsBOLocal.DefinirBDados(Me.LocalBDados)
                CreditoCofinsBOLocal._salvar()
            End If
            ' True after this call means only that the lookup, the optional save and the deletion
            ' all ran without throwing.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CreditoCofins", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Key layout mirrors CreditoCofins with five parts,
    ''' "IdUsuario;IdEmpresa;IdCalculoPis;CodModeloCreditoPIS;NrCreditoPIS", ordered user, company,
    ''' calculation, model code, number.
    ''' </summary>
    Private Function _receberCreditoPIS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CreditoPISBOLocal As CreditoPISBO = Nothing
        Try
            Dim CreditoPISBPServidor As New CreditoPISBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CreditoPISBPLocal As New CreditoPISBP(Me.LocalBDados, Me.usuarioVO)
            Dim CreditoPISBOServidor As CreditoPISBO
            CreditoPISBOLocal = New CreditoPISBO(Me.LocalBDados)
            ' SplitDsChave(4) is the last index read, so a sixth segment would be ignored and a
            ' four-part key ends in the Catch.
            Dim SplitDsChave() As String = SincronizacaoBO.DsChave.Split(Char.Parse(";"))
            Dim SplitIdUsuario_ As String = SplitDsChave(0)
            Dim SplitIdEmpresa_ As String = SplitDsChave(1)
            Dim SplitIdCalculoPis_ As String = SplitDsChave(2)
            Dim SplitCodModeloCreditoPIS_ As String = SplitDsChave(3)
            Dim SplitNrCreditoPIS_ As String = SplitDsChave(4)
            ' The five parts go to _obter in split order; the position of each part, not its
            ' content, decides which key field it fills.
            CreditoPISBOServidor = CreditoPISBPServidor._obter(SplitIdUsuario_, SplitIdEmpresa_, SplitIdCalculoPis_, SplitCodModeloCreditoPIS_, SplitNrCreditoPIS_)
            CreditoPISBOLocal = CreditoPISBOServidor
            If Not (CreditoPISBOLocal Is Nothing) Then
                CreditoPISBOLocal.IcSincronizando = True
                CreditoPISBOLocal.DefinirBDados(Me.LocalBDados)
                CreditoPISBOLocal._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CreditoPIS", ex.Message, Enumerador.AndamentoProcessamento.TempoIndeterminado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same fatal test as the other receivers; a PIS credit whose server read fails on
            ' a closed connection rethrows instead of returning False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                ' False leaves the sync entry on the server unless the exception came from the
                ' deletion call itself, whose behavior on failure is not visible here.
                Return False
            End If
        End Try
    End Function

#End Region

End Class
