' Replays, on the server database, deletions that were recorded as local synchronization entries,
' with one private function per table. Each function splits the entry's DsChave on semicolons into
' positional key fields. It asks that table's BP, opened on ServidorBDados with usuarioVO, for the
' matching record, and when one comes back it rebinds it, reloads it, sets IcSincronizando and
' deletes it. Whether or not a record was found, the function then removes the local entry through
' _excluirSincronizacaoLocal and returns True. Any exception, including a key with too few fields,
' is raised as a Falha progress event, written to the Sincronizacao text log and turned into
' False, and the local entry is left in place.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP


    ''' <summary>
    ''' Deletes the server HistoricoChequeTroco row named by one sync entry, then drops that entry.
    ''' It returns True when both steps complete without an exception and False otherwise. The two
    ''' counters are used only to build the failure progress report.
    ''' </summary>
    Private Function _excluirHistoricoChequeTrocoServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFilial, IdHistoricoChequeTroco, IdTab As String

            ' The BP is built on ServidorBDados, so the lookup and the deletion below go to the
            ' server connection, not the local one.
            Dim HistoricoChequeTrocoBPAux = New HistoricoChequeTrocoBP(ServidorBDados, usuarioVO)
            Dim HistoricoChequeTrocoBOAux = New HistoricoChequeTrocoBO(HistoricoChequeTrocoBPAux.BDados)


            ' DsChave carries the composite key as semicolon-separated text read by position. For
            ' example, "1;25;3" gives IdFilial "1", IdHistoricoChequeTroco "25" and IdTab "3".
            ' Fewer than three parts makes vetor(2) throw IndexOutOfRangeException into the Catch,
            ' and parts after the third are ignored.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = vetor(0)
            IdHistoricoChequeTroco = vetor(1)
            IdTab = vetor(2)

            ' The three parts are passed as strings, in the order they were split.
            HistoricoChequeTrocoBOAux = HistoricoChequeTrocoBPAux._obter(IdFilial, IdHistoricoChequeTroco, IdTab)

            ' A missing server row is not treated as an error. The deletion is skipped, but the
            ' sync entry is still removed and True is returned, so a record that is already gone
            ' counts as done.
            If HistoricoChequeTrocoBOAux IsNot Nothing Then
                ' Rebinds the returned object to the BP's database object so that _consultar and
                ' _excluir both run on the server connection.
                HistoricoChequeTrocoBOAux.DefinirBDados(HistoricoChequeTrocoBPAux.BDados)
                HistoricoChequeTrocoBOAux._consultar()
                ' The flag is set only after _consultar has loaded the record, right before
                ' _excluir runs.
                HistoricoChequeTrocoBOAux.IcSincronizando = True
                HistoricoChequeTrocoBOAux._excluir()
            End If

            ' This line is reached only if the lookup and deletion did not throw. If this call
            ' itself throws, the method returns False even though the server row has already been
            ' deleted.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The counters are passed back unchanged with the Falha status, and the label names
            ' the table so a progress listener can tell which deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela HistoricoChequeTroco", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' False tells the caller that this entry was not completed, and its local sync record
            ' stays where it was.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same lookup, delete and drop-entry flow for Haver, keyed by branch plus record
    ''' id.
    ''' </summary>
    Private Function _excluirHaverServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFilial, IdHaver As String

            Dim HaverBPAux = New HaverBP(ServidorBDados, usuarioVO)
            Dim HaverBOAux = New HaverBO(HaverBPAux.BDados)


            ' The key has two positional parts: "4;1001" yields IdFilial "4" and IdHaver "1001".
            ' An empty DsChave splits into a single empty string, so vetor(1) throws and the entry
            ' fails.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = vetor(0)
            IdHaver = vetor(1)

            ' When no server row matches, the result is Nothing and control goes straight to
            ' removing the sync entry.
            HaverBOAux = HaverBPAux._obter(IdFilial, IdHaver)

            If HaverBOAux IsNot Nothing Then
                HaverBOAux.DefinirBDados(HaverBPAux.BDados)
                HaverBOAux._consultar()
                HaverBOAux.IcSincronizando = True
                HaverBOAux._excluir()
            End If

            ' The local entry is removed whether or not a Haver row existed on the server.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Haver", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the server GrupoTributacaoPIS row for one sync entry, using a single-part key.
    ''' </summary>
    Private Function _excluirGrupoTributacaoPISServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoTributacaoPIS As String

            Dim GrupoTributacaoPISBPAux = New GrupoTributacaoPISBP(ServidorBDados, usuarioVO)
            Dim GrupoTributacaoPISBOAux = New GrupoTributacaoPISBO(GrupoTributacaoPISBPAux.BDados)


            ' Only the first part is used: "7" and "7;9" both give IdGrupoTributacaoPIS "7".
            ' Splitting an empty string still yields one element, so an empty DsChave reaches
            ' _obter as "" instead of throwing. A Nothing DsChave throws here and ends in the
            ' Catch.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoTributacaoPIS = vetor(0)

            GrupoTributacaoPISBOAux = GrupoTributacaoPISBPAux._obter(IdGrupoTributacaoPIS)

            If GrupoTributacaoPISBOAux IsNot Nothing Then
                GrupoTributacaoPISBOAux.DefinirBDados(GrupoTributacaoPISBPAux.BDados)
                GrupoTributacaoPISBOAux._consultar()
                ' The sync flag goes on the reloaded object itself, which is the instance _excluir
                ' is then called on.
                GrupoTributacaoPISBOAux.IcSincronizando = True
                GrupoTributacaoPISBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' No success event is raised anywhere in these functions, only this failure report.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoTributacaoPIS", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoTipoRecebimento row on the server for one sync entry, keyed by a single id.
    ''' </summary>
    Private Function _excluirGrupoTipoRecebimentoServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoTipoRecebimento As String

            Dim GrupoTipoRecebimentoBPAux = New GrupoTipoRecebimentoBP(ServidorBDados, usuarioVO)
            Dim GrupoTipoRecebimentoBOAux = New GrupoTipoRecebimentoBO(GrupoTipoRecebimentoBPAux.BDados)


            ' The text between semicolons is passed on exactly as stored, with no trimming or
            ' number conversion, so " 5" and "5" reach _obter as different ids.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoTipoRecebimento = vetor(0)

            GrupoTipoRecebimentoBOAux = GrupoTipoRecebimentoBPAux._obter(IdGrupoTipoRecebimento)

            ' When no record is found, nothing is deleted, yet the function still reports success.
            If GrupoTipoRecebimentoBOAux IsNot Nothing Then
                GrupoTipoRecebimentoBOAux.DefinirBDados(GrupoTipoRecebimentoBPAux.BDados)
                GrupoTipoRecebimentoBOAux._consultar()
                GrupoTipoRecebimentoBOAux.IcSincronizando = True
                GrupoTipoRecebimentoBOAux._excluir()
            End If

            ' Removing the entry after the deletion means a deletion that throws leaves the entry
            ' for a later pass.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoTipoRecebimento", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoProdutoTef row on the server for one sync entry with a one-part key.
    ''' </summary>
    Private Function _excluirGrupoProdutoTefServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoProdutoTef As String

            Dim GrupoProdutoTefBPAux = New GrupoProdutoTefBP(ServidorBDados, usuarioVO)
            Dim GrupoProdutoTefBOAux = New GrupoProdutoTefBO(GrupoProdutoTefBPAux.BDados)


            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoProdutoTef = vetor(0)

            ' The lookup uses the BP's own connection, and the object it returns is rebound to
            ' that same database object on the next step.
            GrupoProdutoTefBOAux = GrupoProdutoTefBPAux._obter(IdGrupoProdutoTef)

            If GrupoProdutoTefBOAux IsNot Nothing Then
                GrupoProdutoTefBOAux.DefinirBDados(GrupoProdutoTefBPAux.BDados)
                ' _consultar runs before the flag is set and the delete is made, so _excluir acts
                ' on freshly loaded values.
                GrupoProdutoTefBOAux._consultar()
                GrupoProdutoTefBOAux.IcSincronizando = True
                GrupoProdutoTefBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The exception message goes both to the progress event and to the text log, and the
            ' log call also receives the exception object itself.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoProdutoTef", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoProduto row on the server for one sync entry, keyed by its group id alone.
    ''' </summary>
    Private Function _excluirGrupoProdutoServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoProduto As String

            Dim GrupoProdutoBPAux = New GrupoProdutoBP(ServidorBDados, usuarioVO)
            Dim GrupoProdutoBOAux = New GrupoProdutoBO(GrupoProdutoBPAux.BDados)


            ' For example, "12" gives IdGrupoProduto "12", and anything after a first semicolon is
            ' discarded.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoProduto = vetor(0)

            GrupoProdutoBOAux = GrupoProdutoBPAux._obter(IdGrupoProduto)

            If GrupoProdutoBOAux IsNot Nothing Then
                GrupoProdutoBOAux.DefinirBDados(GrupoProdutoBPAux.BDados)
                GrupoProdutoBOAux._consultar()
                GrupoProdutoBOAux.IcSincronizando = True
                ' An exception thrown by _excluir skips the entry removal and goes directly to the
                ' Catch.
                GrupoProdutoBOAux._excluir()
            End If

            ' The local entry is identified by IdSincronizacao, not by the table key parsed above.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoProduto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoNBM row on the server for one sync entry, keyed by a single id.
    ''' </summary>
    Private Function _excluirGrupoNBMServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoNBM As String

            Dim GrupoNBMBPAux = New GrupoNBMBP(ServidorBDados, usuarioVO)
            Dim GrupoNBMBOAux = New GrupoNBMBO(GrupoNBMBPAux.BDados)


            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoNBM = vetor(0)

            ' A single string id is enough for this table's _obter, and no branch part is read.
            GrupoNBMBOAux = GrupoNBMBPAux._obter(IdGrupoNBM)

            If GrupoNBMBOAux IsNot Nothing Then
                GrupoNBMBOAux.DefinirBDados(GrupoNBMBPAux.BDados)
                GrupoNBMBOAux._consultar()
                GrupoNBMBOAux.IcSincronizando = True
                ' The deletion runs through the BO, which carries the server database object set
                ' two lines above.
                GrupoNBMBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The label text passed here is what distinguishes this failure from the other tables'
            ' failures in the shared Sincronizacao log stream.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoNBM", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoContaDRE row on the server for one sync entry, keyed by branch and account
    ''' group.
    ''' </summary>
    Private Function _excluirGrupoContaDREServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFilial, IdGrupoConta As String

            Dim GrupoContaDREBPAux = New GrupoContaDREBP(ServidorBDados, usuarioVO)
            Dim GrupoContaDREBOAux = New GrupoContaDREBO(GrupoContaDREBPAux.BDados)


            ' The branch comes first and the account group second: "2;40" gives IdFilial "2" and
            ' IdGrupoConta "40". A key with only one part throws at vetor(1).
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = vetor(0)
            IdGrupoConta = vetor(1)

            ' The argument order must match the split order, or a different row would be looked
            ' up.
            GrupoContaDREBOAux = GrupoContaDREBPAux._obter(IdFilial, IdGrupoConta)

            If GrupoContaDREBOAux IsNot Nothing Then
                GrupoContaDREBOAux.DefinirBDados(GrupoContaDREBPAux.BDados)
                GrupoContaDREBOAux._consultar()
                GrupoContaDREBOAux.IcSincronizando = True
                GrupoContaDREBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoContaDRE", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            ' The Sincronizacao category is shared with every other table's deletion failure.
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoContaAReceber row on the server for one sync entry.
    ''' </summary>
    Private Function _excluirGrupoContaAReceberServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoConta As String

            Dim GrupoContaAReceberBPAux = New GrupoContaAReceberBP(ServidorBDados, usuarioVO)
            Dim GrupoContaAReceberBOAux = New GrupoContaAReceberBO(GrupoContaAReceberBPAux.BDados)


            ' Unlike GrupoContaDRE, this key has no branch part, so the first field is the group
            ' itself. A two-part key such as "2;40" would look up group "2".
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoConta = vetor(0)

            GrupoContaAReceberBOAux = GrupoContaAReceberBPAux._obter(IdGrupoConta)

            If GrupoContaAReceberBOAux IsNot Nothing Then
                GrupoContaAReceberBOAux.DefinirBDados(GrupoContaAReceberBPAux.BDados)
                GrupoContaAReceberBOAux._consultar()
                GrupoContaAReceberBOAux.IcSincronizando = True
                ' The deletion happens only on a non-Nothing object that was loaded by _consultar
                ' just before.
                GrupoContaAReceberBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoContaAReceber", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrupoCliente row on the server for one sync entry, keyed by one id.
    ''' </summary>
    Private Function _excluirGrupoClienteServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrupoCliente As String

            Dim GrupoClienteBPAux = New GrupoClienteBP(ServidorBDados, usuarioVO)
            Dim GrupoClienteBOAux = New GrupoClienteBO(GrupoClienteBPAux.BDados)


            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrupoCliente = vetor(0)

            ' The BO instance created above is replaced by whatever _obter returns, including
            ' Nothing.
            GrupoClienteBOAux = GrupoClienteBPAux._obter(IdGrupoCliente)

            If GrupoClienteBOAux IsNot Nothing Then
                GrupoClienteBOAux.DefinirBDados(GrupoClienteBPAux.BDados)
                GrupoClienteBOAux._consultar()
                GrupoClienteBOAux.IcSincronizando = True
                GrupoClienteBOAux._excluir()
            End If

            ' The entry is dropped on both paths, found and not found, as long as nothing threw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrupoCliente", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GrauInstrucao row on the server for one sync entry, keyed by a single id.
    ''' </summary>
    Private Function _excluirGrauInstrucaoServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdGrauInstrucao As String

            Dim GrauInstrucaoBPAux = New GrauInstrucaoBP(ServidorBDados, usuarioVO)
            Dim GrauInstrucaoBOAux = New GrauInstrucaoBO(GrauInstrucaoBPAux.BDados)


            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdGrauInstrucao = vetor(0)

            ' The first semicolon-separated field is the only one passed to _obter.
            GrauInstrucaoBOAux = GrauInstrucaoBPAux._obter(IdGrauInstrucao)

            If GrauInstrucaoBOAux IsNot Nothing Then
                GrauInstrucaoBOAux.DefinirBDados(GrauInstrucaoBPAux.BDados)
                GrauInstrucaoBOAux._consultar()
                GrauInstrucaoBOAux.IcSincronizando = True
                GrauInstrucaoBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' QtRegistroProcessado is reported as it was received, so the listener sees the
            ' position of the entry that failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GrauInstrucao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a GradeComissao row on the server for one sync entry. It uses the widest key in this
    ''' group, with four parts.
    ''' </summary>
    Private Function _excluirGradeComissaoServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFilial, IdGrupoComissao, IdOperacao, IdSubGrupoComissao As String

            Dim GradeComissaoBPAux = New GradeComissaoBP(ServidorBDados, usuarioVO)
            Dim GradeComissaoBOAux = New GradeComissaoBO(GradeComissaoBPAux.BDados)


            ' The parts are, in order, branch, commission group, operation and commission
            ' subgroup. For example, "1;3;5;2" gives IdFilial "1", IdGrupoComissao "3", IdOperacao
            ' "5" and IdSubGrupoComissao "2". A key with three or fewer parts throws and the entry
            ' fails.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = vetor(0)
            IdGrupoComissao = vetor(1)
            IdOperacao = vetor(2)
            IdSubGrupoComissao = vetor(3)

            ' All four parts are passed in the split order, and reordering them would target a
            ' different grid row.
            GradeComissaoBOAux = GradeComissaoBPAux._obter(IdFilial, IdGrupoComissao, IdOperacao, IdSubGrupoComissao)

            If GradeComissaoBOAux IsNot Nothing Then
                GradeComissaoBOAux.DefinirBDados(GradeComissaoBPAux.BDados)
                GradeComissaoBOAux._consultar()
                GradeComissaoBOAux.IcSincronizando = True
                GradeComissaoBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True is returned only after the server deletion and the local entry removal both
            ' completed without throwing.
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela GradeComissao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Funcionario row on the server for one sync entry, keyed by branch and employee id.
    ''' </summary>
    Private Function _excluirFuncionarioServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFilial, IdFuncionario As String

            Dim FuncionarioBPAux = New FuncionarioBP(ServidorBDados, usuarioVO)
            Dim FuncionarioBOAux = New FuncionarioBO(FuncionarioBPAux.BDados)


            ' The branch comes first and the employee second: "3;88" gives IdFilial "3" and
            ' IdFuncionario "88". An empty middle part, as in ";88", passes "" as the branch.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = vetor(0)
            IdFuncionario = vetor(1)

            FuncionarioBOAux = FuncionarioBPAux._obter(IdFilial, IdFuncionario)

            If FuncionarioBOAux IsNot Nothing Then
                FuncionarioBOAux.DefinirBDados(FuncionarioBPAux.BDados)
                FuncionarioBOAux._consultar()
                ' Like the other tables, the flag is set on the loaded record just before _excluir
                ' is called on it.
                FuncionarioBOAux.IcSincronizando = True
                FuncionarioBOAux._excluir()
            End If

            ' If the row had already been removed on the server, the entry is still cleared here.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Funcionario", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Funcao row on the server for one sync entry, keyed by one id.
    ''' </summary>
    Private Function _excluirFuncaoServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFuncao As String

            Dim FuncaoBPAux = New FuncaoBP(ServidorBDados, usuarioVO)
            Dim FuncaoBOAux = New FuncaoBO(FuncaoBPAux.BDados)


            ' A single-part key, so an entry with an empty DsChave is looked up with an empty id
            ' instead of failing.
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFuncao = vetor(0)

            FuncaoBOAux = FuncaoBPAux._obter(IdFuncao)

            ' Nothing from _obter means there is nothing to delete, and the function falls through
            ' to dropping the entry.
            If FuncaoBOAux IsNot Nothing Then
                FuncaoBOAux.DefinirBDados(FuncaoBPAux.BDados)
                FuncaoBOAux._consultar()
                FuncaoBOAux.IcSincronizando = True
                FuncaoBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Funcao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Fornecedor row on the server for one sync entry, keyed by branch and supplier id.
    ''' </summary>
    Private Function _excluirFornecedorServidor(
                                                SincronizacaoBO As SincronizacaoBO,
                                                QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer
                                             ) As Boolean
        Try

            Dim vetor As String()
            Dim IdFilial, IdFornecedor As String

            Dim FornecedorBPAux = New FornecedorBP(ServidorBDados, usuarioVO)
            Dim FornecedorBOAux = New FornecedorBO(FornecedorBPAux.BDados)


            ' Two positional parts, branch then supplier: "1;500" gives IdFilial "1" and
            ' IdFornecedor "500".
            vetor = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = vetor(0)
            IdFornecedor = vetor(1)

            ' Both ids are passed as strings in split order to the server-side BP.
            FornecedorBOAux = FornecedorBPAux._obter(IdFilial, IdFornecedor)

            If FornecedorBOAux IsNot Nothing Then
                FornecedorBOAux.DefinirBDados(FornecedorBPAux.BDados)
                FornecedorBOAux._consultar()
                FornecedorBOAux.IcSincronizando = True
                ' Reaching this call requires both a found record and a successful reload.
                FornecedorBOAux._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' The caller can rely on True meaning that the local entry for IdSincronizacao has
            ' been deleted.
            Return True

        Catch ex As Exception
            ' The status and the table label here let the progress listener mark this supplier
            ' deletion as failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Fornecedor", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
