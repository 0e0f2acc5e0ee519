' Pushes one pending local change per call from the local database to the server, with one method
' for each item table and for Kardex. Every method follows the same path. It splits the pending
' entry's DsChave on semicolons into that table's key fields, reads the record from LocalBDados
' and points it at the server connection before saving it. It then removes the pending entry from
' the local queue. Failures raise the Andamento event and are logged to the "Sincronizacao" text
' log. Only the two connection-loss messages are rethrown; every other failure comes back as
' False, leaving the pending entry for a later pass.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Partial Public Class AtualizacaoBP

#Region "Eventos"

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Sends one ItemCupomFiscal row. DsChave must hold five semicolon-separated fields in this
    ''' order: abastecimento code, abastecimento date, user code, fuel type and item number. For
    ''' example, "a;b;c;d;e" gives CdAbastecimento "a" through NoItem "e". With fewer than five
    ''' fields the index access throws, and since that message matches neither connection check, the
    ''' method logs it and returns False. QtTotalDeRegistro and QtRegistroProcessado are only used
    ''' for the progress event on failure.
    ''' </summary>
    Private Function _enviarItemCupomFiscal(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            ' Two BP instances share usuarioVO but target different databases: the local one reads
            ' the source row, and the server one supplies the connection that the row is moved to.
            Dim ocLocalItemCupomFiscalBP = New ItemCupomFiscalBP(LocalBDados, usuarioVO)
            Dim ocServidorItemCupomFiscalBP = New ItemCupomFiscalBP(ServidorBDados, usuarioVO)

            Dim ocItemCupomFiscalBO As ItemCupomFiscalBO = Nothing
            Dim ocServidorItemCupomFiscalBO As New ItemCupomFiscalBO(ocServidorItemCupomFiscalBP.BDados)

            ' An empty DsChave yields a single empty element, so the later indexes fail and the
            ' call ends as False rather than sending anything.
            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdAbastecimento As String = vetChave(0)
            Dim DtAbastecimento As String = vetChave(1)
            Dim CdPessoaUsuaria As String = vetChave(2)
            Dim IcTipoCombustivel As String = vetChave(3)
            Dim NoItem As String = vetChave(4)

            ' The local read uses all five key parts; any parsing or lookup error falls into the
            ' catch below.
            ocItemCupomFiscalBO = ocLocalItemCupomFiscalBP._obter(CdAbastecimento, DtAbastecimento, CdPessoaUsuaria, IcTipoCombustivel, NoItem)

            ' When the local row no longer exists, nothing is sent, but the pending entry is still
            ' removed and True returned, so a missing row never blocks the queue.
            If Not ocItemCupomFiscalBO Is Nothing Then
                ' The flag is set before the connection switch and the save, so the save runs with
                ' the object already marked as synchronising.
                ocItemCupomFiscalBO.IcSincronizando = True
                ' After DefinirBDados the same object, still holding the local values, is bound to
                ' the server connection, so the save that follows writes to the server and not
                ' back to the local database.
                ocItemCupomFiscalBO.DefinirBDados(ocServidorItemCupomFiscalBP.BDados)
                ' Only this method passes an argument to _salvar; the other senders here call it
                ' without one.
                ocItemCupomFiscalBO._salvar(False)
            End If
            ' Runs only after a successful save. If _salvar throws, this line is skipped and the
            ' entry stays queued for retry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failing record's position (QtRegistroProcessado of QtTotalDeRegistro)
            ' with the exception text before anything else, so listeners see every failure,
            ' including ones that are rethrown.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemCupomFiscal", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A closed connection or a connection dropped by the remote host is rethrown to the
            ' caller, because later records would fail the same way. Any other error is treated as
            ' specific to this record.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            ' The queue entry is kept, since the deletion above was skipped.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemDespesa row. The key is three fields: despesa code, user code and item number.
    ''' The flow, failure reporting and rethrow rules match the ItemCupomFiscal sender.
    ''' </summary>
    Private Function _enviarItemDespesa(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemDespesaBP = New ItemDespesaBP(LocalBDados, usuarioVO)
            Dim ocServidorItemDespesaBP = New ItemDespesaBP(ServidorBDados, usuarioVO)

            Dim ocItemDespesaBO As ItemDespesaBO = Nothing
            Dim ocServidorItemDespesaBO As New ItemDespesaBO(ocServidorItemDespesaBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdDespesa As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)
            Dim NoItem As String = vetChave(2)

            ' The local read uses the three key parts in the same order as they appear in DsChave.
            ocItemDespesaBO = ocLocalItemDespesaBP._obter(CdDespesa, CdPessoaUsuaria, NoItem)

            If Not ocItemDespesaBO Is Nothing Then
                ocItemDespesaBO.IcSincronizando = True
                ocItemDespesaBO.DefinirBDados(ocServidorItemDespesaBP.BDados)
                ocItemDespesaBO._salvar()
            End If
            ' Reached also when the local row is missing, so the entry is dropped either way once
            ' no exception occurs.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemDespesa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the closed-connection and forced-cancellation texts escape; constraint
            ' violations and other database errors end as False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemEmpenho row. Unlike most senders here, the user code comes first in DsChave,
    ''' followed by empenho code, item type and fuel type. A key written in another order would look
    ''' up the wrong row.
    ''' </summary>
    Private Function _enviarItemEmpenho(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemEmpenhoBP = New ItemEmpenhoBP(LocalBDados, usuarioVO)
            Dim ocServidorItemEmpenhoBP = New ItemEmpenhoBP(ServidorBDados, usuarioVO)

            Dim ocItemEmpenhoBO As ItemEmpenhoBO = Nothing
            Dim ocServidorItemEmpenhoBO As New ItemEmpenhoBO(ocServidorItemEmpenhoBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdPessoaUsuaria As String = vetChave(0)
            Dim CdEmpenho As String = vetChave(1)
            Dim CdTipoItem As String = vetChave(2)
            Dim IcTipoCombustivel As String = vetChave(3)

            ' No item number is used: the four key parts alone identify the local row.
            ocItemEmpenhoBO = ocLocalItemEmpenhoBP._obter(CdPessoaUsuaria, CdEmpenho, CdTipoItem, IcTipoCombustivel)

            If Not ocItemEmpenhoBO Is Nothing Then
                ocItemEmpenhoBO.IcSincronizando = True
                ocItemEmpenhoBO.DefinirBDados(ocServidorItemEmpenhoBP.BDados)
                ocItemEmpenhoBO._salvar()
            End If
            ' The pending entry is deleted only after the save; a save failure leaves it for the
            ' next run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemEmpenho", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same connection-loss test as the other senders decides between rethrowing and
            ' returning False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemInsumoProducao row, keyed by production code, user code and item number, in
    ''' that order.
    ''' </summary>
    Private Function _enviarItemInsumoProducao(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemInsumoProducaoBP = New ItemInsumoProducaoBP(LocalBDados, usuarioVO)
            Dim ocServidorItemInsumoProducaoBP = New ItemInsumoProducaoBP(ServidorBDados, usuarioVO)

            Dim ocItemInsumoProducaoBO As ItemInsumoProducaoBO = Nothing
            Dim ocServidorItemInsumoProducaoBO As New ItemInsumoProducaoBO(ocServidorItemInsumoProducaoBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdProducao As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)
            Dim NoItem As String = vetChave(2)

            ' A Nothing result means the local row is gone; the entry is still cleared below.
            ocItemInsumoProducaoBO = ocLocalItemInsumoProducaoBP._obter(CdProducao, CdPessoaUsuaria, NoItem)

            If Not ocItemInsumoProducaoBO Is Nothing Then
                ocItemInsumoProducaoBO.IcSincronizando = True
                ocItemInsumoProducaoBO.DefinirBDados(ocServidorItemInsumoProducaoBP.BDados)
                ' The save goes to the server because DefinirBDados rebound the object on the line
                ' above.
                ocItemInsumoProducaoBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemInsumoProducao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Non-connection errors are logged and reported but not rethrown, so the caller can
            ' continue with other records.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemNotaEntrada row, keyed by entry-note code, user code and item number.
    ''' </summary>
    Private Function _enviarItemNotaEntrada(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemNotaEntradaBP = New ItemNotaEntradaBP(LocalBDados, usuarioVO)
            Dim ocServidorItemNotaEntradaBP = New ItemNotaEntradaBP(ServidorBDados, usuarioVO)

            Dim ocItemNotaEntradaBO As ItemNotaEntradaBO = Nothing
            Dim ocServidorItemNotaEntradaBO As New ItemNotaEntradaBO(ocServidorItemNotaEntradaBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdNotaEntrada As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)
            Dim NoItem As String = vetChave(2)

            ' Reads the source row from the local database using the three parsed key parts.
            ocItemNotaEntradaBO = ocLocalItemNotaEntradaBP._obter(CdNotaEntrada, CdPessoaUsuaria, NoItem)

            If Not ocItemNotaEntradaBO Is Nothing Then
                ocItemNotaEntradaBO.IcSincronizando = True
                ocItemNotaEntradaBO.DefinirBDados(ocServidorItemNotaEntradaBP.BDados)
                ocItemNotaEntradaBO._salvar()
            End If
            ' Clears the queue entry whether or not a local row was found, as long as nothing
            ' threw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemNotaEntrada", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same two connection-loss checks as the other senders; everything else ends as
            ' False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemNotaSaida row, keyed by user code, note type, note number and item number.
    ''' Unlike the other senders, it can recover from a violation of the XAK1ItemNotaSaida
    ''' constraint by replacing the server row.
    ''' </summary>
    Private Function _enviarItemNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        ' These are declared outside the Try so the catch block can read the local record's values
        ' during the constraint recovery.
        Dim ocServidorItemNotaSaidaBP As ItemNotaSaidaBP
        Dim ocLocalItemNotaSaidaBP As ItemNotaSaidaBP
        Dim ocItemNotaSaidaBO As ItemNotaSaidaBO = Nothing
        Try
            ocLocalItemNotaSaidaBP = New ItemNotaSaidaBP(LocalBDados, usuarioVO)
            ocServidorItemNotaSaidaBP = New ItemNotaSaidaBP(ServidorBDados, usuarioVO)
            ' Assigned before the key is parsed. A failure in parsing or in _obter then leaves the
            ' catch block holding a blank object rather than Nothing.
            ocItemNotaSaidaBO = New ItemNotaSaidaBO(ocServidorItemNotaSaidaBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdPessoaUsuaria As String = vetChave(0)
            Dim CdTipoNF As String = vetChave(1)
            Dim NoNota As String = vetChave(2)
            Dim NoItem As String = vetChave(3)

            ' Replaces the blank object with the local row, or with Nothing when the row does not
            ' exist.
            ocItemNotaSaidaBO = ocLocalItemNotaSaidaBP._obter(CdPessoaUsuaria, CdTipoNF, NoNota, NoItem)

            If Not ocItemNotaSaidaBO Is Nothing Then
                ocItemNotaSaidaBO.IcSincronizando = True
                ' The object keeps the local values but is bound to the server, so _salvar writes
                ' them to the server.
                ocItemNotaSaidaBO.DefinirBDados(ocServidorItemNotaSaidaBP.BDados)
                ocItemNotaSaidaBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemNotaSaida", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' When the server rejects the row on the XAK1ItemNotaSaida constraint, a server row
            ' for the same user, note type, note number and abastecimento already exists. It is
            ' loaded by abastecimento, deleted, and inserted again with the local item number.
            If ex.Message.IndexOf("XAK1ItemNotaSaida") > -1 Then
                Dim ocServidorItemNotaSaidaBO1 As New ItemNotaSaidaBO(ServidorBDados)
                With ocServidorItemNotaSaidaBO1
                    .CdPessoaUsuaria = ocItemNotaSaidaBO.CdPessoaUsuaria
                    .CdTipoNF = ocItemNotaSaidaBO.CdTipoNF
                    .NoNota = ocItemNotaSaidaBO.NoNota
                    .CdAbastecimento = ocItemNotaSaidaBO.CdAbastecimento
                    ' Only the four fields set above are filled before this lookup, so the match
                    ' is by abastecimento within the note, not by item number.
                    ._consultarComBaseNoAbastecimento()
                    ._excluir()
                    ' NoItem is assigned after the delete, so _excluir acts on the row as it was
                    ' loaded and only the re-insert carries the local item number.
                    .NoItem = ocItemNotaSaidaBO.NoItem
                    ._incluir()
                End With
                ' Any exception thrown by the delete or insert above is not caught in this method
                ' and goes to the caller. The pending entry is cleared once both have succeeded.
                _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
                Return True
            End If
            ' Reached only when the message does not name the constraint. The connection-loss
            ' texts are rethrown and anything else returns False with the entry kept.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemProduzido row, keyed by production code, user code and item number, with the
    ''' same flow as the ItemInsumoProducao sender.
    ''' </summary>
    Private Function _enviarItemProduzido(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemProduzidoBP = New ItemProduzidoBP(LocalBDados, usuarioVO)
            Dim ocServidorItemProduzidoBP = New ItemProduzidoBP(ServidorBDados, usuarioVO)

            Dim ocItemProduzidoBO As ItemProduzidoBO = Nothing
            Dim ocServidorItemProduzidoBO As New ItemProduzidoBO(ocServidorItemProduzidoBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdProducao As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)
            Dim NoItem As String = vetChave(2)

            ' The local lookup uses the three key parts; a short DsChave fails before this call.
            ocItemProduzidoBO = ocLocalItemProduzidoBP._obter(CdProducao, CdPessoaUsuaria, NoItem)

            If Not ocItemProduzidoBO Is Nothing Then
                ocItemProduzidoBO.IcSincronizando = True
                ocItemProduzidoBO.DefinirBDados(ocServidorItemProduzidoBP.BDados)
                ocItemProduzidoBO._salvar()
            End If
            ' The entry is removed only after the save path finished without an exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemProduzido", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The connection-loss messages are rethrown; all other errors return False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemReceita row, keyed by receita code, user code and item number.
    ''' </summary>
    Private Function _enviarItemReceita(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemReceitaBP = New ItemReceitaBP(LocalBDados, usuarioVO)
            Dim ocServidorItemReceitaBP = New ItemReceitaBP(ServidorBDados, usuarioVO)

            Dim ocItemReceitaBO As ItemReceitaBO = Nothing
            Dim ocServidorItemReceitaBO As New ItemReceitaBO(ocServidorItemReceitaBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdReceita As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)
            Dim NoItem As String = vetChave(2)

            ' Reads the source row locally; the rebinding below moves it to the server connection.
            ocItemReceitaBO = ocLocalItemReceitaBP._obter(CdReceita, CdPessoaUsuaria, NoItem)

            If Not ocItemReceitaBO Is Nothing Then
                ocItemReceitaBO.IcSincronizando = True
                ocItemReceitaBO.DefinirBDados(ocServidorItemReceitaBP.BDados)
                ocItemReceitaBO._salvar()
            End If
            ' Also reached for a missing local row, which discards the entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemReceita", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same rethrow rule as the other senders, so a lost connection stops the caller
            ' instead of failing each record in turn.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemTransfEmbalagem row. DsChave holds only two fields: user code first, then
    ''' transfer code, with no item number.
    ''' </summary>
    Private Function _enviarItemTransfEmbalagem(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemTransfEmbalagemBP = New ItemTransfEmbalagemBP(LocalBDados, usuarioVO)
            Dim ocServidorItemTransfEmbalagemBP = New ItemTransfEmbalagemBP(ServidorBDados, usuarioVO)

            Dim ocItemTransfEmbalagemBO As ItemTransfEmbalagemBO = Nothing
            Dim ocServidorItemTransfEmbalagemBO As New ItemTransfEmbalagemBO(ocServidorItemTransfEmbalagemBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdPessoaUsuaria As String = vetChave(0)
            Dim CdTransfEmbalagem As String = vetChave(1)

            ' The local read takes just these two values; extra fields in DsChave are ignored.
            ocItemTransfEmbalagemBO = ocLocalItemTransfEmbalagemBP._obter(CdPessoaUsuaria, CdTransfEmbalagem)

            If Not ocItemTransfEmbalagemBO Is Nothing Then
                ocItemTransfEmbalagemBO.IcSincronizando = True
                ocItemTransfEmbalagemBO.DefinirBDados(ocServidorItemTransfEmbalagemBP.BDados)
                ocItemTransfEmbalagemBO._salvar()
            End If
            ' Cleared after a successful save, or when no local row exists.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemTransfEmbalagem", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection-loss texts propagate; other failures return False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one ItemTransferenciaAlmoxarifado row, keyed by transfer code, user code and item
    ''' number.
    ''' </summary>
    Private Function _enviarItemTransferenciaAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalItemTransferenciaAlmoxarifadoBP = New ItemTransferenciaAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim ocServidorItemTransferenciaAlmoxarifadoBP = New ItemTransferenciaAlmoxarifadoBP(ServidorBDados, usuarioVO)

            Dim ocItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO = Nothing
            Dim ocServidorItemTransferenciaAlmoxarifadoBO As New ItemTransferenciaAlmoxarifadoBO(ocServidorItemTransferenciaAlmoxarifadoBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdTransferencia As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)
            Dim NoItem As String = vetChave(2)

            ' The key parts are passed in DsChave order to the local lookup.
            ocItemTransferenciaAlmoxarifadoBO = ocLocalItemTransferenciaAlmoxarifadoBP._obter(CdTransferencia, CdPessoaUsuaria, NoItem)

            If Not ocItemTransferenciaAlmoxarifadoBO Is Nothing Then
                ocItemTransferenciaAlmoxarifadoBO.IcSincronizando = True
                ocItemTransferenciaAlmoxarifadoBO.DefinirBDados(ocServidorItemTransferenciaAlmoxarifadoBP.BDados)
                ocItemTransferenciaAlmoxarifadoBO._salvar()
            End If
            ' Deletion follows the save, so a failed save keeps the entry queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemTransferenciaAlmoxarifado", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same connection-loss test as the other senders.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one Kardex row, keyed by two fields: Kardex code, then user code.
    ''' </summary>
    Private Function _enviarKardex(ByVal SincronizacaoBO As SincronizacaoBO _
                                    , ByVal QtTotalDeRegistro As Integer _
                                    , ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ocLocalKardexBP = New KardexBP(LocalBDados, usuarioVO)
            Dim ocServidorKardexBP = New KardexBP(ServidorBDados, usuarioVO)

            Dim ocKardexBO As KardexBO = Nothing
            Dim ocServidorKardexBO As New KardexBO(ocServidorKardexBP.BDados)

            Dim vetChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim CdKardex As String = vetChave(0)
            Dim CdPessoaUsuaria As String = vetChave(1)

            ' A DsChave with a single field makes the second index fail, which is caught and
            ' returns False.
            ocKardexBO = ocLocalKardexBP._obter(CdKardex, CdPessoaUsuaria)

            If Not ocKardexBO Is Nothing Then
                ocKardexBO.IcSincronizando = True
                ocKardexBO.DefinirBDados(ocServidorKardexBP.BDados)
                ocKardexBO._salvar()
            End If
            ' Cleared after the save, or at once when the local Kardex row is absent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Kardex", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Atualizando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection-loss errors are rethrown; any other Kardex failure is logged, reported
            ' and returned as False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function

#End Region
End Class
