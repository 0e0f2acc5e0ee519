' Applies deletions queued by synchronization to the local database, with one function per table.
' Each function reads a semicolon-separated composite key from the sync record's DsChave, uses the
' table's BP, LocalBDados and usuarioVO to find the local row, and then reloads, flags and deletes
' it. Afterwards it removes the sync entry on the server by IdSincronizacao. Every function
' returns True when all steps finish. If any step throws, it reports the failure through the
' Andamento event and the text log and returns False, so the caller learns the entry was not
' processed.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.VO

Partial Public Class AtualizacaoBP
#Region "Eventos"
#End Region

    ''' <summary>
    ''' Deletes the local Kardex row named by a two-part key (company, Kardex id) and then clears
    ''' its server sync entry. Exceptions are not passed to the caller: they are reported, logged
    ''' and turned into a False result.
    ''' </summary>
    Private Function _excluirKardexLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdKardex As String
            Dim KardexBP As New KardexBP(LocalBDados, usuarioVO)
            Dim KardexBO As New KardexBO(LocalBDados)
            ' Split keeps empty pieces and trims nothing. DsChave "1;7" gives p(0)="1" and
            ' p(1)="7". A key holding only "1" throws IndexOutOfRangeException at p(1), which
            ' lands in the Catch and returns False. Pieces after the second are ignored.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdKardex = p(1)
            KardexBO = KardexBP._obter(IdEmpresa,
                                       IdKardex)
            ' When _obter finds no row, the delete is skipped but the server entry below is still
            ' removed. A row already gone locally therefore does not keep its entry pending.
            If KardexBO IsNot Nothing Then
                ' The object returned by _obter is pointed at LocalBDados before _consultar, so
                ' both the reload and the delete run against the local database.
                KardexBO.DefinirBDados(LocalBDados)
                KardexBO._consultar()
                ' The flag is set after _consultar and before _excluir, so the reload cannot
                ' overwrite it and the delete runs with it set.
                KardexBO.IcSincronizando = True
                KardexBO._excluir()
            End If
            ' This runs only when no earlier step threw. If _excluir fails, control jumps to the
            ' Catch and the server entry stays in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The two counters are passed through unchanged and only feed the progress event. The
            ' table label tells the listener which deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Kardex", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local transfer item keyed by company, origin warehouse and item id, following the
    ''' same find, reload, flag, delete and clear-entry sequence.
    ''' </summary>
    Private Function _excluirItemTransferenciaAlmoxarifadoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdAlmoxarifadoOrigem, IdItemTransferencia As String
            Dim ItemTransferenciaAlmoxarifadoBP As New ItemTransferenciaAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim ItemTransferenciaAlmoxarifadoBO As New ItemTransferenciaAlmoxarifadoBO(LocalBDados)
            ' With "2;5;40" the key becomes IdEmpresa "2", IdAlmoxarifadoOrigem "5" and
            ' IdItemTransferencia "40". All three stay strings, and any conversion is left to
            ' _obter.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdAlmoxarifadoOrigem = p(1)
            IdItemTransferencia = p(2)
            ItemTransferenciaAlmoxarifadoBO = ItemTransferenciaAlmoxarifadoBP._obter(IdEmpresa,
                                                                                     IdAlmoxarifadoOrigem,
                                                                                     IdItemTransferencia)
            ' A missing local row is not an error here: the function still clears the server entry
            ' and returns True.
            If ItemTransferenciaAlmoxarifadoBO IsNot Nothing Then
                ItemTransferenciaAlmoxarifadoBO.DefinirBDados(LocalBDados)
                ItemTransferenciaAlmoxarifadoBO._consultar()
                ItemTransferenciaAlmoxarifadoBO.IcSincronizando = True
                ItemTransferenciaAlmoxarifadoBO._excluir()
            End If
            ' The sync id comes from the record itself, not from DsChave, so a malformed key fails
            ' before this line and the entry is kept.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemTransferenciaAlmoxarifado", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local packaging transfer item using a two-part key of company and transfer id.
    ''' </summary>
    Private Function _excluirItemTransfEmbalagemLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdTransfEmbalagem As String
            Dim ItemTransfEmbalagemBP As New ItemTransfEmbalagemBP(LocalBDados, usuarioVO)
            Dim ItemTransfEmbalagemBO As New ItemTransfEmbalagemBO(LocalBDados)
            ' "4;18" yields IdEmpresa "4" and IdTransfEmbalagem "18". A missing semicolon throws
            ' at p(1), which becomes a False result.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdTransfEmbalagem = p(1)
            ItemTransfEmbalagemBO = ItemTransfEmbalagemBP._obter(IdEmpresa,
                                                                 IdTransfEmbalagem)
            If ItemTransfEmbalagemBO IsNot Nothing Then
                ItemTransfEmbalagemBO.DefinirBDados(LocalBDados)
                ItemTransfEmbalagemBO._consultar()
                ' Once the flag is set it stays set on this object for the _excluir call that
                ' follows.
                ItemTransfEmbalagemBO.IcSincronizando = True
                ItemTransfEmbalagemBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemTransfEmbalagem", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local recipe item; its three-part key names the company, the recipe and the item
    ''' within it.
    ''' </summary>
    Private Function _excluirItemReceitaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdReceita, IdItemReceita As String
            Dim ItemReceitaBP As New ItemReceitaBP(LocalBDados, usuarioVO)
            Dim ItemReceitaBO As New ItemReceitaBO(LocalBDados)
            ' "1;12;3" gives IdEmpresa "1", IdReceita "12" and IdItemReceita "3", passed to _obter
            ' in that order.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdReceita = p(1)
            IdItemReceita = p(2)
            ItemReceitaBO = ItemReceitaBP._obter(IdEmpresa,
                                                 IdReceita,
                                                 IdItemReceita)
            If ItemReceitaBO IsNot Nothing Then
                ItemReceitaBO.DefinirBDados(LocalBDados)
                ItemReceitaBO._consultar()
                ItemReceitaBO.IcSincronizando = True
                ItemReceitaBO._excluir()
            End If
            ' The server entry is cleared even when no local row matched, since this call sits
            ' outside the If.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Raising the event and writing the log both happen before False is returned, so a
            ' listener sees the error before the caller does.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemReceita", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local produced item; its key is company, warehouse and item id, in that order in
    ''' DsChave.
    ''' </summary>
    Private Function _excluirItemProduzidoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdAlmoxarifado, IdItemProduzido As String
            Dim ItemProduzidoBP As New ItemProduzidoBP(LocalBDados, usuarioVO)
            Dim ItemProduzidoBO As New ItemProduzidoBO(LocalBDados)
            ' "3;2;77" maps to IdEmpresa "3", IdAlmoxarifado "2" and IdItemProduzido "77".
            ' Swapping positions in DsChave would make _obter look up a different row.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdAlmoxarifado = p(1)
            IdItemProduzido = p(2)
            ItemProduzidoBO = ItemProduzidoBP._obter(IdEmpresa,
                                                     IdAlmoxarifado,
                                                     IdItemProduzido)
            If ItemProduzidoBO IsNot Nothing Then
                ItemProduzidoBO.DefinirBDados(LocalBDados)
                ItemProduzidoBO._consultar()
                ItemProduzidoBO.IcSincronizando = True
                ' Any exception from the delete skips both the server cleanup and the True return.
                ItemProduzidoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemProduzido", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local outgoing-note item; its four-part key carries the note type between the
    ''' company and the note id.
    ''' </summary>
    Private Function _excluirItemNotaSaidaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, TpNotaFiscal, IdNotaFiscal, IdItemNotaSaida As String
            Dim ItemNotaSaidaBP As New ItemNotaSaidaBP(LocalBDados, usuarioVO)
            Dim ItemNotaSaidaBO As New ItemNotaSaidaBO(LocalBDados)
            ' "1;2;300;4" gives IdEmpresa "1", TpNotaFiscal "2", IdNotaFiscal "300" and
            ' IdItemNotaSaida "4". Only three pieces would throw at p(3) and return False.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            TpNotaFiscal = p(1)
            IdNotaFiscal = p(2)
            IdItemNotaSaida = p(3)
            ItemNotaSaidaBO = ItemNotaSaidaBP._obter(IdEmpresa,
                                                     TpNotaFiscal,
                                                     IdNotaFiscal,
                                                     IdItemNotaSaida)
            If ItemNotaSaidaBO IsNot Nothing Then
                ItemNotaSaidaBO.DefinirBDados(LocalBDados)
                ItemNotaSaidaBO._consultar()
                ItemNotaSaidaBO.IcSincronizando = True
                ItemNotaSaidaBO._excluir()
            End If
            ' The entry is removed after the local delete, so a failure there leaves the entry in
            ' place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemNotaSaida", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local incoming-note item; its key is company, warehouse and item id, with no note
    ''' id piece.
    ''' </summary>
    Private Function _excluirItemNotaEntradaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdAlmoxarifado, IdItemNotaEntrada As String
            Dim ItemNotaEntradaBP As New ItemNotaEntradaBP(LocalBDados, usuarioVO)
            Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(LocalBDados)
            ' "5;1;9" maps to IdEmpresa "5", IdAlmoxarifado "1" and IdItemNotaEntrada "9".
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdAlmoxarifado = p(1)
            IdItemNotaEntrada = p(2)
            ItemNotaEntradaBO = ItemNotaEntradaBP._obter(IdEmpresa,
                                                         IdAlmoxarifado,
                                                         IdItemNotaEntrada)
            If ItemNotaEntradaBO IsNot Nothing Then
                ItemNotaEntradaBO.DefinirBDados(LocalBDados)
                ItemNotaEntradaBO._consultar()
                ItemNotaEntradaBO.IcSincronizando = True
                ItemNotaEntradaBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The message text from the exception goes both to the event and to the
            ' "Sincronizacao" log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemNotaEntrada", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local production input item identified by company, warehouse and item id.
    ''' </summary>
    Private Function _excluirItemInsumoProducaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdAlmoxarifado, IdItemInsumoProducao As String
            Dim ItemInsumoProducaoBP As New ItemInsumoProducaoBP(LocalBDados, usuarioVO)
            Dim ItemInsumoProducaoBO As New ItemInsumoProducaoBO(LocalBDados)
            ' "2;3;15" gives IdEmpresa "2", IdAlmoxarifado "3" and IdItemInsumoProducao "15". An
            ' empty piece such as in "2;;15" is passed to _obter as an empty string rather than
            ' rejected.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdAlmoxarifado = p(1)
            IdItemInsumoProducao = p(2)
            ItemInsumoProducaoBO = ItemInsumoProducaoBP._obter(IdEmpresa,
                                                               IdAlmoxarifado,
                                                               IdItemInsumoProducao)
            If ItemInsumoProducaoBO IsNot Nothing Then
                ItemInsumoProducaoBO.DefinirBDados(LocalBDados)
                ' Reloading through _consultar, after the LocalBDados assignment just above,
                ' refreshes the row's fields before it is flagged and deleted.
                ItemInsumoProducaoBO._consultar()
                ItemInsumoProducaoBO.IcSincronizando = True
                ItemInsumoProducaoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemInsumoProducao", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local commitment item whose four-part key adds the production id between the
    ''' warehouse and the item.
    ''' </summary>
    Private Function _excluirItemEmpenhoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdAlmoxarifado, IdProducao, IdItemEmpenho As String
            Dim ItemEmpenhoBP As New ItemEmpenhoBP(LocalBDados, usuarioVO)
            Dim ItemEmpenhoBO As New ItemEmpenhoBO(LocalBDados)
            ' "1;2;50;6" becomes IdEmpresa "1", IdAlmoxarifado "2", IdProducao "50" and
            ' IdItemEmpenho "6".
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdAlmoxarifado = p(1)
            IdProducao = p(2)
            IdItemEmpenho = p(3)
            ItemEmpenhoBO = ItemEmpenhoBP._obter(IdEmpresa,
                                                 IdAlmoxarifado,
                                                 IdProducao,
                                                 IdItemEmpenho)
            If ItemEmpenhoBO IsNot Nothing Then
                ItemEmpenhoBO.DefinirBDados(LocalBDados)
                ItemEmpenhoBO._consultar()
                ItemEmpenhoBO.IcSincronizando = True
                ItemEmpenhoBO._excluir()
            End If
            ' The same sync id clears the entry whether the delete ran or the row was absent.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemEmpenho", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local expense item keyed by company, expense and item id.
    ''' </summary>
    Private Function _excluirItemDespesaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdDespesa, IdItemDespesa As String
            Dim ItemDespesaBP As New ItemDespesaBP(LocalBDados, usuarioVO)
            Dim ItemDespesaBO As New ItemDespesaBO(LocalBDados)
            ' "7;30;2" gives IdEmpresa "7", IdDespesa "30" and IdItemDespesa "2". A fourth piece
            ' would be ignored.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdDespesa = p(1)
            IdItemDespesa = p(2)
            ItemDespesaBO = ItemDespesaBP._obter(IdEmpresa,
                                                 IdDespesa,
                                                 IdItemDespesa)
            If ItemDespesaBO IsNot Nothing Then
                ItemDespesaBO.DefinirBDados(LocalBDados)
                ItemDespesaBO._consultar()
                ItemDespesaBO.IcSincronizando = True
                ItemDespesaBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemDespesa", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local fiscal receipt item, whose key has five parts: company, movement date,
    ''' reduction count, till and receipt number.
    ''' </summary>
    Private Function _excluirItemCupomFiscalLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, DtMovimento, QtReducao, CxPdv, NfCupomFiscal As String
            Dim ItemCupomFiscalBP As New ItemCupomFiscalBP(LocalBDados, usuarioVO)
            Dim ItemCupomFiscalBO As New ItemCupomFiscalBO(LocalBDados)
            ' Every piece, including DtMovimento, stays as text and reaches _obter unparsed, so
            ' the format carried in DsChave passes through unchanged. A key with only four pieces
            ' throws at p(4) and returns False.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            DtMovimento = p(1)
            QtReducao = p(2)
            CxPdv = p(3)
            NfCupomFiscal = p(4)
            ItemCupomFiscalBO = ItemCupomFiscalBP._obter(IdEmpresa,
                                                         DtMovimento,
                                                         QtReducao,
                                                         CxPdv,
                                                         NfCupomFiscal)
            If ItemCupomFiscalBO IsNot Nothing Then
                ItemCupomFiscalBO.DefinirBDados(LocalBDados)
                ItemCupomFiscalBO._consultar()
                ItemCupomFiscalBO.IcSincronizando = True
                ' The delete runs only on the object returned by _obter, after it has been
                ' reloaded and flagged.
                ItemCupomFiscalBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemCupomFiscal", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local combo product item using company, combo and item ids as the key.
    ''' </summary>
    Private Function _excluirItemComboProdutoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdComboProduto, IdItemComboProduto As String
            Dim ItemComboProdutoBP As New ItemComboProdutoBP(LocalBDados, usuarioVO)
            Dim ItemComboProdutoBO As New ItemComboProdutoBO(LocalBDados)
            ' "1;8;2" maps to IdEmpresa "1", IdComboProduto "8" and IdItemComboProduto "2".
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdComboProduto = p(1)
            IdItemComboProduto = p(2)
            ItemComboProdutoBO = ItemComboProdutoBP._obter(IdEmpresa,
                                                           IdComboProduto,
                                                           IdItemComboProduto)
            If ItemComboProdutoBO IsNot Nothing Then
                ItemComboProdutoBO.DefinirBDados(LocalBDados)
                ItemComboProdutoBO._consultar()
                ItemComboProdutoBO.IcSincronizando = True
                ItemComboProdutoBO._excluir()
            End If
            ' This function reaches True only after the server entry removal itself completes
            ' without throwing.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ItemComboProduto", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local stock inventory row, keyed only by company and inventory id.
    ''' </summary>
    Private Function _excluirInventarioDeEstoqueLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim p() As String
            Dim IdEmpresa, IdInventarioDeEstoque As String
            Dim InventarioDeEstoqueBP As New InventarioDeEstoqueBP(LocalBDados, usuarioVO)
            Dim InventarioDeEstoqueBO As New InventarioDeEstoqueBO(LocalBDados)
            ' "6;21" gives IdEmpresa "6" and IdInventarioDeEstoque "21". A Nothing DsChave makes
            ' Split throw, which is also caught and returns False.
            p = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = p(0)
            IdInventarioDeEstoque = p(1)
            InventarioDeEstoqueBO = InventarioDeEstoqueBP._obter(IdEmpresa,
                                                                 IdInventarioDeEstoque)
            If InventarioDeEstoqueBO IsNot Nothing Then
                InventarioDeEstoqueBO.DefinirBDados(LocalBDados)
                InventarioDeEstoqueBO._consultar()
                InventarioDeEstoqueBO.IcSincronizando = True
                InventarioDeEstoqueBO._excluir()
            End If
            ' As in every function here, the server cleanup follows the local step, so entries are
            ' removed only for rows already handled locally or absent.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table label names InventarioDeEstoque, so a listener can tell this failure apart
            ' from the other tables handled here.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela InventarioDeEstoque", ex.Message, AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
