' Applies deletions received through synchronization to the local database, one table per method,
' each driven by a SincronizacaoBO whose DsChave holds the record's key fields joined by
' semicolons. Every method takes the same path: split the key, look the record up through the
' table's BP with _obter, and if found, rebind it to LocalBDados, reload it with _consultar, set
' IcSincronizando and call _excluir. Afterwards the matching synchronization entry is removed
' through _excluirSincronizacaoServidor, whether or not the record existed locally. Any exception
' stops the method, raises Andamento with an Erro status and the table name, writes the error to
' the text log and returns False. Success returns True without raising any event.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

#Region "Excluir"

    ''' <summary>
    ''' Deletes a local PagamentoDeConta keyed by company, supplier and payment id.
    ''' QtTotalDeRegistro and QtRegistroProcessado are only forwarded to the Andamento event on
    ''' failure, so this method never changes the caller's progress counts.
    ''' </summary>
    Private Function _excluirPagamentoDeContaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objPagamentoDeContaBP As New PagamentoDeContaBP(LocalBDados, usuarioVO)
            Dim objPagamentoDeContaBO As New PagamentoDeContaBO(LocalBDados)

            ' DsChave must hold at least three semicolon-separated parts in the order company,
            ' supplier, payment. For example, "1;20;300" gives IdEmpresa "1", IdFornecedor "20"
            ' and IdPagamentoConta "300". Fewer parts throw IndexOutOfRangeException, which the
            ' Catch turns into a False result. Extra parts are ignored, and an empty part stays an
            ' empty string.
            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdFornecedor As String = dadosChave(1)
            Dim IdPagamentoConta As String = dadosChave(2)

            ' The object built with New above is replaced by whatever _obter returns. A Nothing
            ' result is treated as the record already being absent locally, and only the
            ' synchronization entry is then cleared.
            objPagamentoDeContaBO = objPagamentoDeContaBP._obter(IdEmpresa, IdFornecedor, IdPagamentoConta)

            If Not objPagamentoDeContaBO Is Nothing Then
                ' DefinirBDados is called on the returned object before _consultar and _excluir,
                ' so both the reload and the deletion act on LocalBDados.
                objPagamentoDeContaBO.DefinirBDados(LocalBDados)
                objPagamentoDeContaBO._consultar()
                ' Set after the reload and immediately before _excluir, so the deletion is carried
                ' out with the object marked as part of synchronization.
                objPagamentoDeContaBO.IcSincronizando = True
                objPagamentoDeContaBO._excluir()
            End If

            ' Runs even when no local record was found, so a deletion for a row this database
            ' never had still clears its entry. If this call throws, the local row is already
            ' deleted, but the method returns False and the entry remains. On a later pass where
            ' _obter returns Nothing, only this call would repeat.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The message names the table so the listener can tell which deletion failed.
            ' QtRegistroProcessado is reported unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PagamentoDeConta", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' The event is raised before logging. An exception thrown by an Andamento handler
            ' would escape the Catch, skipping both this log write and the False return.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local Pagamento keyed by two parts, company then payment id. For example, "5;77"
    ''' gives IdEmpresa "5" and IdPagamento "77".
    ''' </summary>
    Private Function _excluirPagamentoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objPagamentoBP As New PagamentoBP(LocalBDados, usuarioVO)
            Dim objPagamentoBO As New PagamentoBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdPagamento As String = dadosChave(1)

            ' Lookup uses only the two key fields. A missing record skips straight to clearing the
            ' synchronization entry.
            objPagamentoBO = objPagamentoBP._obter(IdEmpresa, IdPagamento)

            If Not objPagamentoBO Is Nothing Then
                objPagamentoBO.DefinirBDados(LocalBDados)
                objPagamentoBO._consultar()
                objPagamentoBO.IcSincronizando = True
                objPagamentoBO._excluir()
            End If

            ' Same ordering as the other deletions: local delete first, then the synchronization
            ' entry, so a failure here leaves the entry in place for another attempt.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Pagamento", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local PAFECF record using a two-part key of company and PAF id. The local
    ''' variables reuse the class names PAFECFBP and PAFECFBO, so inside this method those names
    ''' refer to the instances.
    ''' </summary>
    Private Function _excluirPAFECFLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PAFECFBP As New PAFECFBP(LocalBDados, usuarioVO)
            Dim PAFECFBO As New PAFECFBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdPAF As String = dadosChave(1)

            ' With "3;9", _obter receives IdEmpresa "3" and IdPAF "9". A key without a semicolon
            ' fails at the second index and returns False.
            PAFECFBO = PAFECFBP._obter(IdEmpresa, IdPAF)

            If Not PAFECFBO Is Nothing Then
                PAFECFBO.DefinirBDados(LocalBDados)
                PAFECFBO._consultar()
                PAFECFBO.IcSincronizando = True
                PAFECFBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PAFECF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local inventory observation keyed by company, stock location and inventory date.
    ''' </summary>
    Private Function _excluirObservacaoInventarioEstoqueLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objObservacaoInventarioEstoqueBP As New ObservacaoInventarioEstoqueBP(LocalBDados, usuarioVO)
            Dim objObservacaoInventarioEstoqueBO As New ObservacaoInventarioEstoqueBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdLocalEstoque As String = dadosChave(1)
            ' The date part is kept as text exactly as it appears in DsChave and passed to _obter
            ' unparsed, so its format must match what _obter expects.
            Dim DtInventario As String = dadosChave(2)

            ' With "1;4;2020-01-31", the lookup gets IdEmpresa "1", IdLocalEstoque "4" and
            ' DtInventario "2020-01-31".
            objObservacaoInventarioEstoqueBO = objObservacaoInventarioEstoqueBP._obter(IdEmpresa, IdLocalEstoque, DtInventario)

            If Not objObservacaoInventarioEstoqueBO Is Nothing Then
                objObservacaoInventarioEstoqueBO.DefinirBDados(LocalBDados)
                objObservacaoInventarioEstoqueBO._consultar()
                objObservacaoInventarioEstoqueBO.IcSincronizando = True
                objObservacaoInventarioEstoqueBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ObservacaoInventarioEstoque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local outgoing note keyed by company, series and note number, in that order within
    ''' DsChave.
    ''' </summary>
    Private Function _excluirNotaSaidaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objNotaSaidaBP As New NotaSaidaBP(LocalBDados, usuarioVO)
            Dim objNotaSaidaBO As New NotaSaidaBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdSerie As String = dadosChave(1)
            Dim IdNumeroNota As String = dadosChave(2)

            ' A key such as "1;A;1500" passes IdSerie "A" and IdNumeroNota "1500" as strings,
            ' leaving any numeric conversion to _obter.
            objNotaSaidaBO = objNotaSaidaBP._obter(IdEmpresa, IdSerie, IdNumeroNota)

            If Not objNotaSaidaBO Is Nothing Then
                objNotaSaidaBO.DefinirBDados(LocalBDados)
                objNotaSaidaBO._consultar()
                objNotaSaidaBO.IcSincronizando = True
                objNotaSaidaBO._excluir()
            End If

            ' Cleared after the local deletion, or alone when the note is not found.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NotaSaida", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local incoming note. Unlike the outgoing note, its key also carries the supplier,
    ''' giving four parts: company, supplier, series, number.
    ''' </summary>
    Private Function _excluirNotaEntradaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objNotaEntradaBP As New NotaEntradaBP(LocalBDados, usuarioVO)
            Dim objNotaEntradaBO As New NotaEntradaBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdFornecedor As String = dadosChave(1)
            Dim IdSerie As String = dadosChave(2)
            Dim IdNumeroNota As String = dadosChave(3)

            ' "1;20;A;1500" maps to IdEmpresa "1", IdFornecedor "20", IdSerie "A" and IdNumeroNota
            ' "1500". With only three parts, as an outgoing-note key would have, index 3 throws
            ' and the method returns False.
            objNotaEntradaBO = objNotaEntradaBP._obter(IdEmpresa, IdFornecedor, IdSerie, IdNumeroNota)

            If Not objNotaEntradaBO Is Nothing Then
                objNotaEntradaBO.DefinirBDados(LocalBDados)
                objNotaEntradaBO._consultar()
                objNotaEntradaBO.IcSincronizando = True
                objNotaEntradaBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NotaEntrada", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local NfeMDFe link keyed by company, then the NFe key, then the MDFe key.
    ''' </summary>
    Private Function _excluirNfeMDFeLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objNfeMDFeBP As New NfeMDFeBP(LocalBDados, usuarioVO)
            Dim objNfeMDFeBO As New NfeMDFeBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdChaveNFe As String = dadosChave(1)
            Dim IdChaveMDFe As String = dadosChave(2)

            ' Both document keys are passed as strings from the split. No length or format check
            ' happens here, so a malformed key only shows up as a Nothing result or an exception
            ' from _obter.
            objNfeMDFeBO = objNfeMDFeBP._obter(IdEmpresa, IdChaveNFe, IdChaveMDFe)

            If Not objNfeMDFeBO Is Nothing Then
                objNfeMDFeBO.DefinirBDados(LocalBDados)
                objNfeMDFeBO._consultar()
                objNfeMDFeBO.IcSincronizando = True
                objNfeMDFeBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NfeMDFe", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local NFeCTe record using a five-part key: company, note key, tomador, tomador
    ''' type and note type.
    ''' </summary>
    Private Function _excluirNFeCTeLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NFeCTeBP As New NFeCTeBP(LocalBDados, usuarioVO)
            Dim NFeCTeBO As New NFeCTeBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdChaveNota As String = dadosChave(1)
            Dim IdTomador As String = dadosChave(2)
            Dim IdTipoTomador As String = dadosChave(3)
            Dim IdTipoNota As String = dadosChave(4)

            ' All five parts are required. For example, "1;K;7;2;1" passes IdChaveNota "K",
            ' IdTomador "7", IdTipoTomador "2" and IdTipoNota "1", and any shorter key fails at
            ' the first missing index.
            NFeCTeBO = NFeCTeBP._obter(IdEmpresa, IdChaveNota, IdTomador, IdTipoTomador, IdTipoNota)

            If Not NFeCTeBO Is Nothing Then
                NFeCTeBO.DefinirBDados(LocalBDados)
                NFeCTeBO._consultar()
                NFeCTeBO.IcSincronizando = True
                NFeCTeBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NFeCTe", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a single product line of a price negotiation, keyed by company, negotiation id and
    ''' product id.
    ''' </summary>
    Private Function _excluirNegociacaoDePrecoProdutoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objNegociacaoDePrecoProdutoBP As New NegociacaoDePrecoProdutoBP(LocalBDados, usuarioVO)
            Dim objNegociacaoDePrecoProdutoBO As New NegociacaoDePrecoProdutoBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdNegociacaoDePreco As String = dadosChave(1)
            Dim IdProduto As String = dadosChave(2)

            ' With "1;8;300", only product 300 of negotiation 8 is looked up. This method deletes
            ' only that line and does not touch the NegociacaoDePreco header.
            objNegociacaoDePrecoProdutoBO = objNegociacaoDePrecoProdutoBP._obter(IdEmpresa, IdNegociacaoDePreco, IdProduto)

            If Not objNegociacaoDePrecoProdutoBO Is Nothing Then
                objNegociacaoDePrecoProdutoBO.DefinirBDados(LocalBDados)
                objNegociacaoDePrecoProdutoBO._consultar()
                objNegociacaoDePrecoProdutoBO.IcSincronizando = True
                objNegociacaoDePrecoProdutoBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NegociacaoDePrecoProduto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a price negotiation header keyed by company and negotiation id only. It is
    ''' independent of the product-line deletion above, and this method does not call it.
    ''' </summary>
    Private Function _excluirNegociacaoDePrecoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objNegociacaoDePrecoBP As New NegociacaoDePrecoBP(LocalBDados, usuarioVO)
            Dim objNegociacaoDePrecoBO As New NegociacaoDePrecoBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dadosChave(0)
            Dim IdNegociacaoDePreco As String = dadosChave(1)

            ' With "1;8", only the header is fetched and deleted through its own BO. Any effect on
            ' product lines depends on NegociacaoDePrecoBO._excluir.
            objNegociacaoDePrecoBO = objNegociacaoDePrecoBP._obter(IdEmpresa, IdNegociacaoDePreco)

            If Not objNegociacaoDePrecoBO Is Nothing Then
                objNegociacaoDePrecoBO.DefinirBDados(LocalBDados)
                objNegociacaoDePrecoBO._consultar()
                objNegociacaoDePrecoBO.IcSincronizando = True
                objNegociacaoDePrecoBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NegociacaoDePreco", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local NCM sub-position/CEST link. The first key part is IdTabelaIBPT rather than a
    ''' company, giving four parts: table, CEST, sub-position, sequential code.
    ''' </summary>
    Private Function _excluirNCMSubPosicaoCESTLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NCMSubPosicaoCESTBP As New NCMSubPosicaoCESTBP(LocalBDados, usuarioVO)
            Dim NCMSubPosicaoCESTBO As New NCMSubPosicaoCESTBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTabelaIBPT As String = dadosChave(0)
            Dim IdCEST As String = dadosChave(1)
            Dim IdNCMSubPosicao As String = dadosChave(2)
            Dim IdCodigoSequencial As String = dadosChave(3)

            ' For example, "10;0100100;010101;1" passes IdTabelaIBPT "10", IdCEST "0100100",
            ' IdNCMSubPosicao "010101" and IdCodigoSequencial "1", unchanged as strings.
            NCMSubPosicaoCESTBO = NCMSubPosicaoCESTBP._obter(IdTabelaIBPT, IdCEST, IdNCMSubPosicao, IdCodigoSequencial)

            If Not NCMSubPosicaoCESTBO Is Nothing Then
                NCMSubPosicaoCESTBO.DefinirBDados(LocalBDados)
                NCMSubPosicaoCESTBO._consultar()
                NCMSubPosicaoCESTBO.IcSincronizando = True
                NCMSubPosicaoCESTBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMSubPosicaoCEST", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local NCM sub-position keyed by IBPT table, NCM and sub-position, three parts with
    ''' no company field.
    ''' </summary>
    Private Function _excluirNCMSubPosicaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NCMSubPosicaoBP As New NCMSubPosicaoBP(LocalBDados, usuarioVO)
            Dim NCMSubPosicaoBO As New NCMSubPosicaoBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTabelaIBPT As String = dadosChave(0)
            Dim IdNCM As String = dadosChave(1)
            Dim IdNCMSubPosicao As String = dadosChave(2)

            ' The three values go to _obter in the same order they appear in DsChave, so a key
            ' written in another order would look up a different or non-existent row.
            NCMSubPosicaoBO = NCMSubPosicaoBP._obter(IdTabelaIBPT, IdNCM, IdNCMSubPosicao)

            If Not NCMSubPosicaoBO Is Nothing Then
                NCMSubPosicaoBO.DefinirBDados(LocalBDados)
                NCMSubPosicaoBO._consultar()
                NCMSubPosicaoBO.IcSincronizando = True
                NCMSubPosicaoBO._excluir()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMSubPosicao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local NCM sub-item/CEST link with the longest key in this group, six parts: table,
    ''' CEST, sub-position, sequential code, sub-item and sub-item sequential code.
    ''' </summary>
    Private Function _excluirNCMSubItemCESTLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NCMSubItemCESTBP As New NCMSubItemCESTBP(LocalBDados, usuarioVO)
            Dim NCMSubItemCESTBO As New NCMSubItemCESTBO(LocalBDados)

            Dim dadosChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTabelaIBPT As String = dadosChave(0)
            Dim IdCEST As String = dadosChave(1)
            Dim IdNCMSubPosicao As String = dadosChave(2)
            Dim IdCodigoSequencial As String = dadosChave(3)
            Dim IdNCMSubItem As String = dadosChave(4)
            Dim IdCodigoSequencialSubItem As String = dadosChave(5)

            ' The first four parts match the NCMSubPosicaoCEST key layout, and the last two
            ' identify the sub-item. A key with only those first four parts throws at index 4 and
            ' returns False.
            NCMSubItemCESTBO = NCMSubItemCESTBP._obter(IdTabelaIBPT, IdCEST, IdNCMSubPosicao, IdCodigoSequencial, IdNCMSubItem, IdCodigoSequencialSubItem)

            If Not NCMSubItemCESTBO Is Nothing Then
                NCMSubItemCESTBO.DefinirBDados(LocalBDados)
                NCMSubItemCESTBO._consultar()
                NCMSubItemCESTBO.IcSincronizando = True
                NCMSubItemCESTBO._excluir()
            End If

            ' Reached only if every step above completed. Any failure before it leaves the
            ' synchronization entry untouched.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMSubItemCEST", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

End Class
