' Deletes server-database rows whose deletion is recorded in local synchronization entries, with
' one function per table that all follow the same sequence. Each function splits the entry's
' DsChave on semicolons into that table's composite key parts. It then loads the matching server
' record through the table's BP, which is built on ServidorBDados and usuarioVO, and deletes it
' through its BO with IcSincronizando set. When the server delete finishes, or when no record
' matches, the local entry is removed by _excluirSincronizacaoLocal and True is returned. Any
' exception instead raises Andamento with ComErro, writes to the text log and returns False, which
' leaves the local entry in place.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' DsChave holds IdLancCaixa then IdCaixaGerador. QtTotalDeRegistro and QtRegistroProcessado
    ''' are read only by the progress event raised on failure.
    ''' </summary>
    Private Function _excluirLancamentoFluxoCaixaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            ' The BP is bound to ServidorBDados, so the lookup and delete below act on the server
            ' database and not on the local one.
            Dim LancamentoFluxoCaixaBP As LancamentoFluxoCaixaBP = New LancamentoFluxoCaixaBP(ServidorBDados, usuarioVO)
            Dim LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO = New LancamentoFluxoCaixaBO(LancamentoFluxoCaixaBP.BDados)

            ' For example, DsChave "10;3" yields "10" and "3". A value with no semicolon gives a
            ' one-element array, so reading index 1 throws IndexOutOfRangeException and the Catch
            ' returns False. Any parts after the second are ignored.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdLancCaixa As String = vVetorChavePrimaria(0)
            Dim viIdCaixaGerador As String = vVetorChavePrimaria(1)

            With LancamentoFluxoCaixaBP
                ' _obter receives the key parts still as text. Its result replaces the BO created
                ' above, and Nothing means no matching server row.
                LancamentoFluxoCaixaBO = ._obter(viIdLancCaixa, viIdCaixaGerador)
            End With

            ' A missing server row is not treated as an error. Nothing is deleted, but the local
            ' entry is still removed below and the function returns True.
            If Not LancamentoFluxoCaixaBO Is Nothing Then
                With LancamentoFluxoCaixaBO
                    ' The BO returned by _obter is attached to the BP's connection before use, so
                    ' _consultar and _excluir run against the same server database as the lookup.
                    .DefinirBDados(LancamentoFluxoCaixaBP.BDados)
                    ._consultar()
                    ' The flag is set after _consultar and just before _excluir, so the delete
                    ' runs with it on.
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' This line is reached only when nothing above threw, so the local synchronization
            ' entry is dropped only after the server delete completed or the row was absent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The table name in the message identifies which step failed. The exception is not
            ' rethrown, so callers learn of the failure only through the False result, this event
            ' and the log file.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LancamentoFluxoCaixa", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same key layout as the LancamentoFluxoCaixa function, IdLancCaixa;IdCaixaGerador,
    ''' but works on LanCaixaGeral through its own BP and BO.
    ''' </summary>
    Private Function _excluirLanCaixaGeralServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanCaixaGeralBP As LanCaixaGeralBP = New LanCaixaGeralBP(ServidorBDados, usuarioVO)
            Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(LanCaixaGeralBP.BDados)

            ' With "7;2;9" the parts are "7" and "2", and "9" is never read. Fewer than two parts
            ' throw before any server access.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdLancCaixa As String = vVetorChavePrimaria(0)
            Dim viIdCaixaGerador As String = vVetorChavePrimaria(1)

            With LanCaixaGeralBP
                LanCaixaGeralBO = ._obter(viIdLancCaixa, viIdCaixaGerador)
            End With

            ' When _obter finds nothing, the delete block is skipped and control goes straight to
            ' removing the local entry.
            If Not LanCaixaGeralBO Is Nothing Then
                With LanCaixaGeralBO
                    .DefinirBDados(LanCaixaGeralBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' If _excluirSincronizacaoLocal itself throws, the Catch reports the failure under
            ' LanCaixaGeral even though the server row may already be deleted.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LanCaixaGeral", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DsChave has four parts here: IdBanco;IdColaborador;DtLancBanco;IdLancBanco.
    ''' </summary>
    Private Function _excluirLanBancoHorasServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanBancoHorasBP As LanBancoHorasBP = New LanBancoHorasBP(ServidorBDados, usuarioVO)
            Dim LanBancoHorasBO As LanBancoHorasBO = New LanBancoHorasBO(LanBancoHorasBP.BDados)

            ' All four parts are required. With only three, reading index 3 throws, the Catch
            ' returns False and the local entry is kept.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdBanco As String = vVetorChavePrimaria(0)
            Dim viIdColaborador As String = vVetorChavePrimaria(1)
            ' The date part is not parsed here; it reaches _obter exactly as stored in DsChave.
            Dim viDtLancBanco As String = vVetorChavePrimaria(2)
            Dim viIdLancBanco As String = vVetorChavePrimaria(3)

            With LanBancoHorasBP
                LanBancoHorasBO = ._obter(viIdBanco, viIdColaborador, viDtLancBanco, viIdLancBanco)
            End With

            If Not LanBancoHorasBO Is Nothing Then
                With LanBancoHorasBO
                    .DefinirBDados(LanBancoHorasBP.BDados)
                    ' _consultar runs on the object returned by _obter after its connection is
                    ' set, before the flag and the delete.
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The counts passed here only describe progress for listeners of Andamento; they do
            ' not affect what was or was not deleted.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LanBancoHoras", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdControle;NumeroLacre;Id, read in that order.
    ''' </summary>
    Private Function _excluirLacresMDFeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LacresMDFeBP As LacresMDFeBP = New LacresMDFeBP(ServidorBDados, usuarioVO)
            Dim LacresMDFeBO As LacresMDFeBO = New LacresMDFeBO(LacresMDFeBP.BDados)

            ' For example, "4;AB12;1" gives viIdControle "4", viNumeroLacre "AB12" and viId "1". A
            ' semicolon inside any part would shift every later part one position.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdControle As String = vVetorChavePrimaria(0)
            Dim viNumeroLacre As String = vVetorChavePrimaria(1)
            Dim viId As String = vVetorChavePrimaria(2)

            With LacresMDFeBP
                LacresMDFeBO = ._obter(viIdControle, viNumeroLacre, viId)
            End With

            ' With no matching seal row on the server, the entry is still treated as processed.
            If Not LacresMDFeBO Is Nothing Then
                With LacresMDFeBO
                    .DefinirBDados(LacresMDFeBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' Removal uses IdSincronizacao, not the split key, so the same entry is removed
            ' whether or not a server row existed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LacresMDFe", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdOperador;IdBomba;IdLacreBomba, with three parts.
    ''' </summary>
    Private Function _excluirLacreBombaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LacreBombaBP As LacreBombaBP = New LacreBombaBP(ServidorBDados, usuarioVO)
            Dim LacreBombaBO As LacreBombaBO = New LacreBombaBO(LacreBombaBP.BDados)

            ' "2;5;30" gives operator "2", pump "5" and seal "30". A two-part value throws at
            ' index 2 before the server is queried.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdOperador As String = vVetorChavePrimaria(0)
            Dim viIdBomba As String = vVetorChavePrimaria(1)
            Dim viIdLacreBomba As String = vVetorChavePrimaria(2)

            With LacreBombaBP
                LacreBombaBO = ._obter(viIdOperador, viIdBomba, viIdLacreBomba)
            End With

            ' Only a non-Nothing result is deleted. A Nothing result still leads to local cleanup
            ' and a True return.
            If Not LacreBombaBO Is Nothing Then
                With LacreBombaBO
                    .DefinirBDados(LacreBombaBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LacreBomba", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdKardex;IdEmpresa. Both parts go to _obter in that order, so swapping them in
    ''' DsChave would look up a different row.
    ''' </summary>
    Private Function _excluirKardexServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim KardexBP As KardexBP = New KardexBP(ServidorBDados, usuarioVO)
            Dim KardexBO As KardexBO = New KardexBO(KardexBP.BDados)

            ' A DsChave of "5" alone yields a one-element array, so reading index 1 throws and the
            ' function returns False without touching the server.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdKardex As String = vVetorChavePrimaria(0)
            Dim viIdEmpresa As String = vVetorChavePrimaria(1)

            With KardexBP
                KardexBO = ._obter(viIdKardex, viIdEmpresa)
            End With

            If Not KardexBO Is Nothing Then
                With KardexBO
                    .DefinirBDados(KardexBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ' The delete runs only after the record is loaded and the flag is set. Any
                    ' exception here skips the local cleanup below.
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Kardex", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdTransferencia;QtSequSaida;QtSequEntrada. The two sequence values stay strings
    ''' until _obter.
    ''' </summary>
    Private Function _excluirItemTransferenciaAlmoxarifadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemTransferenciaAlmoxarifadoBP As ItemTransferenciaAlmoxarifadoBP = New ItemTransferenciaAlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO = New ItemTransferenciaAlmoxarifadoBO(ItemTransferenciaAlmoxarifadoBP.BDados)

            ' Index 2 must exist, so DsChave needs at least three semicolon-separated parts.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdTransferencia As String = vVetorChavePrimaria(0)
            Dim viQtSequSaida As String = vVetorChavePrimaria(1)
            Dim viQtSequEntrada As String = vVetorChavePrimaria(2)

            With ItemTransferenciaAlmoxarifadoBP
                ItemTransferenciaAlmoxarifadoBO = ._obter(viIdTransferencia, viQtSequSaida, viQtSequEntrada)
            End With

            If Not ItemTransferenciaAlmoxarifadoBO Is Nothing Then
                With ItemTransferenciaAlmoxarifadoBO
                    .DefinirBDados(ItemTransferenciaAlmoxarifadoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' The entry is removed only after the server delete or an empty lookup. On failure it
            ' stays in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemTransferenciaAlmoxarifado", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only two key parts are used here, IdTransf;QtSequEntrada, unlike the three-part
    ''' ItemTransferenciaAlmoxarifado key.
    ''' </summary>
    Private Function _excluirItemTransfEmbalagemServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemTransfEmbalagemBP As ItemTransfEmbalagemBP = New ItemTransfEmbalagemBP(ServidorBDados, usuarioVO)
            Dim ItemTransfEmbalagemBO As ItemTransfEmbalagemBO = New ItemTransfEmbalagemBO(ItemTransfEmbalagemBP.BDados)

            ' "8;1" gives transfer "8" and entry sequence "1".
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdTransf As String = vVetorChavePrimaria(0)
            Dim viQtSequEntrada As String = vVetorChavePrimaria(1)

            With ItemTransfEmbalagemBP
                ItemTransfEmbalagemBO = ._obter(viIdTransf, viQtSequEntrada)
            End With

            If Not ItemTransfEmbalagemBO Is Nothing Then
                With ItemTransfEmbalagemBO
                    .DefinirBDados(ItemTransfEmbalagemBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemTransfEmbalagem", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdReceita;QtSequInsumo;QtSequProduto, passed to _obter in the same order.
    ''' </summary>
    Private Function _excluirItemReceitaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemReceitaBP As ItemReceitaBP = New ItemReceitaBP(ServidorBDados, usuarioVO)
            Dim ItemReceitaBO As ItemReceitaBO = New ItemReceitaBO(ItemReceitaBP.BDados)

            ' Three parts are required. Extra trailing parts are ignored, and missing ones throw
            ' IndexOutOfRangeException.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdReceita As String = vVetorChavePrimaria(0)
            Dim viQtSequInsumo As String = vVetorChavePrimaria(1)
            Dim viQtSequProduto As String = vVetorChavePrimaria(2)

            With ItemReceitaBP
                ItemReceitaBO = ._obter(viIdReceita, viQtSequInsumo, viQtSequProduto)
            End With

            If Not ItemReceitaBO Is Nothing Then
                With ItemReceitaBO
                    .DefinirBDados(ItemReceitaBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' Reached after the delete or when no recipe item matched, so a True result means the
            ' entry was processed, not that a row was deleted.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemReceita", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdProducao;QtSequProduto;CdProduto. Compare it with ItemInsumoProducao, whose
    ''' third part is CdInsumo.
    ''' </summary>
    Private Function _excluirItemProduzidoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemProduzidoBP As ItemProduzidoBP = New ItemProduzidoBP(ServidorBDados, usuarioVO)
            Dim ItemProduzidoBO As ItemProduzidoBO = New ItemProduzidoBO(ItemProduzidoBP.BDados)

            ' "12;2;ABC" gives production "12", sequence "2" and product code "ABC".
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdProducao As String = vVetorChavePrimaria(0)
            Dim viQtSequProduto As String = vVetorChavePrimaria(1)
            Dim viCdProduto As String = vVetorChavePrimaria(2)

            With ItemProduzidoBP
                ItemProduzidoBO = ._obter(viIdProducao, viQtSequProduto, viCdProduto)
            End With

            If Not ItemProduzidoBO Is Nothing Then
                With ItemProduzidoBO
                    .DefinirBDados(ItemProduzidoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' Runs after the server delete, so a thrown exception above keeps the local entry for
            ' the produced item.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemProduzido", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This is the only four-part item key: IdNotaSaida;IdProduto;QtSequProduto;IcDFE. IcDFE is
    ''' part of the lookup, so two rows can differ only by it.
    ''' </summary>
    Private Function _excluirItemNotaSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemNotaSaidaBP As ItemNotaSaidaBP = New ItemNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim ItemNotaSaidaBO As ItemNotaSaidaBO = New ItemNotaSaidaBO(ItemNotaSaidaBP.BDados)

            ' A three-part DsChave throws at index 3 and is reported under ItemNotaSaida.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdNotaSaida As String = vVetorChavePrimaria(0)
            Dim viIdProduto As String = vVetorChavePrimaria(1)
            Dim viQtSequProduto As String = vVetorChavePrimaria(2)
            Dim viIcDFE As String = vVetorChavePrimaria(3)

            With ItemNotaSaidaBP
                ItemNotaSaidaBO = ._obter(viIdNotaSaida, viIdProduto, viQtSequProduto, viIcDFE)
            End With

            If Not ItemNotaSaidaBO Is Nothing Then
                With ItemNotaSaidaBO
                    .DefinirBDados(ItemNotaSaidaBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' Cleanup follows the same rule as the other tables: it runs only if no exception
            ' occurred above.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemNotaSaida", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdNotaEntrada;IdProduto;Sequencia. Unlike ItemNotaSaida, there is no IcDFE part.
    ''' </summary>
    Private Function _excluirItemNotaEntradaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemNotaEntradaBP As ItemNotaEntradaBP = New ItemNotaEntradaBP(ServidorBDados, usuarioVO)
            Dim ItemNotaEntradaBO As ItemNotaEntradaBO = New ItemNotaEntradaBO(ItemNotaEntradaBP.BDados)

            ' "40;7;1" gives note "40", product "7" and sequence "1".
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdNotaEntrada As String = vVetorChavePrimaria(0)
            Dim viIdProduto As String = vVetorChavePrimaria(1)
            Dim viSequencia As String = vVetorChavePrimaria(2)

            With ItemNotaEntradaBP
                ItemNotaEntradaBO = ._obter(viIdNotaEntrada, viIdProduto, viSequencia)
            End With

            If Not ItemNotaEntradaBO Is Nothing Then
                With ItemNotaEntradaBO
                    .DefinirBDados(ItemNotaEntradaBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemNotaEntrada", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdProducao;QtSequInsumo;CdInsumo, which mirrors the ItemProduzido function but
    ''' for consumed inputs.
    ''' </summary>
    Private Function _excluirItemInsumoProducaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ItemInsumoProducaoBP As ItemInsumoProducaoBP = New ItemInsumoProducaoBP(ServidorBDados, usuarioVO)
            Dim ItemInsumoProducaoBO As ItemInsumoProducaoBO = New ItemInsumoProducaoBO(ItemInsumoProducaoBP.BDados)

            ' Three parts are required. Fewer throw before the server is queried, so nothing is
            ' deleted and the local entry remains.
            Dim vVetorChavePrimaria() As String = SincronizacaoBO.DsChave.Split(";")
            Dim viIdProducao As String = vVetorChavePrimaria(0)
            Dim viQtSequInsumo As String = vVetorChavePrimaria(1)
            Dim viCdInsumo As String = vVetorChavePrimaria(2)

            With ItemInsumoProducaoBP
                ItemInsumoProducaoBO = ._obter(viIdProducao, viQtSequInsumo, viCdInsumo)
            End With

            If Not ItemInsumoProducaoBO Is Nothing Then
                With ItemInsumoProducaoBO
                    .DefinirBDados(ItemInsumoProducaoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' This is the last step before returning True. An exception here still goes to the
            ' Catch below and returns False.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ItemInsumoProducao", ex.Message, Enumerador.AndamentoProcessamento.ComErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
