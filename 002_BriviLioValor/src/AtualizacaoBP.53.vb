' Copies records queued for synchronisation from the local database to the server database, with
' one method per table. Each method builds two business-process objects of the same type, one on
' LocalBDados and one on ServidorBDados. It splits the queue entry's DsChave on semicolons and
' uses the parts to read the record from the local side. It then points the loaded object at the
' server connection and saves it there. The queue entry is removed with _excluirSincronizacaoLocal
' only after the read, and the save when a record was found, finish without error. Failures are
' reported through the Andamento event and LogErrosEmTxt; two connection-loss messages are
' rethrown, and any other failure returns False and leaves the entry queued.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Enumerador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Configuracao
Imports System.Transactions
Imports FirebirdSql.Data.FirebirdClient

Partial Public Class AtualizacaoBP

#Region "Declarações"
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#End Region

    ''' <summary>
    ''' Sends the NFeCTe record named by the queue entry to the server. Returns True once the local
    ''' queue entry has been deleted. QtTotalDeRegistro and QtRegistroProcessado are only passed on
    ''' to the error progress event.
    ''' </summary>
    Private Function _enviarNFeCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3, chave4, chave5 As String
        Dim objBO As NFeCTeBO = Nothing
        Try
            Dim bpLocal, bpServidor As NFeCTeBP
            bpLocal = New NFeCTeBP(LocalBDados, usuarioVO)
            bpServidor = New NFeCTeBP(ServidorBDados, usuarioVO)
            objBO = New NFeCTeBO(bpServidor.BDados)
            ' DsChave must hold at least five semicolon-separated fields, in the order _obter
            ' expects them. For example, "a;b;c;d;e" gives chave1 = "a" through chave5 = "e", and
            ' a sixth field would be ignored. With fewer fields, indexing raises
            ' IndexOutOfRangeException; the Catch logs it and the method returns False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            chave4 = arrChave(3)
            chave5 = arrChave(4)
            ' Reads the record from the local database. The result replaces the object built just
            ' above on the server connection.
            objBO = bpLocal._obter(chave1, chave2, chave3, chave4, chave5)
            ' When no local record matches the key, nothing is sent, but the queue entry is still
            ' deleted below. A key with no matching record therefore does not stay queued.
            If objBO IsNot Nothing Then
                ' Set before the save so that _salvar runs with the object's synchronising flag
                ' on.
                objBO.IcSincronizando = True
                ' Moves the loaded object from the local connection to the server's, so the
                ' following _salvar writes to the server instead of the table the object was read
                ' from.
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            ' Runs only after the read and save have finished. An exception in _obter or _salvar
            ' skips this line, so the entry stays queued for a later pass.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            ' Reports the failure with the counts passed in, the table name and the Erro status,
            ' before the error is written to the text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NFeCTe", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A closed connection, or a connection forcibly dropped by the remote host, is
            ' recognised only by finding these exact texts in the message. Those two cases are
            ' rethrown, so the failure leaves this method instead of being turned into False. Any
            ' other error falls through, including a key with too few fields. Because the match is
            ' plain text, a message worded differently is treated as an ordinary failure.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Same flow as the NFeCTe method, applied to the NfeMDFe table with a three-part key.
    ''' </summary>
    Private Function _enviarNfeMDFe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3 As String
        Dim objBO As NfeMDFeBO = Nothing
        Try
            Dim bpLocal, bpServidor As NfeMDFeBP
            bpLocal = New NfeMDFeBP(LocalBDados, usuarioVO)
            bpServidor = New NfeMDFeBP(ServidorBDados, usuarioVO)
            objBO = New NfeMDFeBO(bpServidor.BDados)
            ' Needs three fields; for example "x;y;z" gives chave1 "x", chave2 "y" and chave3 "z".
            ' A two-field key fails at arrChave(2), and the method returns False without deleting
            ' the entry.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            objBO = bpLocal._obter(chave1, chave2, chave3)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            ' Also reached when _obter returned Nothing, so the entry is cleared even though
            ' nothing was sent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NfeMDFe", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection-loss messages escape to the caller. Everything else has
            ' already been reported and logged, and ends as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a NotaEntrada record using a four-part key, following the same read-locally,
    ''' save-on-server, then dequeue order.
    ''' </summary>
    Private Function _enviarNotaEntrada(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3, chave4 As String
        Dim objBO As NotaEntradaBO = Nothing
        Try
            Dim bpLocal, bpServidor As NotaEntradaBP
            bpLocal = New NotaEntradaBP(LocalBDados, usuarioVO)
            bpServidor = New NotaEntradaBP(ServidorBDados, usuarioVO)
            objBO = New NotaEntradaBO(bpServidor.BDados)
            ' Four fields are required, for example "1;2;3;4". Any fields after the fourth are not
            ' read.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            chave4 = arrChave(3)
            objBO = bpLocal._obter(chave1, chave2, chave3, chave4)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                ' Relies on DefinirBDados having just switched the object to the server
                ' connection. Swapping these two lines would save through the connection the
                ' object was loaded with.
                objBO._salvar()
            End If
            ' Deletion happens after the save, so an interrupted transfer leaves the entry to be
            ' retried.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaEntrada", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a NotaSaida record identified by a three-part key, with the same error handling as the
    ''' other methods.
    ''' </summary>
    Private Function _enviarNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3 As String
        Dim objBO As NotaSaidaBO = Nothing
        Try
            Dim bpLocal, bpServidor As NotaSaidaBP
            bpLocal = New NotaSaidaBP(LocalBDados, usuarioVO)
            bpServidor = New NotaSaidaBP(ServidorBDados, usuarioVO)
            objBO = New NotaSaidaBO(bpServidor.BDados)
            ' Splitting "a;b;c" yields three elements, which are used in that order as the three
            ' lookup values.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            ' Returns Nothing when the local table has no row for the key; the guard below then
            ' skips the save.
            objBO = bpLocal._obter(chave1, chave2, chave3)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaSaida", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends an ObservacaoInventarioEstoque record identified by a three-part key.
    ''' </summary>
    Private Function _enviarObservacaoInventarioEstoque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3 As String
        Dim objBO As ObservacaoInventarioEstoqueBO = Nothing
        Try
            Dim bpLocal, bpServidor As ObservacaoInventarioEstoqueBP
            bpLocal = New ObservacaoInventarioEstoqueBP(LocalBDados, usuarioVO)
            bpServidor = New ObservacaoInventarioEstoqueBP(ServidorBDados, usuarioVO)
            objBO = New ObservacaoInventarioEstoqueBO(bpServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            ' The three key parts go to _obter in the same order they appear in DsChave.
            ' Reordering them changes which record is looked up.
            objBO = bpLocal._obter(chave1, chave2, chave3)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            ' Removes the queue row by IdSincronizacao, not by the key, so only this one entry is
            ' cleared.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ObservacaoInventarioEstoque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a PAFECF record identified by a two-part key.
    ''' </summary>
    Private Function _enviarPAFECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2 As String
        Dim objBO As PAFECFBO = Nothing
        Try
            Dim bpLocal, bpServidor As PAFECFBP
            bpLocal = New PAFECFBP(LocalBDados, usuarioVO)
            bpServidor = New PAFECFBP(ServidorBDados, usuarioVO)
            objBO = New PAFECFBO(bpServidor.BDados)
            ' Two fields are required, for example "a;b". A key without a semicolon gives a single
            ' element, so arrChave(1) throws and the method returns False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            objBO = bpLocal._obter(chave1, chave2)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PAFECF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same two message texts decide between rethrowing and returning False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a Pagamento record identified by a two-part key.
    ''' </summary>
    Private Function _enviarPagamento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2 As String
        Dim objBO As PagamentoBO = Nothing
        Try
            Dim bpLocal, bpServidor As PagamentoBP
            bpLocal = New PagamentoBP(LocalBDados, usuarioVO)
            bpServidor = New PagamentoBP(ServidorBDados, usuarioVO)
            objBO = New PagamentoBO(bpServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            ' Reads the record with the two key parts from the local database before anything is
            ' written to the server.
            objBO = bpLocal._obter(chave1, chave2)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            ' Reached only when the read and any save finished without throwing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Pagamento", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a PagamentoDeConta record identified by a three-part key.
    ''' </summary>
    Private Function _enviarPagamentoDeConta(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3 As String
        Dim objBO As PagamentoDeContaBO = Nothing
        Try
            Dim bpLocal, bpServidor As PagamentoDeContaBP
            bpLocal = New PagamentoDeContaBP(LocalBDados, usuarioVO)
            bpServidor = New PagamentoDeContaBP(ServidorBDados, usuarioVO)
            objBO = New PagamentoDeContaBO(bpServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            ' The object created on the server connection is discarded here; only the locally read
            ' record is saved.
            objBO = bpLocal._obter(chave1, chave2, chave3)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PagamentoDeConta", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a PagamentoDeDespesa record identified by a three-part key, using the same steps and
    ''' return rule as the other methods.
    ''' </summary>
    Private Function _enviarPagamentoDeDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3 As String
        Dim objBO As PagamentoDeDespesaBO = Nothing
        Try
            Dim bpLocal, bpServidor As PagamentoDeDespesaBP
            bpLocal = New PagamentoDeDespesaBP(LocalBDados, usuarioVO)
            bpServidor = New PagamentoDeDespesaBP(ServidorBDados, usuarioVO)
            objBO = New PagamentoDeDespesaBO(bpServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            objBO = bpLocal._obter(chave1, chave2, chave3)
            If objBO IsNot Nothing Then
                ' Flag set on the locally loaded object just before it is redirected and saved.
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PagamentoDeDespesa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a PagamentoPorCaixa record identified by a four-part key.
    ''' </summary>
    Private Function _enviarPagamentoPorCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3, chave4 As String
        Dim objBO As PagamentoPorCaixaBO = Nothing
        Try
            Dim bpLocal, bpServidor As PagamentoPorCaixaBP
            bpLocal = New PagamentoPorCaixaBP(LocalBDados, usuarioVO)
            bpServidor = New PagamentoPorCaixaBP(ServidorBDados, usuarioVO)
            objBO = New PagamentoPorCaixaBO(bpServidor.BDados)
            ' A key such as "1;2;3;4" maps to chave1 through chave4 in order. Three fields would
            ' fail at arrChave(3).
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            chave4 = arrChave(3)
            objBO = bpLocal._obter(chave1, chave2, chave3, chave4)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PagamentoPorCaixa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Rethrowing ends the current call with the original exception object, while any other
            ' error lets the method return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

    ''' <summary>
    ''' Sends a PagamentoPorCNAB240 record identified by a five-part key, the longest key among
    ''' these methods alongside NFeCTe.
    ''' </summary>
    Private Function _enviarPagamentoPorCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim bRetorno As Boolean
        Dim arrChave As String()
        Dim chave1, chave2, chave3, chave4, chave5 As String
        Dim objBO As PagamentoPorCNAB240BO = Nothing
        Try
            Dim bpLocal, bpServidor As PagamentoPorCNAB240BP
            bpLocal = New PagamentoPorCNAB240BP(LocalBDados, usuarioVO)
            bpServidor = New PagamentoPorCNAB240BP(ServidorBDados, usuarioVO)
            objBO = New PagamentoPorCNAB240BO(bpServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            chave4 = arrChave(3)
            chave5 = arrChave(4)
            ' All five parts are passed to the local lookup, for example "a;b;c;d;e". Fewer than
            ' five fields fail before this call.
            objBO = bpLocal._obter(chave1, chave2, chave3, chave4, chave5)
            If objBO IsNot Nothing Then
                objBO.IcSincronizando = True
                objBO.DefinirBDados(bpServidor.BDados)
                objBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            bRetorno = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PagamentoPorCNAB240", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection-loss messages are rethrown here as in every other method. Any other error
            ' has already been logged and ends as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then Throw ex
            bRetorno = False
        End Try
        Return bRetorno
    End Function

End Class
