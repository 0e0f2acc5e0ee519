' Copies single records from the server database into the local database, with one function per
' table, each driven by a pending synchronization entry. Every function splits the entry's DsChave
' on semicolons into positional key parts and reads the matching record through a BP built on
' ServidorBDados. It then points that object at LocalBDados, saves it there, and removes the entry
' from the server queue through _excluirSincronizacaoServidor. The shared fields ServidorBDados,
' LocalBDados and usuarioVO must be set before any of these functions run. Failures are reported
' through the Andamento event and the text log, and only the two connection-loss messages are
' rethrown; any other error yields False.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports Newtonsoft.Json
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.DFe.Enumerador

Partial Public Class AtualizacaoBP

#Region "Atributos"

#End Region

#Region "Métodos Receber"

    ''' <summary>
    ''' Copies one Pessoa record from server to local, using only the first DsChave part as the Id,
    ''' so both "42" and "42;x" fetch Id "42". Returns True once the queue entry is removed, and
    ''' that includes the case where the server has no such record.
    ''' </summary>
    Private Function _receberPessoa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim PessoaBO As PessoaBO = Nothing
        Try
            Dim PessoaServidorBP As New PessoaBP(ServidorBDados, usuarioVO), PessoaLocalBP As New PessoaBP(LocalBDados, usuarioVO)
            PessoaBO = New PessoaBO(LocalBDados)

            ' If DsChave is Nothing, Split raises a NullReferenceException, which the Catch below
            ' turns into a False result.
            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), Id As String = C(0)
            PessoaBO = PessoaServidorBP._obter(Id)
            ' A Nothing result means the server returned no row for this key, so nothing is
            ' written locally, but the queue entry below is still removed.
            If Not PessoaBO Is Nothing Then
                PessoaBO.IcSincronizando = True
                ' The object was loaded through the server connection, and switching its BDados to
                ' LocalBDados makes the following _salvar write to the local database instead.
                PessoaBO.DefinirBDados(LocalBDados)
                PessoaBO._salvar()
            End If

            ' Reached only after a successful save, because if _obter or _salvar throws, control
            ' jumps to the Catch and the entry stays in the server queue.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Reports the failure with the caller's progress counters and a table label, then
            ' writes the full exception to the Sincronizacao text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Pessoa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Matched by message text, so only these two provider messages in this exact wording
            ' and language count as a lost connection. They are rethrown so the caller stops,
            ' while any other error becomes a per-record False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberPessoa for PessoaIntegracao, keyed by the first DsChave part alone.
    ''' </summary>
    Private Function _receberPessoaIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim PessoaIntegracaoBO As PessoaIntegracaoBO = Nothing
        Try
            Dim PessoaIntegracaoServidorBP As New PessoaIntegracaoBP(ServidorBDados, usuarioVO), PessoaIntegracaoLocalBP As New PessoaIntegracaoBP(LocalBDados, usuarioVO)
            PessoaIntegracaoBO = New PessoaIntegracaoBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), Id As String = C(0)
            PessoaIntegracaoBO = PessoaIntegracaoServidorBP._obter(Id)
            ' A missing server row skips the local save but still lets the queue entry be removed
            ' below.
            If Not PessoaIntegracaoBO Is Nothing Then
                PessoaIntegracaoBO.IcSincronizando = True
                PessoaIntegracaoBO.DefinirBDados(LocalBDados)
                PessoaIntegracaoBO._salvar()
            End If

            ' Deletion follows the save, so a failed save leaves this entry pending on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PessoaIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss texts are rethrown; every other failure returns False after being
            ' reported and logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one PontoFuncionario record, whose key needs three DsChave parts in the order
    ''' IdPessoa;IdFuncionario;Data.
    ''' </summary>
    Private Function _receberPontoFuncionario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim PontoFuncionarioBO As PontoFuncionarioBO = Nothing
        Try
            Dim PontoFuncionarioServidorBP As New PontoFuncionarioBP(ServidorBDados, usuarioVO), PontoFuncionarioLocalBP As New PontoFuncionarioBP(LocalBDados, usuarioVO)
            PontoFuncionarioBO = New PontoFuncionarioBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), Data, IdFuncionario, IdPessoa As String
            ' Positions are fixed, so for DsChave "7;3;d" IdPessoa is "7", IdFuncionario "3" and
            ' Data "d". With fewer than three parts, C(2) raises IndexOutOfRangeException, which
            ' the Catch reports and turns into False.
            IdPessoa = C(0) : IdFuncionario = C(1) : Data = C(2)
            ' Data stays the raw text from DsChave and is passed to _obter unconverted.
            PontoFuncionarioBO = PontoFuncionarioServidorBP._obter(IdPessoa, IdFuncionario, Data)
            If Not PontoFuncionarioBO Is Nothing Then
                PontoFuncionarioBO.IcSincronizando = True
                PontoFuncionarioBO.DefinirBDados(LocalBDados)
                PontoFuncionarioBO._salvar()
            End If

            ' The entry is consumed whether or not the server still had the record.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PontoFuncionario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the closed-connection and remote-cancel messages escape to the caller.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one PonVen record keyed by two DsChave parts, city first and country second.
    ''' </summary>
    Private Function _receberPonVen(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim PonVenBO As PonVenBO = Nothing
        Try
            Dim PonVenServidorBP As New PonVenBP(ServidorBDados, usuarioVO), PonVenLocalBP As New PonVenBP(LocalBDados, usuarioVO)
            PonVenBO = New PonVenBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdCidade, IdPais As String
            ' For DsChave "5;1", IdCidade is "5" and IdPais is "1"; a key with a single part fails
            ' at C(1) and returns False.
            IdCidade = C(0) : IdPais = C(1)
            PonVenBO = PonVenServidorBP._obter(IdCidade, IdPais)
            If Not PonVenBO Is Nothing Then
                PonVenBO.IcSincronizando = True
                ' Re-targets the server-loaded object so that _salvar writes to the local
                ' database.
                PonVenBO.DefinirBDados(LocalBDados)
                PonVenBO._salvar()
            End If

            ' Skipped when anything above throws, leaving the entry queued.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PonVen", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same connection-loss filter as the other receivers, where a rethrow aborts and
            ' anything else returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one PrecoProduto record keyed by product and price table, in that order, inside
    ''' DsChave.
    ''' </summary>
    Private Function _receberPrecoProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim PrecoProdutoBO As PrecoProdutoBO = Nothing
        Try
            Dim PrecoProdutoServidorBP As New PrecoProdutoBP(ServidorBDados, usuarioVO), PrecoProdutoLocalBP As New PrecoProdutoBP(LocalBDados, usuarioVO)
            PrecoProdutoBO = New PrecoProdutoBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdProduto, IdTabelaPreco As String
            ' Example: DsChave "10;20" gives IdProduto "10" and IdTabelaPreco "20", and swapping
            ' the parts would look up a different pair.
            IdProduto = C(0) : IdTabelaPreco = C(1)
            PrecoProdutoBO = PrecoProdutoServidorBP._obter(IdProduto, IdTabelaPreco)
            ' No local write happens when the server returns Nothing for this pair.
            If Not PrecoProdutoBO Is Nothing Then
                PrecoProdutoBO.IcSincronizando = True
                PrecoProdutoBO.DefinirBDados(LocalBDados)
                PrecoProdutoBO._salvar()
            End If

            ' Queue cleanup happens only after the local save, so a save error keeps the entry
            ' pending.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PrecoProduto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Rethrows only on the two connection-loss messages, so a single bad price record does
            ' not stop the run.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one ProcessoContaGerencial record identified by the first DsChave part only.
    ''' </summary>
    Private Function _receberProcessoContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProcessoContaGerencialBO As ProcessoContaGerencialBO = Nothing
        Try
            Dim ProcessoContaGerencialServidorBP As New ProcessoContaGerencialBP(ServidorBDados, usuarioVO), ProcessoContaGerencialLocalBP As New ProcessoContaGerencialBP(LocalBDados, usuarioVO)
            ProcessoContaGerencialBO = New ProcessoContaGerencialBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), Id As String = C(0)
            ProcessoContaGerencialBO = ProcessoContaGerencialServidorBP._obter(Id)
            ' A Nothing result skips the save but still counts as success.
            If Not ProcessoContaGerencialBO Is Nothing Then
                ProcessoContaGerencialBO.IcSincronizando = True
                ProcessoContaGerencialBO.DefinirBDados(LocalBDados)
                ProcessoContaGerencialBO._salvar()
            End If

            ' Runs after the save so that an entry is never dropped while its record failed to
            ' arrive.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProcessoContaGerencial", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Other errors, including a malformed key, end here as False after the Andamento
            ' report and log entry.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one ProducaoProduto record whose DsChave lists the production first and the product
    ''' second.
    ''' </summary>
    Private Function _receberProducaoProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProducaoProdutoBO As ProducaoProdutoBO = Nothing
        Try
            Dim ProducaoProdutoServidorBP As New ProducaoProdutoBP(ServidorBDados, usuarioVO), ProducaoProdutoLocalBP As New ProducaoProdutoBP(LocalBDados, usuarioVO)
            ProducaoProdutoBO = New ProducaoProdutoBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdProducao, IdProduto As String
            ' For "3;15", IdProducao is "3" and IdProduto is "15"; a missing second part raises at
            ' C(1) and returns False.
            IdProducao = C(0) : IdProduto = C(1)
            ProducaoProdutoBO = ProducaoProdutoServidorBP._obter(IdProducao, IdProduto)
            If Not ProducaoProdutoBO Is Nothing Then
                ProducaoProdutoBO.IcSincronizando = True
                ' Points the fetched object at LocalBDados before saving so the write lands
                ' locally.
                ProducaoProdutoBO.DefinirBDados(LocalBDados)
                ProducaoProdutoBO._salvar()
            End If

            ' Not reached if the lookup or save threw, so the entry remains on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProducaoProduto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss messages propagate to the caller; everything else is a per-record
            ' failure.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one Produto record, whose DsChave carries IdEmpresa before IdProduto.
    ''' </summary>
    Private Function _receberProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoBO As ProdutoBO = Nothing
        Try
            Dim ProdutoServidorBP As New ProdutoBP(ServidorBDados, usuarioVO), ProdutoLocalBP As New ProdutoBP(LocalBDados, usuarioVO)
            ProdutoBO = New ProdutoBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdEmpresa, IdProduto As String
            ' For "1;900", IdEmpresa is "1" and IdProduto is "900".
            IdEmpresa = C(0) : IdProduto = C(1)
            ProdutoBO = ProdutoServidorBP._obter(IdEmpresa, IdProduto)
            ' When the server has no such product, the local database is left unchanged and the
            ' function still returns True.
            If Not ProdutoBO Is Nothing Then
                ProdutoBO.IcSincronizando = True
                ProdutoBO.DefinirBDados(LocalBDados)
                ProdutoBO._salvar()
            End If

            ' Removing the entry after the save keeps it pending if the save fails.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Produto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Rethrown only for the two listed connection messages, otherwise False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one ProdutoANP record using the first DsChave part as its Id.
    ''' </summary>
    Private Function _receberProdutoANP(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoANPBO As ProdutoANPBO = Nothing
        Try
            Dim ProdutoANPServidorBP As New ProdutoANPBP(ServidorBDados, usuarioVO), ProdutoANPLocalBP As New ProdutoANPBP(LocalBDados, usuarioVO)
            ProdutoANPBO = New ProdutoANPBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), Id As String = C(0)
            ProdutoANPBO = ProdutoANPServidorBP._obter(Id)
            ' Only an existing server row is written locally.
            If Not ProdutoANPBO Is Nothing Then
                ProdutoANPBO.IcSincronizando = True
                ProdutoANPBO.DefinirBDados(LocalBDados)
                ProdutoANPBO._salvar()
            End If

            ' The entry is removed even when no row was found, so it is not processed again.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoANP", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same message-text filter, where a lost connection is rethrown and anything else
            ' returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one ProdutoEmInventarioDeEstoque record keyed by company, inventory and product, in
    ''' that order.
    ''' </summary>
    Private Function _receberProdutoEmInventarioDeEstoque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO = Nothing
        Try
            Dim ProdutoEmInventarioDeEstoqueServidorBP As New ProdutoEmInventarioDeEstoqueBP(ServidorBDados, usuarioVO), ProdutoEmInventarioDeEstoqueLocalBP As New ProdutoEmInventarioDeEstoqueBP(LocalBDados, usuarioVO)
            ProdutoEmInventarioDeEstoqueBO = New ProdutoEmInventarioDeEstoqueBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdEmpresa, IdInventarioDeEstoque, IdProduto As String
            ' For "1;4;900", IdEmpresa is "1", IdInventarioDeEstoque "4" and IdProduto "900";
            ' fewer than three parts fail at C(2) and return False.
            IdEmpresa = C(0) : IdInventarioDeEstoque = C(1) : IdProduto = C(2)
            ProdutoEmInventarioDeEstoqueBO = ProdutoEmInventarioDeEstoqueServidorBP._obter(IdEmpresa, IdInventarioDeEstoque, IdProduto)
            If Not ProdutoEmInventarioDeEstoqueBO Is Nothing Then
                ProdutoEmInventarioDeEstoqueBO.IcSincronizando = True
                ' Moves the object to LocalBDados so that _salvar writes the inventory line
                ' locally.
                ProdutoEmInventarioDeEstoqueBO.DefinirBDados(LocalBDados)
                ProdutoEmInventarioDeEstoqueBO._salvar()
            End If

            ' Skipped on any exception above, so the entry stays queued on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoEmInventarioDeEstoque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection-loss texts are rethrown.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one ProdutoFornecedor record keyed by product, person and the supplier's document
    ''' number.
    ''' </summary>
    Private Function _receberProdutoFornecedor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoFornecedorBO As ProdutoFornecedorBO = Nothing
        Try
            Dim ProdutoFornecedorServidorBP As New ProdutoFornecedorBP(ServidorBDados, usuarioVO), ProdutoFornecedorLocalBP As New ProdutoFornecedorBP(LocalBDados, usuarioVO)
            ProdutoFornecedorBO = New ProdutoFornecedorBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdProduto, IdPessoa, NrCnpjCpfFornecedor As String
            ' NrCnpjCpfFornecedor stays as text, so it reaches _obter exactly as stored in
            ' DsChave, with any leading zeros intact.
            IdProduto = C(0) : IdPessoa = C(1) : NrCnpjCpfFornecedor = C(2)
            ProdutoFornecedorBO = ProdutoFornecedorServidorBP._obter(IdProduto, IdPessoa, NrCnpjCpfFornecedor)
            ' Absent server rows produce no local change.
            If Not ProdutoFornecedorBO Is Nothing Then
                ProdutoFornecedorBO.IcSincronizando = True
                ProdutoFornecedorBO.DefinirBDados(LocalBDados)
                ProdutoFornecedorBO._salvar()
            End If

            ' Removal after the save means a failed save leaves the entry pending.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoFornecedor", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection loss is rethrown; any other error is reported, logged and returned as
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies one ProdutoImportacaoVendaECF record keyed by product, origin system code and origin
    ''' product code.
    ''' </summary>
    Private Function _receberProdutoImportacaoVendaECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO = Nothing
        Try
            Dim ProdutoImportacaoVendaECFServidorBP As New ProdutoImportacaoVendaECFBP(ServidorBDados, usuarioVO), ProdutoImportacaoVendaECFLocalBP As New ProdutoImportacaoVendaECFBP(LocalBDados, usuarioVO)
            ProdutoImportacaoVendaECFBO = New ProdutoImportacaoVendaECFBO(LocalBDados)

            Dim C() As String = SincronizacaoBO.DsChave.Split(";"), IdProduto, CdSistemaOrigem, IdCodigoProdutoOrigem As String
            ' For "900;A;77", IdProduto is "900", CdSistemaOrigem "A" and IdCodigoProdutoOrigem
            ' "77", and all three stay strings.
            IdProduto = C(0) : CdSistemaOrigem = C(1) : IdCodigoProdutoOrigem = C(2)
            ProdutoImportacaoVendaECFBO = ProdutoImportacaoVendaECFServidorBP._obter(IdProduto, CdSistemaOrigem, IdCodigoProdutoOrigem)
            ' Without a server row, the function skips the save and goes straight to removing the
            ' queue entry.
            If Not ProdutoImportacaoVendaECFBO Is Nothing Then
                ProdutoImportacaoVendaECFBO.IcSincronizando = True
                ProdutoImportacaoVendaECFBO.DefinirBDados(LocalBDados)
                ProdutoImportacaoVendaECFBO._salvar()
            End If

            ' The last step of the success path, reached only when nothing above threw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoImportacaoVendaECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Uses the same connection-loss filter as every receiver here, where a rethrow aborts
            ' the caller and anything else returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

#End Region

End Class
