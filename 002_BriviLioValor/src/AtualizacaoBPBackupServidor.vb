' Each function here carries out one pending deletion on the server database, driven by a
' SincronizacaoBO record whose DsChave holds the deleted row's key as semicolon-separated parts.
' Every function follows the same sequence. It builds the table's BP from the shared
' ServidorBDados and usuarioVO fields and splits DsChave in a fixed part order. It fetches the row
' with _obter, then rebinds it, reloads it, flags it with IcSincronizando and deletes it. Only
' after that does it drop the local synchronization record with _excluirSincronizacaoLocal. Any
' exception is reported through the Andamento event and LogErrosEmTxt and turned into a False
' result, so the local record is left in place.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.SqlClient

Partial Public Class AtualizacaoBP

#Region "Método _excluirItemEmpenhoServidor"
    ''' <summary>
    ''' Replays an ItemEmpenho deletion on the server. It returns True when the row was deleted or
    ''' was already absent, and False when any step threw. QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only to fill the progress event on failure.
    ''' </summary>
    Private Function _excluirItemEmpenhoServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, IdEmpenho, ItemCdProduto, ItemCdLote As String

        Dim ItemEmpenhoBP As ItemEmpenhoBP
        Dim ItemEmpenhoBO As ItemEmpenhoBO

        Try

            ' The BP is built on the class-level ServidorBDados connection and usuarioVO, which
            ' every function in this class shares, so all lookups and deletes go to the server
            ' side.
            ItemEmpenhoBP = New ItemEmpenhoBP(ServidorBDados, usuarioVO)
            ItemEmpenhoBO = New ItemEmpenhoBO(ItemEmpenhoBP.BDados)

            ' The key part order must match the _obter parameter order. For example, "1;20;ABC;L1"
            ' gives IdEmpresa "1", IdEmpenho "20", ItemCdProduto "ABC" and ItemCdLote "L1". A key
            ' with fewer than four parts makes the indexing throw, and the Catch turns that into
            ' False. Extra parts are ignored.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            IdEmpenho = ChaveExclusao(1)
            ItemCdProduto = ChaveExclusao(2)
            ItemCdLote = ChaveExclusao(3)

            ' The result replaces the object created above. When no server row matches the key,
            ' the result is Nothing and the delete is skipped.
            ItemEmpenhoBO = ItemEmpenhoBP._obter(IdEmpresa, IdEmpenho, ItemCdProduto, ItemCdLote)

            If Not ItemEmpenhoBO Is Nothing Then
                With ItemEmpenhoBO
                    ' The fetched object is bound to the same BDados as the BP, which came from
                    ' ServidorBDados, so that _consultar and _excluir run against the server
                    ' connection.
                    .DefinirBDados(ItemEmpenhoBP.BDados)
                    ._consultar()
                    ' The flag is set after _consultar reloads the row and before _excluir runs,
                    ' so the reload does not overwrite it and the delete sees it.
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The local record is removed only after the server step finished without an
            ' exception. When the row was not found, it is still removed and the call counts as
            ' success.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            ' The failure is reported with the processed and total counts, the table label and the
            ' exception text, using the Erro state, so a listener can show progress on the failing
            ' record.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemEmpenho", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            ' Returning False, rather than rethrowing, lets the caller keep going with the next
            ' record while this record's local entry stays pending.
            Return False
        End Try

    End Function
#End Region

#Region "Método _excluirItemDespesaServidor"
    ''' <summary>
    ''' Replays an ItemDespesa deletion on the server, using the same fetch, reload, flag, delete
    ''' and local-cleanup sequence.
    ''' </summary>
    Private Function _excluirItemDespesaServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, IdEmpenho, NrCupom As String

        Dim ItemDespesaBP As ItemDespesaBP
        Dim ItemDespesaBO As ItemDespesaBO

        Try

            ItemDespesaBP = New ItemDespesaBP(ServidorBDados, usuarioVO)
            ItemDespesaBO = New ItemDespesaBO(ItemDespesaBP.BDados)

            ' The key has three parts in _obter order. For example, "1;20;305" gives IdEmpresa
            ' "1", IdEmpenho "20" and NrCupom "305". Fewer parts throw and end in False.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            IdEmpenho = ChaveExclusao(1)
            NrCupom = ChaveExclusao(2)

            ItemDespesaBO = ItemDespesaBP._obter(IdEmpresa, IdEmpenho, NrCupom)

            If Not ItemDespesaBO Is Nothing Then
                With ItemDespesaBO
                    .DefinirBDados(ItemDespesaBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' This runs only if the server delete did not throw, and also when no row matched.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemDespesa", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirItemCupomFiscalServidor"
    ''' <summary>
    ''' Replays an ItemCupomFiscal deletion on the server. This table has the widest key in this
    ''' class, with five parts.
    ''' </summary>
    Private Function _excluirItemCupomFiscalServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, DtMovimento, CdPDV, CdProduto, NrItem As String

        Dim ItemCupomFiscalBP As ItemCupomFiscalBP
        Dim ItemCupomFiscalBO As ItemCupomFiscalBO

        Try

            ItemCupomFiscalBP = New ItemCupomFiscalBP(ServidorBDados, usuarioVO)
            ItemCupomFiscalBO = New ItemCupomFiscalBO(ItemCupomFiscalBP.BDados)

            ' The key order is company, movement date, PDV, product and item. For example,
            ' "1;X;3;ABC;7" gives IdEmpresa "1", DtMovimento "X", CdPDV "3", CdProduto "ABC" and
            ' NrItem "7". DtMovimento stays a string and goes to _obter exactly as stored in
            ' DsChave.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            DtMovimento = ChaveExclusao(1)
            CdPDV = ChaveExclusao(2)
            CdProduto = ChaveExclusao(3)
            NrItem = ChaveExclusao(4)

            ' If any of the five parts does not match a server row, the result is Nothing, nothing
            ' is deleted, and the local record is still cleared.
            ItemCupomFiscalBO = ItemCupomFiscalBP._obter(IdEmpresa, DtMovimento, CdPDV, CdProduto, NrItem)

            If Not ItemCupomFiscalBO Is Nothing Then
                With ItemCupomFiscalBO
                    .DefinirBDados(ItemCupomFiscalBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            ' The table label in the message is the only difference from the other error handlers,
            ' so it identifies which table failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemCupomFiscal", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirItemComboProdutoServidor"
    ''' <summary>
    ''' Replays an ItemComboProduto deletion on the server for one product inside a combo.
    ''' </summary>
    Private Function _excluirItemComboProdutoServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, CdCombo, ItemCdProduto As String

        Dim ItemComboProdutoBP As ItemComboProdutoBP
        Dim ItemComboProdutoBO As ItemComboProdutoBO

        Try

            ItemComboProdutoBP = New ItemComboProdutoBP(ServidorBDados, usuarioVO)
            ItemComboProdutoBO = New ItemComboProdutoBO(ItemComboProdutoBP.BDados)

            ' The key order is company, combo and then product. For example, "1;C5;ABC" gives
            ' IdEmpresa "1", CdCombo "C5" and ItemCdProduto "ABC".
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            CdCombo = ChaveExclusao(1)
            ItemCdProduto = ChaveExclusao(2)

            ItemComboProdutoBO = ItemComboProdutoBP._obter(IdEmpresa, CdCombo, ItemCdProduto)

            If Not ItemComboProdutoBO Is Nothing Then
                With ItemComboProdutoBO
                    .DefinirBDados(ItemComboProdutoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Clearing happens only after the combo item was deleted or found absent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemComboProduto", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Metodo _excluirInventarioDeEstoqueServidor"
    ''' <summary>
    ''' Replays an InventarioDeEstoque deletion on the server, keyed by company and inventory code.
    ''' </summary>
    Private Function _excluirInventarioDeEstoqueServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim CdEmpresa, CdInventario As String

        Dim InventarioDeEstoqueBP As InventarioDeEstoqueBP
        Dim InventarioDeEstoqueBO As InventarioDeEstoqueBO

        Try

            InventarioDeEstoqueBP = New InventarioDeEstoqueBP(ServidorBDados, usuarioVO)
            InventarioDeEstoqueBO = New InventarioDeEstoqueBO(InventarioDeEstoqueBP.BDados)

            ' The key has two parts. For example, "1;9" gives CdEmpresa "1" and CdInventario "9".
            ' A key without a ";" leaves index 1 missing, so the method throws and returns False.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            CdEmpresa = ChaveExclusao(0)
            CdInventario = ChaveExclusao(1)

            InventarioDeEstoqueBO = InventarioDeEstoqueBP._obter(CdEmpresa, CdInventario)

            If Not InventarioDeEstoqueBO Is Nothing Then
                With InventarioDeEstoqueBO
                    .DefinirBDados(InventarioDeEstoqueBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ' The delete runs with IcSincronizando already True, like every other table in
                    ' this class.
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela InventarioDeEstoque", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirInsumoProducaoServidor"
    ''' <summary>
    ''' Replays an InsumoProducao deletion on the server for one input of a produced item.
    ''' </summary>
    Private Function _excluirInsumoProducaoServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim CdEmpresa, CdProduto, CdProdutoInsumo As String

        Dim InsumoProducaoBP As InsumoProducaoBP
        Dim InsumoProducaoBO As InsumoProducaoBO

        Try

            InsumoProducaoBP = New InsumoProducaoBP(ServidorBDados, usuarioVO)
            InsumoProducaoBO = New InsumoProducaoBO(InsumoProducaoBP.BDados)

            ' The key order is company, produced item and then input item. For example, "1;P1;I2"
            ' gives CdEmpresa "1", CdProduto "P1" and CdProdutoInsumo "I2". Swapping the last two
            ' parts would target a different row.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            CdEmpresa = ChaveExclusao(0)
            CdProduto = ChaveExclusao(1)
            CdProdutoInsumo = ChaveExclusao(2)

            InsumoProducaoBO = InsumoProducaoBP._obter(CdEmpresa, CdProduto, CdProdutoInsumo)

            If Not InsumoProducaoBO Is Nothing Then
                With InsumoProducaoBO
                    .DefinirBDados(InsumoProducaoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela InsumoProducao", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirImpostoFecombustiveisServidor"
    ''' <summary>
    ''' Replays an ImpostoFecombustiveis deletion on the server. This is the only table here whose
    ''' key has no company part.
    ''' </summary>
    Private Function _excluirImpostoFecombustiveisServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim CdEstado, AnoMesReferencia As String

        Dim ImpostoFecombustiveisBP As ImpostoFecombustiveisBP
        Dim ImpostoFecombustiveisBO As ImpostoFecombustiveisBO

        Try

            ImpostoFecombustiveisBP = New ImpostoFecombustiveisBP(ServidorBDados, usuarioVO)
            ImpostoFecombustiveisBO = New ImpostoFecombustiveisBO(ImpostoFecombustiveisBP.BDados)

            ' The key has two parts, state and then year-month reference. For example, "SP;X"
            ' gives CdEstado "SP" and AnoMesReferencia "X". Both parts are passed to _obter
            ' unparsed.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            CdEstado = ChaveExclusao(0)
            AnoMesReferencia = ChaveExclusao(1)

            ImpostoFecombustiveisBO = ImpostoFecombustiveisBP._obter(CdEstado, AnoMesReferencia)

            If Not ImpostoFecombustiveisBO Is Nothing Then
                With ImpostoFecombustiveisBO
                    .DefinirBDados(ImpostoFecombustiveisBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ImpostoFecombustiveis", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirImpostoServidor"
    ''' <summary>
    ''' Replays an Imposto deletion on the server, keyed by company and tax code.
    ''' </summary>
    Private Function _excluirImpostoServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, CdImposto As String

        Dim ImpostoBP As ImpostoBP
        Dim ImpostoBO As ImpostoBO

        Try

            ImpostoBP = New ImpostoBP(ServidorBDados, usuarioVO)
            ImpostoBO = New ImpostoBO(ImpostoBP.BDados)

            ' For example, "1;T3" gives IdEmpresa "1" and CdImposto "T3". Any further parts are
            ' ignored.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            CdImposto = ChaveExclusao(1)

            ImpostoBO = ImpostoBP._obter(IdEmpresa, CdImposto)

            If Not ImpostoBO Is Nothing Then
                With ImpostoBO
                    .DefinirBDados(ImpostoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Imposto", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirImportacaoXMLItemServidor"
    ''' <summary>
    ''' Replays an ImportacaoXMLItem deletion on the server for one item of an imported invoice.
    ''' </summary>
    Private Function _excluirImportacaoXMLItemServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, NrNotaFiscal, NrItem As String

        Dim ImportacaoXMLItemBP As ImportacaoXMLItemBP
        Dim ImportacaoXMLItemBO As ImportacaoXMLItemBO

        Try

            ImportacaoXMLItemBP = New ImportacaoXMLItemBP(ServidorBDados, usuarioVO)
            ImportacaoXMLItemBO = New ImportacaoXMLItemBO(ImportacaoXMLItemBP.BDados)

            ' The key order is company, invoice number and then item number. For example,
            ' "1;500;2" gives IdEmpresa "1", NrNotaFiscal "500" and NrItem "2".
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = ChaveExclusao(0)
            NrNotaFiscal = ChaveExclusao(1)
            NrItem = ChaveExclusao(2)

            ' Visual Basic identifiers are case-insensitive, so nritem is the NrItem variable
            ' filled above.
            ImportacaoXMLItemBO = ImportacaoXMLItemBP._obter(IdEmpresa,NrNotaFiscal,nritem)

            If Not ImportacaoXMLItemBO Is Nothing Then
                With ImportacaoXMLItemBO
                    .DefinirBDados(ImportacaoXMLItemBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ImportacaoXMLItem", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirImportacaoXMLServidor"
    ''' <summary>
    ''' Replays an ImportacaoXML deletion on the server for a whole imported invoice, keyed by
    ''' company and invoice number.
    ''' </summary>
    Private Function _excluirImportacaoXMLServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, NrNotaFiscal As String

        Dim ImportacaoXMLBP As ImportacaoXMLBP
        Dim ImportacaoXMLBO As ImportacaoXMLBO

        Try

            ImportacaoXMLBP = New ImportacaoXMLBP(ServidorBDados, usuarioVO)
            ImportacaoXMLBO = New ImportacaoXMLBO(ImportacaoXMLBP.BDados)

            ' For example, "1;500" gives IdEmpresa "1" and NrNotaFiscal "500".
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            NrNotaFiscal = ChaveExclusao(1)

            ImportacaoXMLBO = ImportacaoXMLBP._obter(IdEmpresa, NrNotaFiscal)

            If Not ImportacaoXMLBO Is Nothing Then
                With ImportacaoXMLBO
                    .DefinirBDados(ImportacaoXMLBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The local record goes only after the header row was deleted or found absent. This
            ' method does not touch item rows; those are handled separately.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ImportacaoXML", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirIdentificacaoECFServidor"
    ''' <summary>
    ''' Replays an IdentificacaoECF deletion on the server, keyed by company, year-month and PDV.
    ''' </summary>
    Private Function _excluirIdentificacaoECFServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, AnoMes, CdPDV As String

        Dim IdentificacaoECFBP As IdentificacaoECFBP
        Dim IdentificacaoECFBO As IdentificacaoECFBO

        Try

            IdentificacaoECFBP = New IdentificacaoECFBP(ServidorBDados, usuarioVO)
            IdentificacaoECFBO = New IdentificacaoECFBO(IdentificacaoECFBP.BDados)

            ' For example, "1;X;3" gives IdEmpresa "1", AnoMes "X" and CdPDV "3". AnoMes is kept
            ' as the raw text from DsChave.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            AnoMes = ChaveExclusao(1)
            CdPDV = ChaveExclusao(2)

            IdentificacaoECFBO = IdentificacaoECFBP._obter(IdEmpresa, AnoMes, CdPDV)

            If Not IdentificacaoECFBO Is Nothing Then
                With IdentificacaoECFBO
                    .DefinirBDados(IdentificacaoECFBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela IdentificacaoECF", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirIdentificacaoDoClienteServidor"
    ''' <summary>
    ''' Replays an IdentificacaoDoCliente deletion on the server, keyed by company, ECF series and
    ''' starting receipt number.
    ''' </summary>
    Private Function _excluirIdentificacaoDoClienteServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, CdSerieECF, NrCupomInicial As String

        Dim IdentificacaoDoClienteBP As IdentificacaoDoClienteBP
        Dim IdentificacaoDoClienteBO As IdentificacaoDoClienteBO

        Try

            IdentificacaoDoClienteBP = New IdentificacaoDoClienteBP(ServidorBDados, usuarioVO)
            IdentificacaoDoClienteBO = New IdentificacaoDoClienteBO(IdentificacaoDoClienteBP.BDados)

            ' For example, "1;S1;100" gives IdEmpresa "1", CdSerieECF "S1" and NrCupomInicial
            ' "100". All three must match for _obter to find the row.
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")
            IdEmpresa = ChaveExclusao(0)
            CdSerieECF = ChaveExclusao(1)
            NrCupomInicial = ChaveExclusao(2)

            IdentificacaoDoClienteBO = IdentificacaoDoClienteBP._obter(IdEmpresa, CdSerieECF, NrCupomInicial)

            If Not IdentificacaoDoClienteBO Is Nothing Then
                With IdentificacaoDoClienteBO
                    .DefinirBDados(IdentificacaoDoClienteBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela IdentificacaoDoCliente", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

#Region "Método _excluirHorarioTrabalhoServidor"
    ''' <summary>
    ''' Replays a HorarioTrabalho deletion on the server, keyed by company and work identifier. This
    ''' is the last handler of the same sequence in this class.
    ''' </summary>
    Private Function _excluirHorarioTrabalhoServidor(SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveExclusao() As String
        Dim IdEmpresa, NrIdentificadorTrabalho As String

        Dim HorarioTrabalhoBP As HorarioTrabalhoBP
        Dim HorarioTrabalhoBO As HorarioTrabalhoBO

        Try

            HorarioTrabalhoBP = New HorarioTrabalhoBP(ServidorBDados, usuarioVO)
            HorarioTrabalhoBO = New HorarioTrabalhoBO(HorarioTrabalhoBP.BDados)

            ' For example, "1;4" gives IdEmpresa "1" and NrIdentificadorTrabalho "4".
            ChaveExclusao = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = ChaveExclusao(0)
            NrIdentificadorTrabalho = ChaveExclusao(1)

            HorarioTrabalhoBO = HorarioTrabalhoBP._obter(IdEmpresa,NrIdentificadorTrabalho)

            If Not HorarioTrabalhoBO Is Nothing Then
                With HorarioTrabalhoBO
                    .DefinirBDados(HorarioTrabalhoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' As in every handler here, the local record is cleared only when no exception
            ' occurred, so a failed delete stays pending locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch exp As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela HorarioTrabalho", exp.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", exp.Message, exp)
            Return False
        End Try
    End Function
#End Region

End Class
