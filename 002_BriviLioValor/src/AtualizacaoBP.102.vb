' Deletes server-side records named by queued sync entries, one table per method, and then removes
' each entry from the local sync queue. Every method follows the same path: it builds the table's
' BP over ServidorBDados with usuarioVO, splits the entry's DsChave on ';' into positional key
' parts, and passes them to the BP's _obter. A found object is then given the BP's BDados,
' reloaded with _consultar, flagged with IcSincronizando and deleted with _excluir.
' _excluirSincronizacaoLocal runs whether or not a server record was found, so an entry whose
' record is already gone is still consumed. Any exception raises Andamento with ProcessandoErro,
' writes to the text error log, and returns False.
Partial Public Class AtualizacaoBP

#Region " Metodos Privados "

    ''' <summary>
    ''' Removes a ProdutoTransportador row on the server, reading only the product id from the first
    ''' key segment. QtTotalDeRegistro and QtRegistroProcessado are used only in the failure report.
    ''' Returns True once the local sync entry is cleared and False on any exception.
    ''' </summary>
    Private Function _excluirProdutoTransportadorServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoTransportadorBP As ProdutoTransportadorBP
            Dim ProdutoTransportadorBO As ProdutoTransportadorBO
            ProdutoTransportadorBP = New ProdutoTransportadorBP(ServidorBDados, usuarioVO)
            ProdutoTransportadorBO = New ProdutoTransportadorBO(ProdutoTransportadorBP.BDados)

            ' Split yields positional parts, so for DsChave "250" vDsChave(0) is "250". A Nothing
            ' DsChave throws NullReferenceException here, which the Catch turns into a False
            ' return.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdProduto As String = vDsChave(0)
            'Preenche a Tabela

            ProdutoTransportadorBO = ProdutoTransportadorBP._obter(wIdProduto)
            ' When _obter returns Nothing there is nothing to delete on the server; the method
            ' still clears the local entry and returns True.
            If Not ProdutoTransportadorBO Is Nothing Then
                ' The found object is handed the BP's BDados so that _consultar and _excluir run
                ' against the same server BDados the lookup used.
                ProdutoTransportadorBO.DefinirBDados(ProdutoTransportadorBP.BDados)
                ProdutoTransportadorBO._consultar()
                ' The flag is set after _consultar and just before _excluir, so it is in place
                ' when the delete runs.
                ProdutoTransportadorBO.IcSincronizando = True
                ProdutoTransportadorBO._excluir()
            End If

            ' Reached only after the delete succeeded or the record was absent; if _excluir
            ' throws, this is skipped and the entry stays queued for a later run.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The report carries the table name and the exception message, and
            ' QtRegistroProcessado places the failure within QtTotalDeRegistro for whoever handles
            ' Andamento.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoTransportador", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoTransferencia rows are keyed by three segments in the order company, product,
    ''' sequence number.
    ''' </summary>
    Private Function _excluirProdutoTransferenciaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoTransferenciaBP As ProdutoTransferenciaBP
            Dim ProdutoTransferenciaBO As ProdutoTransferenciaBO
            ProdutoTransferenciaBP = New ProdutoTransferenciaBP(ServidorBDados, usuarioVO)
            ProdutoTransferenciaBO = New ProdutoTransferenciaBO(ProdutoTransferenciaBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            ' Worked example: DsChave "1;250;3" yields wIdEmpresa "1", wIdProduto "250" and
            ' wNrSequencia "3", passed to _obter as strings in that order. With fewer than three
            ' segments, vDsChave(2) throws IndexOutOfRangeException and the method returns False
            ' without touching the local entry.
            Dim wIdEmpresa As String = vDsChave(0)
            Dim wIdProduto As String = vDsChave(1)
            Dim wNrSequencia As String = vDsChave(2)
            'Preenche a Tabela

            ProdutoTransferenciaBO = ProdutoTransferenciaBP._obter(wIdEmpresa, wIdProduto, wNrSequencia)
            If Not ProdutoTransferenciaBO Is Nothing Then
                ProdutoTransferenciaBO.DefinirBDados(ProdutoTransferenciaBP.BDados)
                ProdutoTransferenciaBO._consultar()
                ProdutoTransferenciaBO.IcSincronizando = True
                ProdutoTransferenciaBO._excluir()
            End If

            ' The local entry is cleared after the delete, so a failed delete keeps the entry for
            ' retry.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoTransferencia", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoTerminal rows are keyed by product then terminal. The segment order must match the
    ''' parameter order of _obter, since swapping them would look up a different pair.
    ''' </summary>
    Private Function _excluirProdutoTerminalServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoTerminalBP As ProdutoTerminalBP
            Dim ProdutoTerminalBO As ProdutoTerminalBO
            ProdutoTerminalBP = New ProdutoTerminalBP(ServidorBDados, usuarioVO)
            ProdutoTerminalBO = New ProdutoTerminalBO(ProdutoTerminalBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdProduto As String = vDsChave(0)
            Dim wIdTerminal As String = vDsChave(1)
            'Preenche a Tabela

            ProdutoTerminalBO = ProdutoTerminalBP._obter(wIdProduto, wIdTerminal)
            ' A missing pair is not an error; control falls through to clearing the local entry.
            If Not ProdutoTerminalBO Is Nothing Then
                ProdutoTerminalBO.DefinirBDados(ProdutoTerminalBP.BDados)
                ProdutoTerminalBO._consultar()
                ProdutoTerminalBO.IcSincronizando = True
                ProdutoTerminalBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoTerminal", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoProgramaFidelidadeAdministradora rows are keyed by company, product and PDV unit, in
    ''' that order.
    ''' </summary>
    Private Function _excluirProdutoProgramaFidelidadeAdministradoraServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoProgramaFidelidadeAdministradoraBP As ProdutoProgramaFidelidadeAdministradoraBP
            Dim ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO
            ProdutoProgramaFidelidadeAdministradoraBP = New ProdutoProgramaFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            ProdutoProgramaFidelidadeAdministradoraBO = New ProdutoProgramaFidelidadeAdministradoraBO(ProdutoProgramaFidelidadeAdministradoraBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdEmpresa As String = vDsChave(0)
            Dim wIdProduto As String = vDsChave(1)
            ' A key with only two segments fails here with IndexOutOfRangeException, caught below
            ' and reported through Andamento.
            Dim wIdUnidadePDV As String = vDsChave(2)
            'Preenche a Tabela

            ProdutoProgramaFidelidadeAdministradoraBO = ProdutoProgramaFidelidadeAdministradoraBP._obter(wIdEmpresa, wIdProduto, wIdUnidadePDV)
            If Not ProdutoProgramaFidelidadeAdministradoraBO Is Nothing Then
                ProdutoProgramaFidelidadeAdministradoraBO.DefinirBDados(ProdutoProgramaFidelidadeAdministradoraBP.BDados)
                ProdutoProgramaFidelidadeAdministradoraBO._consultar()
                ProdutoProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                ProdutoProgramaFidelidadeAdministradoraBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The exception is reported and then logged, and the False return lets the caller
            ' count this entry as failed and move on.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoProgramaFidelidadeAdministradora", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoPermitidoCentroDeCustoCliente uses the longest key here, four segments: company,
    ''' product, client, cost centre.
    ''' </summary>
    Private Function _excluirProdutoPermitidoCentroDeCustoClienteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoPermitidoCentroDeCustoClienteBP As ProdutoPermitidoCentroDeCustoClienteBP
            Dim ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO
            ProdutoPermitidoCentroDeCustoClienteBP = New ProdutoPermitidoCentroDeCustoClienteBP(ServidorBDados, usuarioVO)
            ProdutoPermitidoCentroDeCustoClienteBO = New ProdutoPermitidoCentroDeCustoClienteBO(ProdutoPermitidoCentroDeCustoClienteBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdEmpresa As String = vDsChave(0)
            Dim wIdProduto As String = vDsChave(1)
            Dim wIdCliente As String = vDsChave(2)
            ' Example: DsChave "1;250;7;12" gives wIdEmpresa "1", wIdProduto "250", wIdCliente
            ' "7", wIdCentroDeCusto "12". At least four segments are required, and any beyond the
            ' fourth are ignored.
            Dim wIdCentroDeCusto As String = vDsChave(3)
            'Preenche a Tabela

            ProdutoPermitidoCentroDeCustoClienteBO = ProdutoPermitidoCentroDeCustoClienteBP._obter(wIdEmpresa, wIdProduto, wIdCliente, wIdCentroDeCusto)
            If Not ProdutoPermitidoCentroDeCustoClienteBO Is Nothing Then
                ProdutoPermitidoCentroDeCustoClienteBO.DefinirBDados(ProdutoPermitidoCentroDeCustoClienteBP.BDados)
                ProdutoPermitidoCentroDeCustoClienteBO._consultar()
                ' Set after the reload by _consultar, so it is in place when _excluir runs.
                ProdutoPermitidoCentroDeCustoClienteBO.IcSincronizando = True
                ProdutoPermitidoCentroDeCustoClienteBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoPermitidoCentroDeCustoCliente", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoIntegracao rows are keyed by product then PDV unit.
    ''' </summary>
    Private Function _excluirProdutoIntegracaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoIntegracaoBP As ProdutoIntegracaoBP
            Dim ProdutoIntegracaoBO As ProdutoIntegracaoBO
            ProdutoIntegracaoBP = New ProdutoIntegracaoBP(ServidorBDados, usuarioVO)
            ProdutoIntegracaoBO = New ProdutoIntegracaoBO(ProdutoIntegracaoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdProduto As String = vDsChave(0)
            Dim wIdUnidadePDV As String = vDsChave(1)
            'Preenche a Tabela

            ProdutoIntegracaoBO = ProdutoIntegracaoBP._obter(wIdProduto, wIdUnidadePDV)
            ' Nothing from _obter skips the delete but not the local cleanup below.
            If Not ProdutoIntegracaoBO Is Nothing Then
                ProdutoIntegracaoBO.DefinirBDados(ProdutoIntegracaoBP.BDados)
                ProdutoIntegracaoBO._consultar()
                ProdutoIntegracaoBO.IcSincronizando = True
                ProdutoIntegracaoBO._excluir()
            End If

            ' Clearing the queue entry comes last, so the entry is only consumed once the server
            ' side has no matching row.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoIntegracao", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoImportacaoVendaECF rows are keyed by company, code and product; here the product id
    ''' is the third segment, unlike most tables in this class.
    ''' </summary>
    Private Function _excluirProdutoImportacaoVendaECFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoImportacaoVendaECFBP As ProdutoImportacaoVendaECFBP
            Dim ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO
            ProdutoImportacaoVendaECFBP = New ProdutoImportacaoVendaECFBP(ServidorBDados, usuarioVO)
            ProdutoImportacaoVendaECFBO = New ProdutoImportacaoVendaECFBO(ProdutoImportacaoVendaECFBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdEmpresa As String = vDsChave(0)
            Dim wDsCodigo As String = vDsChave(1)
            ' With DsChave "1;A10;250", wDsCodigo is "A10" and wIdProduto is "250"; the code
            ' segment is passed as text without conversion.
            Dim wIdProduto As String = vDsChave(2)
            'Preenche a Tabela

            ProdutoImportacaoVendaECFBO = ProdutoImportacaoVendaECFBP._obter(wIdEmpresa, wDsCodigo, wIdProduto)
            If Not ProdutoImportacaoVendaECFBO Is Nothing Then
                ProdutoImportacaoVendaECFBO.DefinirBDados(ProdutoImportacaoVendaECFBP.BDados)
                ProdutoImportacaoVendaECFBO._consultar()
                ProdutoImportacaoVendaECFBO.IcSincronizando = True
                ProdutoImportacaoVendaECFBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The table name in the message tells which of these deletions failed when several are
            ' processed in one run.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoImportacaoVendaECF", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoFornecedor rows are keyed by product, supplier and supply unit code.
    ''' </summary>
    Private Function _excluirProdutoFornecedorServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoFornecedorBP As ProdutoFornecedorBP
            Dim ProdutoFornecedorBO As ProdutoFornecedorBO
            ProdutoFornecedorBP = New ProdutoFornecedorBP(ServidorBDados, usuarioVO)
            ProdutoFornecedorBO = New ProdutoFornecedorBO(ProdutoFornecedorBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdProduto As String = vDsChave(0)
            Dim wIdFornecedor As String = vDsChave(1)
            ' The third segment is read as text and passed unchanged to _obter; a key with only
            ' two parts ends in the Catch.
            Dim wCdUnidadeFornecimento As String = vDsChave(2)
            'Preenche a Tabela

            ProdutoFornecedorBO = ProdutoFornecedorBP._obter(wIdProduto, wIdFornecedor, wCdUnidadeFornecimento)
            If Not ProdutoFornecedorBO Is Nothing Then
                ProdutoFornecedorBO.DefinirBDados(ProdutoFornecedorBP.BDados)
                ' The reload comes before the flag and _excluir, as in every method here.
                ProdutoFornecedorBO._consultar()
                ProdutoFornecedorBO.IcSincronizando = True
                ProdutoFornecedorBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoFornecedor", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoEmInventarioDeEstoque rows are keyed by company, inventory and product.
    ''' </summary>
    Private Function _excluirProdutoEmInventarioDeEstoqueServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoEmInventarioDeEstoqueBP As ProdutoEmInventarioDeEstoqueBP
            Dim ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO
            ProdutoEmInventarioDeEstoqueBP = New ProdutoEmInventarioDeEstoqueBP(ServidorBDados, usuarioVO)
            ProdutoEmInventarioDeEstoqueBO = New ProdutoEmInventarioDeEstoqueBO(ProdutoEmInventarioDeEstoqueBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdEmpresa As String = vDsChave(0)
            Dim wIdInventarioDeEstoque As String = vDsChave(1)
            ' Example: DsChave "1;40;250" gives inventory "40" and product "250"; any segments
            ' after the third are ignored.
            Dim wIdProduto As String = vDsChave(2)
            'Preenche a Tabela

            ProdutoEmInventarioDeEstoqueBO = ProdutoEmInventarioDeEstoqueBP._obter(wIdEmpresa, wIdInventarioDeEstoque, wIdProduto)
            If Not ProdutoEmInventarioDeEstoqueBO Is Nothing Then
                ProdutoEmInventarioDeEstoqueBO.DefinirBDados(ProdutoEmInventarioDeEstoqueBP.BDados)
                ProdutoEmInventarioDeEstoqueBO._consultar()
                ProdutoEmInventarioDeEstoqueBO.IcSincronizando = True
                ProdutoEmInventarioDeEstoqueBO._excluir()
            End If

            ' Runs even when _obter found nothing, so the sync entry never lingers for a row that
            ' is already gone.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoEmInventarioDeEstoque", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProdutoANP rows are looked up with a single segment only.
    ''' </summary>
    Private Function _excluirProdutoANPServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoANPBP As ProdutoANPBP
            Dim ProdutoANPBO As ProdutoANPBO
            ProdutoANPBP = New ProdutoANPBP(ServidorBDados, usuarioVO)
            ProdutoANPBO = New ProdutoANPBO(ProdutoANPBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            ' Only vDsChave(0) is read and passed to _obter as wIdEmpresa; any further segments in
            ' DsChave are ignored.
            Dim wIdEmpresa As String = vDsChave(0)
            'Preenche a Tabela

            ProdutoANPBO = ProdutoANPBP._obter(wIdEmpresa)
            If Not ProdutoANPBO Is Nothing Then
                ProdutoANPBO.DefinirBDados(ProdutoANPBP.BDados)
                ProdutoANPBO._consultar()
                ProdutoANPBO.IcSincronizando = True
                ProdutoANPBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The exception text is both sent through Andamento and written with the full
            ' exception to the Sincronizacao log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProdutoANP", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Produto rows are keyed by company then product.
    ''' </summary>
    Private Function _excluirProdutoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProdutoBP As ProdutoBP
            Dim ProdutoBO As ProdutoBO
            ProdutoBP = New ProdutoBP(ServidorBDados, usuarioVO)
            ProdutoBO = New ProdutoBO(ProdutoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdEmpresa As String = vDsChave(0)
            ' With DsChave "1;250", wIdEmpresa is "1" and wIdProduto is "250"; a key with no ';'
            ' fails here and returns False.
            Dim wIdProduto As String = vDsChave(1)
            'Preenche a Tabela

            ProdutoBO = ProdutoBP._obter(wIdEmpresa, wIdProduto)
            If Not ProdutoBO Is Nothing Then
                ProdutoBO.DefinirBDados(ProdutoBP.BDados)
                ProdutoBO._consultar()
                ' Set after _consultar so it is in place when _excluir runs.
                ProdutoBO.IcSincronizando = True
                ProdutoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Produto", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProducaoProduto rows are keyed by product then the second segment, read as
    ''' wCdNomenclaturaComumMercosul.
    ''' </summary>
    Private Function _excluirProducaoProdutoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProducaoProdutoBP As ProducaoProdutoBP
            Dim ProducaoProdutoBO As ProducaoProdutoBO
            ProducaoProdutoBP = New ProducaoProdutoBP(ServidorBDados, usuarioVO)
            ProducaoProdutoBO = New ProducaoProdutoBO(ProducaoProdutoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim wIdProduto As String = vDsChave(0)
            Dim wCdNomenclaturaComumMercosul As String = vDsChave(1)
            'Preenche a Tabela

            ProducaoProdutoBO = ProducaoProdutoBP._obter(wIdProduto, wCdNomenclaturaComumMercosul)
            ' A missing row counts as already deleted, so the method still clears the entry and
            ' returns True.
            If Not ProducaoProdutoBO Is Nothing Then
                ProducaoProdutoBO.DefinirBDados(ProducaoProdutoBP.BDados)
                ProducaoProdutoBO._consultar()
                ProducaoProdutoBO.IcSincronizando = True
                ProducaoProdutoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProducaoProduto", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ProcessoContaGerencial rows are keyed by a single process id segment.
    ''' </summary>
    Private Function _excluirProcessoContaGerencialServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ProcessoContaGerencialBP As ProcessoContaGerencialBP
            Dim ProcessoContaGerencialBO As ProcessoContaGerencialBO
            ProcessoContaGerencialBP = New ProcessoContaGerencialBP(ServidorBDados, usuarioVO)
            ProcessoContaGerencialBO = New ProcessoContaGerencialBO(ProcessoContaGerencialBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")

            ' Any text in DsChave after the first ';' is ignored; the first segment alone
            ' identifies the row.
            Dim wIdProcesso As String = vDsChave(0)
            'Preenche a Tabela

            ProcessoContaGerencialBO = ProcessoContaGerencialBP._obter(wIdProcesso)
            If Not ProcessoContaGerencialBO Is Nothing Then
                ProcessoContaGerencialBO.DefinirBDados(ProcessoContaGerencialBP.BDados)
                ProcessoContaGerencialBO._consultar()
                ProcessoContaGerencialBO.IcSincronizando = True
                ProcessoContaGerencialBO._excluir()
            End If

            ' As in every method here, the local entry is removed only when no exception occurred
            ' up to this point.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' On failure the entry stays in the local queue, and False is returned after the
            ' report and the log write.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProcessoContaGerencial", ex.Message, Comum.Enumerador.AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

End Class
