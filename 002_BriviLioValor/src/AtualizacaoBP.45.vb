' Pushes pending records from the local database to the server, one method per table, each driven
' by a SincronizacaoBO entry whose DsChave carries the record's key. Every method follows the same
' order: build one BP on LocalBDados and one on ServidorBDados with the same usuarioVO, split
' DsChave on ";", load the record locally, set IcSincronizando, rebind the record to the server's
' BDados and call _salvar, then delete the pending entry with _excluirSincronizacaoLocal. Any
' exception is reported through the Andamento event with Erro status and written by LogErrosEmTxt
' under "Sincronizacao". Two connection-loss messages are rethrown, and every other failure
' returns False.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Sends one pending supplier from the local database to the server. Returns True when the
    ''' pending entry was handled and False on a failure that was reported and logged. A lost
    ''' connection is rethrown instead of returning False.
    ''' </summary>
    Private Function _enviarFornecedor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Fornecedor As FornecedorBO = Nothing
        Try
            ' Both BPs share usuarioVO and differ only in the database handle. The local BP is
            ' used only for the lookup, and the server BP only supplies BDados for the new object
            ' and the rebind.
            Dim FornecedorBPLocal As New FornecedorBP(Me.LocalBDados, Me.usuarioVO)
            Dim FornecedorBPNuvem As New FornecedorBP(Me.ServidorBDados, Me.usuarioVO)
            Fornecedor = New FornecedorBO(FornecedorBPNuvem.BDados)
            ' DsChave holds the keys separated by ";" in the order IdFornecedor;IdEmpresa, so
            ' "12;3" gives supplier "12" of company "3". With no ";" Chaves(1) throws, which
            ' becomes a reported failure returning False. Parts after the second are ignored.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            ' If DsChave is Nothing, Split throws before any lookup. That is caught below and ends
            ' in False like any other failure that is not a connection loss.
            Dim IdFornecedor As String = Chaves(0)
            Dim IdEmpresa As String = Chaves(1)
            ' The keys are passed exactly as split, with no trimming or conversion, so "12 ;3"
            ' looks up IdFornecedor "12 " with the trailing space.
            Fornecedor = FornecedorBPLocal._obter(IdFornecedor, IdEmpresa)
            ' A record no longer present locally is not sent, yet its pending entry is still
            ' removed below and True is returned.
            If Not Fornecedor Is Nothing Then
                ' The flag is set on the loaded object before the rebind and the save, so it is
                ' already in place when _salvar runs against the server.
                Fornecedor.IcSincronizando = True
                ' The object was loaded through the local BDados. Switching it to the server's
                ' BDados makes _salvar write to the server rather than back to the local copy.
                Fornecedor.DefinirBDados(FornecedorBPNuvem.BDados)
                Fornecedor._salvar()
            End If
            ' This runs only after _salvar returned without throwing, so a failed send leaves the
            ' pending entry in place for a later run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True is reached only after _excluirSincronizacaoLocal returned, so it means the
            ' pending entry is gone whether or not a record was actually sent.
            Return True
        Catch Ex As Exception
            ' The failure is reported and logged before the rethrow check, so a rethrown
            ' connection error has also been reported once here.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Fornecedor", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' The event receives only the message text, while the log also receives the exception
            ' object itself.
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            ' Only these two connection-loss messages are rethrown, so the caller sees that the
            ' connection is gone instead of getting a per-record False. The test is a literal
            ' substring match on the message text, so the same error worded differently falls
            ' through to Return False.
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                ' Any exception thrown before _excluirSincronizacaoLocal completes skips the
                ' deletion, so a rethrown connection loss also leaves the pending entry unremoved.
                Throw Ex
            End If
            ' False covers every remaining failure, for example an IndexOutOfRangeException from a
            ' short key, a failed local lookup or a failed server save.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor for a job role, with a single-part key, IdFuncao.
    ''' </summary>
    Private Function _enviarFuncao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Funcao As FuncaoBO = Nothing
        Try
            ' As for suppliers, the local BP only looks the role up and the server BP only lends
            ' its BDados.
            Dim FuncaoBPLocal As New FuncaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim FuncaoBPNuvem As New FuncaoBP(Me.ServidorBDados, Me.usuarioVO)
            Funcao = New FuncaoBO(FuncaoBPNuvem.BDados)
            ' Only Chaves(0) is read, so "8" and "8;2" both look up role "8".
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdFuncao As String = Chaves(0)
            ' This uses the single-argument _obter, unlike the two-key lookups, so no company part
            ' is read from DsChave.
            Funcao = FuncaoBPLocal._obter(IdFuncao)
            If Not Funcao Is Nothing Then
                ' The order matches the supplier method: flag, then rebind, then save.
                Funcao.IcSincronizando = True
                Funcao.DefinirBDados(FuncaoBPNuvem.BDados)
                ' A throw here skips the deletion below and goes straight to the Catch.
                Funcao._salvar()
            End If
            ' As in _enviarFornecedor, the pending entry is removed even when the role was not
            ' found locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True here also covers a role that was missing locally, since nothing distinguishes a
            ' sent record from a skipped one.
            Return True
        Catch Ex As Exception
            ' Each method passes its own table name after the shared "Enviando para Servidor da
            ' Tabela" wording. That caption is the only per-table difference in the error path.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Funcao", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            ' The same two message substrings as for suppliers are tested inline here. A change to
            ' the connection check has to be repeated in every method.
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            ' Returned for every failure not matched above, leaving the pending entry for this
            ' role.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor for an employee, keyed IdFuncionario;IdEmpresa. A key without
    ''' ";" fails at Chaves(1) and the entry is kept.
    ''' </summary>
    Private Function _enviarFuncionario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Funcionario As FuncionarioBO = Nothing
        Try
            ' Both BPs are built on every call, even when the key turns out to be malformed a few
            ' lines later.
            Dim FuncionarioBPLocal As New FuncionarioBP(Me.LocalBDados, Me.usuarioVO)
            Dim FuncionarioBPNuvem As New FuncionarioBP(Me.ServidorBDados, Me.usuarioVO)
            Funcionario = New FuncionarioBO(FuncionarioBPNuvem.BDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            ' For "31;2", Split gives {"31", "2"}, so IdFuncionario is "31" and IdEmpresa is "2".
            Dim IdFuncionario As String = Chaves(0)
            Dim IdEmpresa As String = Chaves(1)
            ' The argument order must match the DsChave order, because nothing checks which part
            ' is which.
            Funcionario = FuncionarioBPLocal._obter(IdFuncionario, IdEmpresa)
            If Not Funcionario Is Nothing Then
                Funcionario.IcSincronizando = True
                Funcionario.DefinirBDados(FuncionarioBPNuvem.BDados)
                ' After DefinirBDados, _salvar writes through the server handle, as in the
                ' supplier method.
                Funcionario._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True is returned only after the pending entry has been deleted.
            Return True
        Catch Ex As Exception
            ' The caption names the Funcionario table, and the counters are reported as received.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Funcionario", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                ' Rethrown only when one of the two connection-loss substrings appears in the
                ' message.
                Throw Ex
            End If
            ' This covers a key without ";", which fails at Chaves(1) before any lookup.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor for a commission grid, whose key has four parts.
    ''' </summary>
    Private Function _enviarGradeComissao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GradeComissao As GradeComissaoBO = Nothing
        Try
            ' The local and server BPs here play the same roles as in the methods above.
            Dim GradeComissaoBPLocal As New GradeComissaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim GradeComissaoBPNuvem As New GradeComissaoBP(Me.ServidorBDados, Me.usuarioVO)
            GradeComissao = New GradeComissaoBO(GradeComissaoBPNuvem.BDados)
            ' The order is IdGradeComissao;IdFuncionario;IdEmpresa;IdProduto, for example
            ' "5;7;1;900". A key with fewer than four parts throws at the first missing index, so
            ' the entry is reported as failed, False is returned and the pending entry stays.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGradeComissao As String = Chaves(0)
            Dim IdFuncionario As String = Chaves(1)
            Dim IdEmpresa As String = Chaves(2)
            ' Parts beyond the fourth are never read, so "5;7;1;900;2" sends the same grid entry
            ' as "5;7;1;900".
            Dim IdProduto As String = Chaves(3)
            ' This is a four-argument lookup, and the arguments follow the same order as the key
            ' parts.
            GradeComissao = GradeComissaoBPLocal._obter(IdGradeComissao, IdFuncionario, IdEmpresa, IdProduto)
            If Not GradeComissao Is Nothing Then
                ' The flag is set only on a record that was found. A missing grid entry skips
                ' straight to the deletion.
                GradeComissao.IcSincronizando = True
                GradeComissao.DefinirBDados(GradeComissaoBPNuvem.BDados)
                ' If the server save throws, the deletion below is skipped.
                GradeComissao._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' Reached after a save or after a missed lookup, and in both cases only once the
            ' pending entry has been deleted.
            Return True
        Catch Ex As Exception
            ' The caption names the GradeComissao table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GradeComissao", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            ' A key with fewer than four parts lands here.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrauInstrucao. Extra ";" parts are
    ''' ignored.
    ''' </summary>
    Private Function _enviarGrauInstrucao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrauInstrucao As GrauInstrucaoBO = Nothing
        Try
            Dim GrauInstrucaoBPLocal As New GrauInstrucaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrauInstrucaoBPNuvem As New GrauInstrucaoBP(Me.ServidorBDados, Me.usuarioVO)
            GrauInstrucao = New GrauInstrucaoBO(GrauInstrucaoBPNuvem.BDados)
            ' Only the first part is used, so a DsChave of "3;9" looks up IdGrauInstrucao "3".
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrauInstrucao As String = Chaves(0)
            ' This is a single-key lookup on the local database.
            GrauInstrucao = GrauInstrucaoBPLocal._obter(IdGrauInstrucao)
            If Not GrauInstrucao Is Nothing Then
                GrauInstrucao.IcSincronizando = True
                GrauInstrucao.DefinirBDados(GrauInstrucaoBPNuvem.BDados)
                ' The save goes to the server because the BDados was switched on the line above.
                GrauInstrucao._salvar()
            End If
            ' The deletion runs whether or not the record existed locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrauInstrucao table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrauInstrucao", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            ' False leaves this pending entry untouched.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoCliente.
    ''' </summary>
    Private Function _enviarGrupoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoCliente As GrupoClienteBO = Nothing
        Try
            Dim GrupoClienteBPLocal As New GrupoClienteBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoClienteBPNuvem As New GrupoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoCliente = New GrupoClienteBO(GrupoClienteBPNuvem.BDados)
            ' The split follows the same rule as the other single-key tables, and extra parts are
            ' ignored.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoCliente As String = Chaves(0)
            ' A Nothing result skips the send but still deletes the pending entry below.
            GrupoCliente = GrupoClienteBPLocal._obter(IdGrupoCliente)
            If Not GrupoCliente Is Nothing Then
                GrupoCliente.IcSincronizando = True
                GrupoCliente.DefinirBDados(GrupoClienteBPNuvem.BDados)
                ' The flag, the rebind and the save happen in the same order as in the supplier
                ' method.
                GrupoCliente._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoCliente table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoCliente", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            ' Any failure other than the two connection-loss messages ends here.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoContaAReceber.
    ''' </summary>
    Private Function _enviarGrupoContaAReceber(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoContaAReceber As GrupoContaAReceberBO = Nothing
        Try
            Dim GrupoContaAReceberBPLocal As New GrupoContaAReceberBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoContaAReceberBPNuvem As New GrupoContaAReceberBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoContaAReceber = New GrupoContaAReceberBO(GrupoContaAReceberBPNuvem.BDados)
            ' Only Chaves(0) is read from the split.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoContaAReceber As String = Chaves(0)
            ' A missing record is not treated as an error.
            GrupoContaAReceber = GrupoContaAReceberBPLocal._obter(IdGrupoContaAReceber)
            If Not GrupoContaAReceber Is Nothing Then
                GrupoContaAReceber.IcSincronizando = True
                GrupoContaAReceber.DefinirBDados(GrupoContaAReceberBPNuvem.BDados)
                ' This runs against the server's BDados set on the line above.
                GrupoContaAReceber._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoContaAReceber table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoContaAReceber", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a two-part key, IdGrupoContaDRE;IdEmpresa. A missing
    ''' second part fails as it does for suppliers.
    ''' </summary>
    Private Function _enviarGrupoContaDRE(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoContaDRE As GrupoContaDREBO = Nothing
        Try
            Dim GrupoContaDREBPLocal As New GrupoContaDREBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoContaDREBPNuvem As New GrupoContaDREBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoContaDRE = New GrupoContaDREBO(GrupoContaDREBPNuvem.BDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            ' For "4;1", IdGrupoContaDRE is "4" and IdEmpresa is "1", passed to _obter in that
            ' order.
            Dim IdGrupoContaDRE As String = Chaves(0)
            Dim IdEmpresa As String = Chaves(1)
            GrupoContaDRE = GrupoContaDREBPLocal._obter(IdGrupoContaDRE, IdEmpresa)
            If Not GrupoContaDRE Is Nothing Then
                GrupoContaDRE.IcSincronizando = True
                GrupoContaDRE.DefinirBDados(GrupoContaDREBPNuvem.BDados)
                ' A throw here leaves the pending entry for a later run.
                GrupoContaDRE._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoContaDRE table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoContaDRE", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            ' This also covers a key without ";", which fails at Chaves(1).
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoNBM.
    ''' </summary>
    Private Function _enviarGrupoNBM(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoNBM As GrupoNBMBO = Nothing
        Try
            Dim GrupoNBMBPLocal As New GrupoNBMBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoNBMBPNuvem As New GrupoNBMBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoNBM = New GrupoNBMBO(GrupoNBMBPNuvem.BDados)
            ' This uses the same single-key split as the other group tables.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoNBM As String = Chaves(0)
            GrupoNBM = GrupoNBMBPLocal._obter(IdGrupoNBM)
            If Not GrupoNBM Is Nothing Then
                GrupoNBM.IcSincronizando = True
                GrupoNBM.DefinirBDados(GrupoNBMBPNuvem.BDados)
                ' The server save happens only for a record found locally.
                GrupoNBM._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoNBM table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoNBM", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoProduto.
    ''' </summary>
    Private Function _enviarGrupoProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoProduto As GrupoProdutoBO = Nothing
        Try
            Dim GrupoProdutoBPLocal As New GrupoProdutoBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoProdutoBPNuvem As New GrupoProdutoBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoProduto = New GrupoProdutoBO(GrupoProdutoBPNuvem.BDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoProduto As String = Chaves(0)
            ' This is a single-key lookup, and a Nothing result skips the send.
            GrupoProduto = GrupoProdutoBPLocal._obter(IdGrupoProduto)
            If Not GrupoProduto Is Nothing Then
                GrupoProduto.IcSincronizando = True
                GrupoProduto.DefinirBDados(GrupoProdutoBPNuvem.BDados)
                ' This writes through the server handle after the rebind.
                GrupoProduto._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoProduto table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoProduto", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoProdutoTef.
    ''' </summary>
    Private Function _enviarGrupoProdutoTef(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoProdutoTef As GrupoProdutoTefBO = Nothing
        Try
            Dim GrupoProdutoTefBPLocal As New GrupoProdutoTefBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoProdutoTefBPNuvem As New GrupoProdutoTefBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoProdutoTef = New GrupoProdutoTefBO(GrupoProdutoTefBPNuvem.BDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoProdutoTef As String = Chaves(0)
            ' This is a single-key lookup on the local database.
            GrupoProdutoTef = GrupoProdutoTefBPLocal._obter(IdGrupoProdutoTef)
            If Not GrupoProdutoTef Is Nothing Then
                GrupoProdutoTef.IcSincronizando = True
                GrupoProdutoTef.DefinirBDados(GrupoProdutoTefBPNuvem.BDados)
                ' If this save throws, the pending entry is kept.
                GrupoProdutoTef._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoProdutoTef table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoProdutoTef", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoTipoRecebimento.
    ''' </summary>
    Private Function _enviarGrupoTipoRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoTipoRecebimento As GrupoTipoRecebimentoBO = Nothing
        Try
            Dim GrupoTipoRecebimentoBPLocal As New GrupoTipoRecebimentoBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoTipoRecebimentoBPNuvem As New GrupoTipoRecebimentoBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoTipoRecebimento = New GrupoTipoRecebimentoBO(GrupoTipoRecebimentoBPNuvem.BDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoTipoRecebimento As String = Chaves(0)
            ' Only the first key part is used for the lookup.
            GrupoTipoRecebimento = GrupoTipoRecebimentoBPLocal._obter(IdGrupoTipoRecebimento)
            If Not GrupoTipoRecebimento Is Nothing Then
                GrupoTipoRecebimento.IcSincronizando = True
                GrupoTipoRecebimento.DefinirBDados(GrupoTipoRecebimentoBPNuvem.BDados)
                ' The save runs against the server after the rebind.
                GrupoTipoRecebimento._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoTipoRecebimento table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoTipoRecebimento", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _enviarFornecedor with a single-part key, IdGrupoTributacaoPIS.
    ''' </summary>
    Private Function _enviarGrupoTributacaoPIS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim GrupoTributacaoPIS As GrupoTributacaoPISBO = Nothing
        Try
            Dim GrupoTributacaoPISBPLocal As New GrupoTributacaoPISBP(Me.LocalBDados, Me.usuarioVO)
            Dim GrupoTributacaoPISBPNuvem As New GrupoTributacaoPISBP(Me.ServidorBDados, Me.usuarioVO)
            GrupoTributacaoPIS = New GrupoTributacaoPISBO(GrupoTributacaoPISBPNuvem.BDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim IdGrupoTributacaoPIS As String = Chaves(0)
            ' This is a single-key lookup, and extra ";" parts are ignored.
            GrupoTributacaoPIS = GrupoTributacaoPISBPLocal._obter(IdGrupoTributacaoPIS)
            If Not GrupoTributacaoPIS Is Nothing Then
                GrupoTributacaoPIS.IcSincronizando = True
                GrupoTributacaoPIS.DefinirBDados(GrupoTributacaoPISBPNuvem.BDados)
                ' The flag and the server BDados were both set before this save.
                GrupoTributacaoPIS._salvar()
            End If
            ' The deletion runs only after the save returned or the lookup found nothing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Ex As Exception
            ' The caption names the GrupoTributacaoPIS table.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela GrupoTributacaoPIS", Ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            ' This uses the same literal substring test as every other method here.
            If Not (Ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) OrElse Not (Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw Ex
            End If
            ' False leaves this pending entry for a later run.
            Return False
        End Try
    End Function


End Class
