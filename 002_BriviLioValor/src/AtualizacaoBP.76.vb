' Applies deletions recorded on the server's sync queue to the local database, with one private
' method per table and one queue entry per call. Each method splits the entry's DsChave on ';'
' into positional key fields and uses a BP built on LocalBDados to find the row with _obter. When
' a row comes back, it rebinds the row to LocalBDados, reloads it with _consultar, sets
' IcSincronizando and calls _excluir. Only after that local step finishes does it call
' _excluirSincronizacaoServidor with the entry's IdSincronizacao. Any exception is caught inside
' the method, reported through the Andamento event and the text log, and returned as False.
#Region "Imports"

Imports System.Transactions

Imports BriviLio.Valor.Comum.UtilitarioWeb
Imports BriviLio.Valor.Comum

Imports Newtonsoft.Json

#End Region

Partial Public Class AtualizacaoBP

#Region "Sincronizar Local"

#Region "Excluir"

    ''' <summary>
    ''' Deletes one local ProdutoIntegracao row named by a server sync entry, then clears that
    ''' entry. DsChave holds company id;product id. Returns True once the entry is cleared and False
    ''' if any step throws.
    ''' </summary>
    Private Function _excluirProdutoIntegracaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        ' The Try covers parsing, lookup, local delete and server clear alike, so an error at any
        ' of these stages takes the same Catch path and gives the same False result.
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdProdutoStr As String

            ' The BP receives both LocalBDados and usuarioVO, so the _obter lookup below runs
            ' through the local database connection.
            Dim vProdutoIntegracaoBP As ProdutoIntegracaoBP = New ProdutoIntegracaoBP(LocalBDados, usuarioVO)
            Dim vProdutoIntegracaoBO As ProdutoIntegracaoBO = New ProdutoIntegracaoBO(LocalBDados)

            ' Split on ';' keeps empty fields and ignores extra ones. A key with fewer than two
            ' fields throws IndexOutOfRangeException, and the Catch reports it as an error with
            ' the server entry left pending. For example, "1;250" gives company "1" and product
            ' "250".
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdProdutoStr = vDadoSincronizacao(1)

            ' The key parts are not parsed or validated here; they go to _obter as the raw split
            ' strings.
            vProdutoIntegracaoBO = vProdutoIntegracaoBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdProdutoStr)

            ' Nothing means there is no local row for this key. The delete is skipped, but the
            ' method still succeeds and clears the server entry.
            If Not vProdutoIntegracaoBO Is Nothing Then
                ' The looked-up object is pointed at LocalBDados before it is reloaded and
                ' deleted, so both steps use the local database.
                vProdutoIntegracaoBO.DefinirBDados(LocalBDados)
                vProdutoIntegracaoBO._consultar()
                ' Set after _consultar and just before _excluir, so the reload runs first and the
                ' delete sees the flag set.
                vProdutoIntegracaoBO.IcSincronizando = True
                ' If _excluir throws, control jumps to the Catch before the server entry is
                ' touched, so that entry stays on the server.
                vProdutoIntegracaoBO._excluir()
            End If

            ' Reached only when the lookup and delete did not throw, so a failed local delete
            ' leaves the server entry pending. A row already absent locally still clears the
            ' entry, because a missing row counts as deleted. If this call throws, the local row
            ' is already gone and the method still returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' Two outcomes reach this line and both return True: a row that was deleted locally,
            ' or no local row at all.
            Return True

        Catch ex As Exception
            ' Andamento is raised here only on failure, with the counts passed through unchanged.
            ' Success reports nothing from this method.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' The event is raised first and the log is written second. Both carry ex.Message, but
            ' only the log also receives the exception object itself.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Returning False instead of rethrowing keeps the exception from reaching the caller
            ' of this method.
            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProdutoImportacaoVendaECF. DsChave is company;DeECF;product ECF id, for
    ''' example "1;A;77". Fewer than three fields fails and leaves the entry pending.
    ''' </summary>
    Private Function _excluirProdutoImportacaoVendaECFLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vDeECFStr As String
            Dim vIdProdutoECFStr As String

            Dim vProdutoImportacaoVendaECFBP As ProdutoImportacaoVendaECFBP = New ProdutoImportacaoVendaECFBP(LocalBDados, usuarioVO)
            Dim vProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO = New ProdutoImportacaoVendaECFBO(LocalBDados)

            ' "1;A;77" yields three elements. "1;A" yields two, so the read of index 2 below
            ' throws, and the Catch turns that into False.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            ' The ECF field stays as text, so "A" reaches _obter exactly as it was sent, including
            ' any surrounding spaces.
            vDeECFStr = vDadoSincronizacao(1)
            vIdProdutoECFStr = vDadoSincronizacao(2)

            ' The arguments follow the key's own order: company, ECF, then product ECF id.
            vProdutoImportacaoVendaECFBO = vProdutoImportacaoVendaECFBP._obter( _
                                        vIdEmpresaStr, _
                                        vDeECFStr, _
                                        vIdProdutoECFStr)

            ' A missing local row is not an error here. The delete is skipped and the entry is
            ' still cleared below.
            If Not vProdutoImportacaoVendaECFBO Is Nothing Then
                vProdutoImportacaoVendaECFBO.DefinirBDados(LocalBDados)
                vProdutoImportacaoVendaECFBO._consultar()
                vProdutoImportacaoVendaECFBO.IcSincronizando = True
                vProdutoImportacaoVendaECFBO._excluir()
            End If

            ' This line is reached only when a found row was deleted without error or when no row
            ' was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The step text names ProdutoImportacaoVendaECF, so a progress listener can tell which
            ' table failed. The two counts come straight from the parameters.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoImportacaoVendaECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProdutoFornecedor. DsChave is company;product;supplier code, so "1;250;F9"
    ''' looks up supplier code "F9". Fields are positional, so swapping product and supplier would
    ''' look up a different row.
    ''' </summary>
    Private Function _excluirProdutoFornecedorLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdProdutoStr As String
            Dim vCodigoFornecedorStr As String

            Dim vProdutoFornecedorBP As ProdutoFornecedorBP = New ProdutoFornecedorBP(LocalBDados, usuarioVO)
            Dim vProdutoFornecedorBO As ProdutoFornecedorBO = New ProdutoFornecedorBO(LocalBDados)

            ' A trailing ';', as in "1;250;", gives an empty third element. Supplier code "" then
            ' goes to _obter instead of failing here.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdProdutoStr = vDadoSincronizacao(1)
            ' Index 2 throws for a two-field key such as "1;250". The Catch then returns False and
            ' leaves the entry on the server.
            vCodigoFornecedorStr = vDadoSincronizacao(2)

            ' The supplier code is passed third, after company and product, which matches the key
            ' order.
            vProdutoFornecedorBO = vProdutoFornecedorBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdProdutoStr, _
                                        vCodigoFornecedorStr)

            If Not vProdutoFornecedorBO Is Nothing Then
                vProdutoFornecedorBO.DefinirBDados(LocalBDados)
                vProdutoFornecedorBO._consultar()
                vProdutoFornecedorBO.IcSincronizando = True
                vProdutoFornecedorBO._excluir()
            End If

            ' The server entry is cleared only once this table's local step has finished without
            ' an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' A failure is reported under the ProdutoFornecedor label whether it came from
            ' parsing, lookup, delete or the server clear.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoFornecedor", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProdutoEmInventarioDeEstoque. DsChave is company;product;inventory item id,
    ''' for example "1;250;12".
    ''' </summary>
    Private Function _excluirProdutoEmInventarioDeEstoqueLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdProdutoStr As String
            Dim vIdProdutoEmInventarioStr As String

            Dim vProdutoEmInventarioDeEstoqueBP As ProdutoEmInventarioDeEstoqueBP = New ProdutoEmInventarioDeEstoqueBP(LocalBDados, usuarioVO)
            Dim vProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO = New ProdutoEmInventarioDeEstoqueBO(LocalBDados)

            ' "1;250;12" splits into three elements. Extra fields, as in "1;250;12;9", are ignored
            ' because only indexes 0 to 2 are read.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdProdutoStr = vDadoSincronizacao(1)
            ' The inventory item id is the third field. With only two fields this read throws and
            ' the entry stays pending.
            vIdProdutoEmInventarioStr = vDadoSincronizacao(2)

            ' All three parts reach _obter as raw strings, so "012" and "12" are passed as
            ' distinct values, and any conversion is left to _obter.
            vProdutoEmInventarioDeEstoqueBO = vProdutoEmInventarioDeEstoqueBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdProdutoStr, _
                                        vIdProdutoEmInventarioStr)

            ' When _obter returns Nothing for these three parts, no delete runs and the method
            ' still returns True.
            If Not vProdutoEmInventarioDeEstoqueBO Is Nothing Then
                vProdutoEmInventarioDeEstoqueBO.DefinirBDados(LocalBDados)
                vProdutoEmInventarioDeEstoqueBO._consultar()
                vProdutoEmInventarioDeEstoqueBO.IcSincronizando = True
                vProdutoEmInventarioDeEstoqueBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names ProdutoEmInventarioDeEstoque, and the Erro status marks this
            ' entry as failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoEmInventarioDeEstoque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProdutoANP with a single-field key. Anything after the first ';' is ignored,
    ''' so "42;x" looks up "42".
    ''' </summary>
    Private Function _excluirProdutoANPLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdProdutoANPStr As String

            Dim vProdutoANPBP As ProdutoANPBP = New ProdutoANPBP(LocalBDados, usuarioVO)
            Dim vProdutoANPBO As ProdutoANPBO = New ProdutoANPBO(LocalBDados)

            ' An empty DsChave still splits into one empty element, so "" reaches _obter instead
            ' of throwing here. A Nothing DsChave throws a NullReferenceException, which lands in
            ' the Catch.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            ' Only index 0 is read, so unlike the multi-field tables, no key length can make this
            ' line throw.
            vIdProdutoANPStr = vDadoSincronizacao(0)

            vProdutoANPBO = vProdutoANPBP._obter( _
                                        vIdProdutoANPStr)

            ' A single-field key that matches no local row skips the delete, and the entry is
            ' still cleared.
            If Not vProdutoANPBO Is Nothing Then
                vProdutoANPBO.DefinirBDados(LocalBDados)
                vProdutoANPBO._consultar()
                vProdutoANPBO.IcSincronizando = True
                vProdutoANPBO._excluir()
            End If

            ' The ProdutoANP row is already gone by this point, so a failure here returns False
            ' with the local delete kept.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names ProdutoANP. The counts are passed unchanged from the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoANP", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProdutoPermitidoCentroDeCustoCliente with four fields: company;product;cost
    ''' centre;client. For example, "1;250;3;88" gives client "88". A key with three fields fails
    ''' and leaves the entry pending.
    ''' </summary>
    Private Function _excluirProdutoPermitidoCentroDeCustoClienteLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdProdutoStr As String
            Dim vIdCentroDeCustoStr As String
            Dim vIdClienteStr As String

            Dim vProdutoPermitidoCentroDeCustoClienteBP As ProdutoPermitidoCentroDeCustoClienteBP = New ProdutoPermitidoCentroDeCustoClienteBP(LocalBDados, usuarioVO)
            Dim vProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO = New ProdutoPermitidoCentroDeCustoClienteBO(LocalBDados)

            ' "1;250;3;88" gives four elements, at indexes 0 to 3.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdProdutoStr = vDadoSincronizacao(1)
            vIdCentroDeCustoStr = vDadoSincronizacao(2)
            ' The client is at index 3. For a three-field key this is the first read to throw,
            ' after the other three have been assigned.
            vIdClienteStr = vDadoSincronizacao(3)

            ' The four strings go to _obter in key order: company, product, cost centre, client.
            vProdutoPermitidoCentroDeCustoClienteBO = vProdutoPermitidoCentroDeCustoClienteBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdProdutoStr, _
                                        vIdCentroDeCustoStr, _
                                        vIdClienteStr)

            ' If _obter returns Nothing for these four parts, the entry is cleared with no local
            ' delete.
            If Not vProdutoPermitidoCentroDeCustoClienteBO Is Nothing Then
                vProdutoPermitidoCentroDeCustoClienteBO.DefinirBDados(LocalBDados)
                vProdutoPermitidoCentroDeCustoClienteBO._consultar()
                vProdutoPermitidoCentroDeCustoClienteBO.IcSincronizando = True
                vProdutoPermitidoCentroDeCustoClienteBO._excluir()
            End If

            ' Clearing happens only after the four-part lookup and any delete have finished
            ' without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names ProdutoPermitidoCentroDeCustoCliente. The Catch also covers
            ' a short key that fails at the split reads.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoPermitidoCentroDeCustoCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for Produto. DsChave is company;product, for example "1;250".
    ''' </summary>
    Private Function _excluirProdutoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdProdutoStr As String

            Dim vProdutoBP As ProdutoBP = New ProdutoBP(LocalBDados, usuarioVO)
            Dim vProdutoBO As ProdutoBO = New ProdutoBO(LocalBDados)

            ' "1;250" gives company "1" and product "250". A bare "250" has one element, so the
            ' read of index 1 throws.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdProdutoStr = vDadoSincronizacao(1)

            ' The key shape is the same as for ProdutoIntegracao, but the lookup goes through
            ' ProdutoBP.
            vProdutoBO = vProdutoBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdProdutoStr)

            If Not vProdutoBO Is Nothing Then
                vProdutoBO.DefinirBDados(LocalBDados)
                vProdutoBO._consultar()
                vProdutoBO.IcSincronizando = True
                ' If _excluir throws, the Catch reports "Exclusão Local da Tabela Produto" and the
                ' server entry remains.
                vProdutoBO._excluir()
            End If

            ' The server entry is cleared whether or not a local Produto row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Produto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProducaoProduto. DsChave is company;ProducaoProduto id.
    ''' </summary>
    Private Function _excluirProducaoProdutoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdProducaoProdutoStr As String

            Dim vProducaoProdutoBP As ProducaoProdutoBP = New ProducaoProdutoBP(LocalBDados, usuarioVO)
            Dim vProducaoProdutoBO As ProducaoProdutoBO = New ProducaoProdutoBO(LocalBDados)

            ' For the key "1;30", company is "1" and the ProducaoProduto id is "30". A third field
            ' would be ignored.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdProducaoProdutoStr = vDadoSincronizacao(1)

            vProducaoProdutoBO = vProducaoProdutoBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdProducaoProdutoStr)

            ' A Nothing result means no local ProducaoProduto row matches. The entry is still
            ' cleared and the method returns True.
            If Not vProducaoProdutoBO Is Nothing Then
                vProducaoProdutoBO.DefinirBDados(LocalBDados)
                vProducaoProdutoBO._consultar()
                vProducaoProdutoBO.IcSincronizando = True
                vProducaoProdutoBO._excluir()
            End If

            ' An exception before this line leaves the server entry in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names ProducaoProduto, and the Erro status marks the entry as
            ' failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProducaoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for ProcessoContaGerencial. The key is one process id, and extra fields are
    ''' ignored.
    ''' </summary>
    Private Function _excluirProcessoContaGerencialLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdProcessoStr As String

            Dim vProcessoContaGerencialBP As ProcessoContaGerencialBP = New ProcessoContaGerencialBP(LocalBDados, usuarioVO)
            Dim vProcessoContaGerencialBO As ProcessoContaGerencialBO = New ProcessoContaGerencialBO(LocalBDados)

            ' No company field is read for this table. The first field alone identifies the
            ' process, so "5;1" looks up "5".
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdProcessoStr = vDadoSincronizacao(0)

            vProcessoContaGerencialBO = vProcessoContaGerencialBP._obter( _
                                        vIdProcessoStr)

            ' The delete runs only when _obter returns an object for that single id.
            If Not vProcessoContaGerencialBO Is Nothing Then
                vProcessoContaGerencialBO.DefinirBDados(LocalBDados)
                vProcessoContaGerencialBO._consultar()
                vProcessoContaGerencialBO.IcSincronizando = True
                vProcessoContaGerencialBO._excluir()
            End If

            ' This call is reached only after the local delete has finished without an exception,
            ' or when no local row was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names ProcessoContaGerencial. The counts come from the parameters
            ' unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProcessoContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for PrecoProduto. DsChave is company;price id.
    ''' </summary>
    Private Function _excluirPrecoProdutoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdPrecoProdutoStr As String

            Dim vPrecoProdutoBP As PrecoProdutoBP = New PrecoProdutoBP(LocalBDados, usuarioVO)
            Dim vPrecoProdutoBO As PrecoProdutoBO = New PrecoProdutoBO(LocalBDados)

            ' "1;8" gives company "1" and price id "8". A key without ';' fails at the index 1
            ' read.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdPrecoProdutoStr = vDadoSincronizacao(1)

            ' Both parts are passed as text in key order: company first, then price id.
            vPrecoProdutoBO = vPrecoProdutoBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdPrecoProdutoStr)

            ' If no local PrecoProduto row matches, the delete is skipped and the entry still
            ' counts as done.
            If Not vPrecoProdutoBO Is Nothing Then
                vPrecoProdutoBO.DefinirBDados(LocalBDados)
                vPrecoProdutoBO._consultar()
                vPrecoProdutoBO.IcSincronizando = True
                vPrecoProdutoBO._excluir()
            End If

            ' The entry is removed from the server queue only after the local step has succeeded.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names PrecoProduto, and the method returns False right after
            ' logging.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PrecoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for PonVen. DsChave is company;PonVen id.
    ''' </summary>
    Private Function _excluirPonVenLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdPonVenStr As String

            Dim vPonVenBP As PonVenBP = New PonVenBP(LocalBDados, usuarioVO)
            Dim vPonVenBO As PonVenBO = New PonVenBO(LocalBDados)

            ' "1;4" gives company "1" and PonVen id "4". Fields after the second are ignored.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdPonVenStr = vDadoSincronizacao(1)

            ' The lookup runs through PonVenBP, which was built on LocalBDados.
            vPonVenBO = vPonVenBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdPonVenStr)

            If Not vPonVenBO Is Nothing Then
                vPonVenBO.DefinirBDados(LocalBDados)
                vPonVenBO._consultar()
                vPonVenBO.IcSincronizando = True
                ' IcSincronizando is set on this object just before _excluir, as in every method
                ' in this region.
                vPonVenBO._excluir()
            End If

            ' A missing local PonVen row still leads to this clear, so the entry does not stay
            ' pending.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names PonVen. Any exception from the split through the server
            ' clear ends up here.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PonVen", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for PontoFuncionario. DsChave is company;employee;DtPonto. The third field goes to
    ''' _obter as text with no checks here, so the key must carry it in a form _obter accepts.
    ''' </summary>
    Private Function _excluirPontoFuncionarioLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdEmpresaStr As String
            Dim vIdFuncionarioStr As String
            Dim vDtPontoStr As String

            Dim vPontoFuncionarioBP As PontoFuncionarioBP = New PontoFuncionarioBP(LocalBDados, usuarioVO)
            Dim vPontoFuncionarioBO As PontoFuncionarioBO = New PontoFuncionarioBO(LocalBDados)

            ' The split happens at every ';', so a DtPonto value that contains ';' would be cut,
            ' and only its first piece would be read below.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdEmpresaStr = vDadoSincronizacao(0)
            vIdFuncionarioStr = vDadoSincronizacao(1)
            ' If the key has only two fields, this read throws and the Catch returns False, which
            ' leaves the entry pending.
            vDtPontoStr = vDadoSincronizacao(2)

            ' The date goes as the third argument, as text straight from the key. No culture or
            ' format conversion happens in this method.
            vPontoFuncionarioBO = vPontoFuncionarioBP._obter( _
                                        vIdEmpresaStr, _
                                        vIdFuncionarioStr, _
                                        vDtPontoStr)

            ' If _obter finds no row for company, employee and date, nothing is deleted and the
            ' entry is still cleared.
            If Not vPontoFuncionarioBO Is Nothing Then
                vPontoFuncionarioBO.DefinirBDados(LocalBDados)
                vPontoFuncionarioBO._consultar()
                vPontoFuncionarioBO.IcSincronizando = True
                vPontoFuncionarioBO._excluir()
            End If

            ' The server entry is cleared only after the PontoFuncionario step has finished
            ' without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names PontoFuncionario. A date that _obter rejects by throwing is
            ' reported here.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PontoFuncionario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for PessoaIntegracao. The key is one id, and extra fields are ignored.
    ''' </summary>
    Private Function _excluirPessoaIntegracaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdPessoaIntegracaoStr As String

            Dim vPessoaIntegracaoBP As PessoaIntegracaoBP = New PessoaIntegracaoBP(LocalBDados, usuarioVO)
            Dim vPessoaIntegracaoBO As PessoaIntegracaoBO = New PessoaIntegracaoBO(LocalBDados)

            ' "7" and "7;x" both yield "7" at index 0.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdPessoaIntegracaoStr = vDadoSincronizacao(0)

            ' The single id is passed as text, and no company part is involved for this table.
            vPessoaIntegracaoBO = vPessoaIntegracaoBP._obter( _
                                        vIdPessoaIntegracaoStr)

            ' A Nothing result skips the delete but does not stop the server clear below.
            If Not vPessoaIntegracaoBO Is Nothing Then
                vPessoaIntegracaoBO.DefinirBDados(LocalBDados)
                vPessoaIntegracaoBO._consultar()
                vPessoaIntegracaoBO.IcSincronizando = True
                vPessoaIntegracaoBO._excluir()
            End If

            ' This is the last step before True. If it throws, the PessoaIntegracao row has
            ' already been deleted locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names PessoaIntegracao, and the Erro status marks the entry as
            ' failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PessoaIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Same flow for Pessoa. The key is one id, and extra fields are ignored.
    ''' </summary>
    Private Function _excluirPessoaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vDadoSincronizacao As String()
            Dim vIdPessoaStr As String

            Dim vPessoaBP As PessoaBP = New PessoaBP(LocalBDados, usuarioVO)
            Dim vPessoaBO As PessoaBO = New PessoaBO(LocalBDados)

            ' An empty key gives one empty element, so _obter receives "" as the Pessoa id.
            vDadoSincronizacao = SincronizacaoBO.DsChave.Split(";")
            vIdPessoaStr = vDadoSincronizacao(0)

            ' Only the first field is used, so "12;3" looks up Pessoa "12".
            vPessoaBO = vPessoaBP._obter( _
                                        vIdPessoaStr)

            If Not vPessoaBO Is Nothing Then
                vPessoaBO.DefinirBDados(LocalBDados)
                vPessoaBO._consultar()
                vPessoaBO.IcSincronizando = True
                ' If this delete throws, control goes to the Catch and
                ' _excluirSincronizacaoServidor below is skipped.
                vPessoaBO._excluir()
            End If

            ' This is the last step before True. A failure here also lands in the Catch, after the
            ' local Pessoa row is already gone.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress text names Pessoa. The method then logs the exception and returns
            ' False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Pessoa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region

#End Region

End Class
