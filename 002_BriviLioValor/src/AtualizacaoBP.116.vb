' Removes from the server database the records that pending sync entries mark as deleted, with one
' private function per table. Every function reads the record's key fields from the entry's
' DsChave. It then fetches the record through that table's BP, which is built on the shared
' ServidorBDados and usuarioVO. It reloads the record, marks it as syncing and deletes it, and
' only then removes the sync entry through _excluirSincronizacaoLocal. A failure at any step
' raises Andamento with Erro, writes the exception through LogErrosEmTxt.Escrever and returns
' False, so the entry is not removed.
Imports fbUtils
Imports _Sistema._Sistema
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.LogErrosEmTxt
Imports System.ServiceModel
Imports FusionClass
Partial Public Class AtualizacaoBP

#Region "Excluir Objetos"
    ''' <summary>
    ''' Deletes on the server the ContaPosicaoLiquidez named by one pending sync entry, then clears
    ''' that entry. Returns True when the record was deleted or was already absent, and False on any
    ''' exception. No exception reaches the caller. The other deletions in this region follow the
    ''' same steps and differ only in type and key layout.
    ''' </summary>
    Private Function _excluirContaPosicaoLiquidezServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            ' The BP is built on the server connection and the current user. Its BDados is passed
            ' to the new BO and later to DefinirBDados, so the fetch, the reload and the delete
            ' all use that one connection.
            Dim ObjetoBP = New ContaPosicaoLiquidezBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaPosicaoLiquidezBO(ObjetoBP.BDados)
            ' DsChave holds the key fields joined by ";" in the order read below, here
            ' "IdPosicao;NuConta". A key with fewer parts throws IndexOutOfRangeException, which
            ' is reported and leaves the entry pending. Extra parts are ignored. Key values cannot
            ' themselves contain ";".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' The parts are used exactly as split, with no trimming or conversion. A key written
            ' as "5 ; 9" passes "5 " and " 9" on to _obter.
            Dim IdPosicao As String = Valores(0)
            Dim NuConta As String = Valores(1)


            ' A Nothing result means the server has no such record, so there is nothing to delete
            ' and the entry is still cleared.
            ObjetoBO = ObjetoBP._obter(IdPosicao, NuConta)
            If Not ObjetoBO Is Nothing Then
                ' Binds the fetched object to the server connection, so the reload and the delete
                ' both run against the server database.
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ' Set between _consultar and _excluir, so the flag is on when the delete runs.
                ObjetoBO.IcSincronizando = True
                ' If _excluir throws, the catch reports it and the sync entry is not removed, so
                ' the deletion stays pending.
                ObjetoBO._excluir()
            End If
            ' Reached only when the server delete succeeded or there was nothing to delete. If
            ' this call throws, the server record is already gone but the function returns False
            ' and the entry stays pending. A repeat then takes the Nothing branch and clears the
            ' entry, provided _obter returns Nothing for a missing record.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True tells the caller that this entry is finished. False, from the catch below,
            ' means the entry is still pending and the failure has already been reported.
            Return True
        Catch ex As Exception
            ' The message names the table. The counts are passed through unchanged, so the
            ' listener can place the failure within the run.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaPosicaoLiquidez", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' The text log receives the whole exception under "Sincronizacao", while the event
            ' above carries only its message.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Example key: "7;1020" gives IdPessoa "7" and NuConta "1020". The key "7" alone throws at
    ''' Valores(1), and the entry stays pending.
    ''' </summary>
    Private Function _excluirContaGerencialServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaGerencialBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaGerencialBO(ObjetoBP.BDados)
            ' Key layout "IdPessoa;NuConta".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdPessoa As String = Valores(0)
            Dim NuConta As String = Valores(1)


            ' The BO created just above is replaced by whatever _obter returns, so only the
            ' fetched object, or Nothing, reaches the check below.
            ObjetoBO = ObjetoBP._obter(IdPessoa, NuConta)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            ' This call is skipped whenever an earlier step throws, and that is what keeps a
            ' failed deletion queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A False return never reaches this entry's removal, so the same DsChave is read again
            ' whenever this entry is processed again.
            Return False
        End Try
    End Function
    Private Function _excluirContaFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaFidelidadeBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaFidelidadeBO(ObjetoBP.BDados)
            ' Only the first part, IdPessoa, is read, and any further parts are ignored.
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' An empty DsChave does not throw here. Splitting "" yields one empty part, so
            ' IdPessoa becomes "" and that value goes to _obter.
            Dim IdPessoa As String = Valores(0)


            ' This is the only function in this group whose lookup takes a single key value.
            ObjetoBO = ObjetoBP._obter(IdPessoa)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaDREServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaDREBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaDREBO(ObjetoBP.BDados)
            ' Key layout "IdDRE;NuPeriodo".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' Example key: "3;12" gives IdDRE "3" and NuPeriodo "12". Both are passed to _obter as
            ' strings.
            Dim IdDRE As String = Valores(0)
            Dim NuPeriodo As String = Valores(1)


            ObjetoBO = ObjetoBP._obter(IdDRE, NuPeriodo)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            ' This runs both after a successful delete and when _obter found nothing, so a DRE
            ' record already missing on the server still clears its entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaDRE", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaContabilServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaContabilBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaContabilBO(ObjetoBP.BDados)
            ' Key layout "IdPlano;codigo00".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' Example key: "4;1.1.01" gives IdPlano "4" and codigo00 "1.1.01". Dots are kept
            ' because only ";" splits the key.
            Dim IdPlano As String = Valores(0)
            Dim codigo00 As String = Valores(1)


            ' The arguments go to _obter in the same order as the key parts, first IdPlano and
            ' then codigo00.
            ObjetoBO = ObjetoBP._obter(IdPlano, codigo00)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaContabil", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaAReceberDeReceitaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaAReceberDeReceitaBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaAReceberDeReceitaBO(ObjetoBP.BDados)
            ' Three parts, "IdPessoa;IdEmpresa;NuLancamento". A two-part key in the ContaAReceber
            ' layout fails here with an index error.
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdPessoa As String = Valores(0)
            Dim IdEmpresa As String = Valores(1)
            Dim NuLancamento As String = Valores(2)


            ' The three values are passed in key order. A key written in a different order still
            ' splits without error, but it looks up a different record.
            ObjetoBO = ObjetoBP._obter(IdPessoa, IdEmpresa, NuLancamento)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            ' This is reached only after _obter returned Nothing or _excluir finished without
            ' throwing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaAReceberDeReceita", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaAReceberServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaAReceberBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaAReceberBO(ObjetoBP.BDados)
            ' Key layout "IdPessoa;NuLancamento".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdPessoa As String = Valores(0)
            ' Example key: "12;88" gives IdPessoa "12" and NuLancamento "88". The three-part key
            ' "12;1;88" would give NuLancamento "1", because the third part is ignored.
            Dim NuLancamento As String = Valores(1)


            ' A Nothing result skips the delete but still clears the entry below.
            ObjetoBO = ObjetoBP._obter(IdPessoa, NuLancamento)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaAReceber", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaAPagarDeNotaEntradaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaAPagarDeNotaEntradaBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaAPagarDeNotaEntradaBO(ObjetoBP.BDados)
            ' Five parts in this order:
            ' "IdFornecedor;IdEmpresa;IcTipoMovimento;IdMovimentacao;NuTitulo". For example,
            ' "10;2;1;55;3" gives IdFornecedor 10, IdEmpresa 2, IcTipoMovimento 1, IdMovimentacao
            ' 55 and NuTitulo 3.
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdFornecedor As String = Valores(0)
            Dim IdEmpresa As String = Valores(1)
            Dim IcTipoMovimento As String = Valores(2)
            Dim IdMovimentacao As String = Valores(3)
            Dim NuTitulo As String = Valores(4)


            ' All five values are strings in key order. A key with two parts swapped splits
            ' without error and looks up, or misses, a different title instead of failing.
            ObjetoBO = ObjetoBP._obter(IdFornecedor, IdEmpresa, IcTipoMovimento, IdMovimentacao, NuTitulo)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            ' This is not reached if any of the five index reads above throws, for example on a
            ' key with four parts.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaAPagarDeNotaEntrada", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaAPagarDeDespesaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaAPagarDeDespesaBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaAPagarDeDespesaBO(ObjetoBP.BDados)
            ' Key layout "IdFornecedor;IdEmpresa;NuTitulo".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdFornecedor As String = Valores(0)
            Dim IdEmpresa As String = Valores(1)
            ' Example key: "10;2;3" gives IdFornecedor "10", IdEmpresa "2" and NuTitulo "3". The
            ' two-part key "10;3" used by ContaAPagar throws at Valores(2).
            Dim NuTitulo As String = Valores(2)


            ObjetoBO = ObjetoBP._obter(IdFornecedor, IdEmpresa, NuTitulo)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The message passed here reads "Exclusao Servidor da Tabela ContaAPagarDeDespesa", so
            ' a listener can tell this table's errors apart from the other tables' errors.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaAPagarDeDespesa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirContaAPagarServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ContaAPagarBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ContaAPagarBO(ObjetoBP.BDados)
            ' Key layout "IdFornecedor;NuTitulo".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' Example key: "10;3" gives IdFornecedor "10" and NuTitulo "3". Any third part is
            ' ignored.
            Dim IdFornecedor As String = Valores(0)
            Dim NuTitulo As String = Valores(1)


            ObjetoBO = ObjetoBP._obter(IdFornecedor, NuTitulo)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            ' The entry is removed even when the title was already absent on the server.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ContaAPagar", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirConsumoComandaEletronicaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ConsumoComandaEletronicaBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ConsumoComandaEletronicaBO(ObjetoBP.BDados)
            ' Key layout "IdEstabelecimento;IdMesa;IdConsumo".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' Example key: "1;15;240" gives IdEstabelecimento "1", IdMesa "15" and IdConsumo
            ' "240".
            Dim IdEstabelecimento As String = Valores(0)
            Dim IdMesa As String = Valores(1)
            Dim IdConsumo As String = Valores(2)


            ' The three parts are passed to _obter in this order, so the key must list the
            ' establishment, then the table, then the consumption.
            ObjetoBO = ObjetoBP._obter(IdEstabelecimento, IdMesa, IdConsumo)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ConsumoComandaEletronica", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirConsultaChequeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ConsultaChequeBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ConsultaChequeBO(ObjetoBP.BDados)
            ' Four parts, "IdEmpresa;NuCheque;IcOrigem;DtEntrada". DtEntrada stays text exactly as
            ' written in the key, because no date parsing happens here.
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Valores(0)
            Dim NuCheque As String = Valores(1)
            Dim IcOrigem As String = Valores(2)
            Dim DtEntrada As String = Valores(3)


            ' DtEntrada reaches _obter as the raw text from the key. The lookup can only match if
            ' that text is in whatever form _obter accepts.
            ObjetoBO = ObjetoBP._obter(IdEmpresa, NuCheque, IcOrigem, DtEntrada)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The message passed here names ConsultaCheque. Like the other functions, this one
            ' passes both counts through unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ConsultaCheque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    Private Function _excluirConPagServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObjetoBP = New ConPagBP(ServidorBDados, usuarioVO)
            Dim ObjetoBO = New ConPagBO(ObjetoBP.BDados)
            ' Key layout "IdConta;nunotEnt".
            Dim Valores() As String = SincronizacaoBO.DsChave.Split(";")
            ' Example key: "9;501" gives IdConta "9" and nunotEnt "501".
            Dim IdConta As String = Valores(0)
            Dim nunotEnt As String = Valores(1)


            ObjetoBO = ObjetoBP._obter(IdConta, nunotEnt)
            If Not ObjetoBO Is Nothing Then
                ObjetoBO.DefinirBDados(ObjetoBP.BDados)
                ObjetoBO._consultar()
                ObjetoBO.IcSincronizando = True
                ObjetoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' Reached only after the server delete succeeded or the record was absent, and after
            ' the entry was removed without error.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao" & " " & "Servidor da Tabela" & " " & "ConPag", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' False here has the same meaning as in every function above: the event has been
            ' raised, the error has been logged and the entry is still pending.
            Return False
        End Try
    End Function
#End Region

End Class
