' Copies single records from the server database into the local database, one pending
' synchronization entry at a time. Every _receber method follows the same path: it splits the
' entry's DsChave on ';', reads the record through a BP bound to ServidorBDados, rebinds the
' returned object to LocalBDados and saves it, then deletes the entry on the server. The order
' matters, because the server entry is removed only after the local save returned or after no
' record was found. Failures go to the Andamento event and to the text log. The two
' connection-loss messages are rethrown so the caller stops, and any other error makes the method
' return False.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum.Outros
Imports System.Data.SqlClient
Partial Public Class AtualizacaoBP

#Region " EVENTOS "
#End Region

#Region " MÉTODOS PRIVADOS RECEBENDO INFORMAÇÃOÕES DO SERVIDOR "

    ''' <summary>
    ''' Applies one TipoCaixa synchronization entry. It returns True when the entry was consumed and
    ''' deleted, and False when an error other than the two connection-loss cases left the entry in
    ''' place. QtRegistroProcessado and QtTotalDeRegistro are used only as arguments to Andamento
    ''' when an error is reported.
    ''' </summary>
    Private Function _receberTipoCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCaixaBPServidor As TipoCaixaBP
        Dim TipoCaixaBPLocal As TipoCaixaBP
        Dim TipoCaixaBOLocal As TipoCaixaBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            ' The record is fetched only through this server-bound BP, so the data always comes
            ' from ServidorBDados.
            TipoCaixaBPServidor = New TipoCaixaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCaixaBPLocal = New TipoCaixaBP(Me.LocalBDados, Me.usuarioVO)
            TipoCaixaBOLocal = New TipoCaixaBO(Me.LocalBDados)
            ' DsChave holds key parts separated by ';'. For "15;A", Campos is {"15","A"} and only
            ' "15" is used here. A key without ';' gives a one-element array, which is enough for
            ' this method.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The result of _obter replaces the BO built two lines above. Nothing means the key
            ' matched no record on the server.
            TipoCaixaBOLocal = TipoCaixaBPServidor._obter(DsChave)
            ' When nothing was found, no local change is made, but the entry is still deleted
            ' below. A record missing on the server therefore removes nothing locally.
            If Not TipoCaixaBOLocal Is Nothing Then
                ' The flag is set before _salvar, so the save runs with the synchronizing state
                ' on.
                TipoCaixaBOLocal.IcSincronizando = True
                ' Rebinding the object read from the server to LocalBDados is what points the
                ' following _salvar at the local database.
                TipoCaixaBOLocal.DefinirBDados(Me.LocalBDados)
                TipoCaixaBOLocal._salvar()
            End If
            ' This is reached only after _salvar returned. If the save throws, control jumps to
            ' Catch and the server entry stays pending.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            ' Reports the failure as an Erro-type progress event that carries the exception text.
            ' The counters are passed through unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The match is on these exact Portuguese provider texts, a closed connection or a
            ' connection dropped by the remote host. Either one is rethrown so the caller does not
            ' go on with a lost connection. The same failure reported with other wording falls
            ' through to Return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' Any other failure ends here, leaving the synchronization entry undeleted on the
            ' server.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoCartaFrete synchronization entry with the same fetch, save and delete
    ''' sequence as the other _receber methods. The result is True once the entry is deleted and
    ''' False on a swallowed error.
    ''' </summary>
    Private Function _receberTipoCartaFrete(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCartaFreteBPServidor As TipoCartaFreteBP
        Dim TipoCartaFreteBPLocal As TipoCartaFreteBP
        Dim TipoCartaFreteBOLocal As TipoCartaFreteBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoCartaFreteBPServidor = New TipoCartaFreteBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCartaFreteBPLocal = New TipoCartaFreteBP(Me.LocalBDados, Me.usuarioVO)
            TipoCartaFreteBOLocal = New TipoCartaFreteBO(Me.LocalBDados)
            ' Only the first ';'-separated part identifies a TipoCartaFrete record. Any further
            ' parts in DsChave are ignored.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' Reads from the server. A Nothing result skips the local save but still lets the
            ' entry be deleted.
            TipoCartaFreteBOLocal = TipoCartaFreteBPServidor._obter(DsChave)
            If Not TipoCartaFreteBOLocal Is Nothing Then
                TipoCartaFreteBOLocal.IcSincronizando = True
                ' The object keeps its server data but is rebound so that _salvar writes it
                ' through LocalBDados.
                TipoCartaFreteBOLocal.DefinirBDados(Me.LocalBDados)
                TipoCartaFreteBOLocal._salvar()
            End If
            ' The deletion follows the save, so a failed save keeps the entry for another attempt.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCartaFrete", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection loss is rethrown to abort the caller's loop, while record-level errors
            ' only return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoCartao synchronization entry, copying the server record into the local
    ''' database and then deleting the entry.
    ''' </summary>
    Private Function _receberTipoCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCartaoBPServidor As TipoCartaoBP
        Dim TipoCartaoBPLocal As TipoCartaoBP
        Dim TipoCartaoBOLocal As TipoCartaoBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoCartaoBPServidor = New TipoCartaoBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCartaoBPLocal = New TipoCartaoBP(Me.LocalBDados, Me.usuarioVO)
            TipoCartaoBOLocal = New TipoCartaoBO(Me.LocalBDados)
            ' For DsChave "8", Split returns {"8"}, and Campos(0) is the whole key.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The record always comes from the server BP. If the record is missing, the local
            ' database is left as it is.
            TipoCartaoBOLocal = TipoCartaoBPServidor._obter(DsChave)
            If Not TipoCartaoBOLocal Is Nothing Then
                ' IcSincronizando is set on the object taken from the server before it is saved
                ' locally.
                TipoCartaoBOLocal.IcSincronizando = True
                TipoCartaoBOLocal.DefinirBDados(Me.LocalBDados)
                TipoCartaoBOLocal._salvar()
            End If
            ' The entry is deleted whether or not a record was found, but only when no exception
            ' occurred before this point.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            ' The table name in the message tells the listener which kind of record failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only these two message texts propagate. Everything else is contained inside this
            ' method.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoCartaoCliente synchronization entry, reading by the first key part on the
    ''' server and saving locally.
    ''' </summary>
    Private Function _receberTipoCartaoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCartaoClienteBPServidor As TipoCartaoClienteBP
        Dim TipoCartaoClienteBPLocal As TipoCartaoClienteBP
        Dim TipoCartaoClienteBOLocal As TipoCartaoClienteBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoCartaoClienteBPServidor = New TipoCartaoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCartaoClienteBPLocal = New TipoCartaoClienteBP(Me.LocalBDados, Me.usuarioVO)
            TipoCartaoClienteBOLocal = New TipoCartaoClienteBO(Me.LocalBDados)
            ' A trailing ';' such as "12;" yields {"12",""}, and Campos(0) is still "12".
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' Nothing from _obter leads straight to deleting the entry without touching the local
            ' table.
            TipoCartaoClienteBOLocal = TipoCartaoClienteBPServidor._obter(DsChave)
            If Not TipoCartaoClienteBOLocal Is Nothing Then
                TipoCartaoClienteBOLocal.IcSincronizando = True
                ' The rebinding must come before _salvar, because the save uses whichever database
                ' the object is bound to at that moment.
                TipoCartaoClienteBOLocal.DefinirBDados(Me.LocalBDados)
                TipoCartaoClienteBOLocal._salvar()
            End If
            ' The server entry is removed only after the local write returned.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            ' The event is raised before the log is written and before any rethrow, so listeners
            ' see the error even when it propagates.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCartaoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoContaAPagar synchronization entry, returning False instead of throwing for
    ''' errors that are not connection losses.
    ''' </summary>
    Private Function _receberTipoContaAPagar(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoContaAPagarBPServidor As TipoContaAPagarBP
        Dim TipoContaAPagarBPLocal As TipoContaAPagarBP
        Dim TipoContaAPagarBOLocal As TipoContaAPagarBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoContaAPagarBPServidor = New TipoContaAPagarBP(Me.ServidorBDados, Me.usuarioVO)
            TipoContaAPagarBPLocal = New TipoContaAPagarBP(Me.LocalBDados, Me.usuarioVO)
            TipoContaAPagarBOLocal = New TipoContaAPagarBO(Me.LocalBDados)
            ' The key uses the same ';'-separated format as the other entries, and only part zero
            ' is needed for this table.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The server lookup decides whether a local save happens at all.
            TipoContaAPagarBOLocal = TipoContaAPagarBPServidor._obter(DsChave)
            If Not TipoContaAPagarBOLocal Is Nothing Then
                TipoContaAPagarBOLocal.IcSincronizando = True
                ' The object is switched to the local database so that the following save writes
                ' it locally.
                TipoContaAPagarBOLocal.DefinirBDados(Me.LocalBDados)
                TipoContaAPagarBOLocal._salvar()
            End If
            ' If the save fails, this deletion is skipped and the entry stays pending on the
            ' server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoContaAPagar", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A connection closed mid-run or dropped by the remote host is rethrown unchanged to
            ' the caller.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoContaAReceber synchronization entry with the single-part key used by most of
    ''' the methods here.
    ''' </summary>
    Private Function _receberTipoContaAReceber(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoContaAReceberBPServidor As TipoContaAReceberBP
        Dim TipoContaAReceberBPLocal As TipoContaAReceberBP
        Dim TipoContaAReceberBOLocal As TipoContaAReceberBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoContaAReceberBPServidor = New TipoContaAReceberBP(Me.ServidorBDados, Me.usuarioVO)
            TipoContaAReceberBPLocal = New TipoContaAReceberBP(Me.LocalBDados, Me.usuarioVO)
            TipoContaAReceberBOLocal = New TipoContaAReceberBO(Me.LocalBDados)
            ' For "21;x;y", Campos(0) is "21", and the later parts are not read.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The lookup goes to the server. When it returns Nothing, the If below does nothing.
            TipoContaAReceberBOLocal = TipoContaAReceberBPServidor._obter(DsChave)
            If Not TipoContaAReceberBOLocal Is Nothing Then
                ' The save runs with the synchronizing flag set to True.
                TipoContaAReceberBOLocal.IcSincronizando = True
                TipoContaAReceberBOLocal.DefinirBDados(Me.LocalBDados)
                TipoContaAReceberBOLocal._salvar()
            End If
            ' This is reached after a successful save or after a lookup that found nothing, and in
            ' both cases the entry is deleted.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoContaAReceber", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Rethrowing here bypasses Return False, so the caller sees an exception rather than a
            ' result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoCorrecaoNotaSaida synchronization entry, moving the server record into the
    ''' local database.
    ''' </summary>
    Private Function _receberTipoCorrecaoNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCorrecaoNotaSaidaBPServidor As TipoCorrecaoNotaSaidaBP
        Dim TipoCorrecaoNotaSaidaBPLocal As TipoCorrecaoNotaSaidaBP
        Dim TipoCorrecaoNotaSaidaBOLocal As TipoCorrecaoNotaSaidaBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoCorrecaoNotaSaidaBPServidor = New TipoCorrecaoNotaSaidaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCorrecaoNotaSaidaBPLocal = New TipoCorrecaoNotaSaidaBP(Me.LocalBDados, Me.usuarioVO)
            TipoCorrecaoNotaSaidaBOLocal = New TipoCorrecaoNotaSaidaBO(Me.LocalBDados)
            ' The record is identified by the text before the first ';'.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The object returned by the server BP carries the data that will be written locally.
            TipoCorrecaoNotaSaidaBOLocal = TipoCorrecaoNotaSaidaBPServidor._obter(DsChave)
            If Not TipoCorrecaoNotaSaidaBOLocal Is Nothing Then
                TipoCorrecaoNotaSaidaBOLocal.IcSincronizando = True
                ' After this call the same instance writes to LocalBDados instead of the database
                ' it was read from.
                TipoCorrecaoNotaSaidaBOLocal.DefinirBDados(Me.LocalBDados)
                TipoCorrecaoNotaSaidaBOLocal._salvar()
            End If
            ' The entry is consumed only once the local side has been brought up to date or the
            ' record was found absent.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCorrecaoNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Errors tied to the connection state escape this method, and all others are turned
            ' into False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoCTe synchronization entry, whose key has two parts. A DsChave without ';'
    ''' makes Campos(1) throw IndexOutOfRangeException, which is caught, logged and returns False,
    ''' so that entry is never deleted here.
    ''' </summary>
    Private Function _receberTipoCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCTeBPServidor As TipoCTeBP
        Dim TipoCTeBPLocal As TipoCTeBP
        Dim TipoCTeBOLocal As TipoCTeBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Dim Chave1 As String
        Try
            TipoCTeBPServidor = New TipoCTeBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCTeBPLocal = New TipoCTeBP(Me.LocalBDados, Me.usuarioVO)
            TipoCTeBOLocal = New TipoCTeBO(Me.LocalBDados)
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' For DsChave "3;55", DsChave becomes "3" and Chave1 becomes "55", and both are passed
            ' to _obter.
            Chave1 = Campos(1)
            ' The server lookup for this table needs both key parts.
            TipoCTeBOLocal = TipoCTeBPServidor._obter(DsChave, Chave1)
            If Not TipoCTeBOLocal Is Nothing Then
                TipoCTeBOLocal.IcSincronizando = True
                ' The object is rebound to the local database before the save, as in the
                ' single-key methods.
                TipoCTeBOLocal.DefinirBDados(Me.LocalBDados)
                TipoCTeBOLocal._salvar()
            End If
            ' Deletion depends only on reaching this line, not on whether a record was found.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCTe", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same two connection messages are rethrown. A malformed key is not among them, so
            ' it returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoCtrc synchronization entry, which also uses a two-part key. An entry without
    ''' ';' fails at Campos(1) and stays on the server.
    ''' </summary>
    Private Function _receberTipoCtrc(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCtrcBPServidor As TipoCtrcBP
        Dim TipoCtrcBPLocal As TipoCtrcBP
        Dim TipoCtrcBOLocal As TipoCtrcBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Dim Chave1 As String
        Try
            TipoCtrcBPServidor = New TipoCtrcBP(Me.ServidorBDados, Me.usuarioVO)
            TipoCtrcBPLocal = New TipoCtrcBP(Me.LocalBDados, Me.usuarioVO)
            TipoCtrcBOLocal = New TipoCtrcBO(Me.LocalBDados)
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' For "4;1", Chave1 is "1". Only the first two parts are read, so "4;1;9" behaves the
            ' same as "4;1".
            Chave1 = Campos(1)
            ' The composite key (DsChave, Chave1) selects the record on the server.
            TipoCtrcBOLocal = TipoCtrcBPServidor._obter(DsChave, Chave1)
            If Not TipoCtrcBOLocal Is Nothing Then
                TipoCtrcBOLocal.IcSincronizando = True
                TipoCtrcBOLocal.DefinirBDados(Me.LocalBDados)
                ' Saves locally with the synchronizing flag already set and the local database
                ' already bound.
                TipoCtrcBOLocal._salvar()
            End If
            ' The server entry is removed only after the two-part lookup and the optional save
            ' completed.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoCtrc", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A lost connection aborts the caller, while other TipoCtrc errors are reported and
            ' return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoDespesa synchronization entry, reading the record from the server by its
    ''' first key part and saving it locally.
    ''' </summary>
    Private Function _receberTipoDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDespesaBPServidor As TipoDespesaBP
        Dim TipoDespesaBPLocal As TipoDespesaBP
        Dim TipoDespesaBOLocal As TipoDespesaBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoDespesaBPServidor = New TipoDespesaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoDespesaBPLocal = New TipoDespesaBP(Me.LocalBDados, Me.usuarioVO)
            TipoDespesaBOLocal = New TipoDespesaBO(Me.LocalBDados)
            ' Only the first ';'-separated part of the key is used.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' A Nothing result means there is nothing to copy, so only the entry deletion follows.
            TipoDespesaBOLocal = TipoDespesaBPServidor._obter(DsChave)
            If Not TipoDespesaBOLocal Is Nothing Then
                TipoDespesaBOLocal.IcSincronizando = True
                ' The object is bound to LocalBDados so that its save goes to the local database.
                TipoDespesaBOLocal.DefinirBDados(Me.LocalBDados)
                TipoDespesaBOLocal._salvar()
            End If
            ' Deleting after saving means a save failure leaves the entry for a later attempt.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' These rethrows are the only way an exception leaves this method.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoDivergenciaCaixa synchronization entry, copying the server record into the
    ''' local database.
    ''' </summary>
    Private Function _receberTipoDivergenciaCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDivergenciaCaixaBPServidor As TipoDivergenciaCaixaBP
        Dim TipoDivergenciaCaixaBPLocal As TipoDivergenciaCaixaBP
        Dim TipoDivergenciaCaixaBOLocal As TipoDivergenciaCaixaBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoDivergenciaCaixaBPServidor = New TipoDivergenciaCaixaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoDivergenciaCaixaBPLocal = New TipoDivergenciaCaixaBP(Me.LocalBDados, Me.usuarioVO)
            TipoDivergenciaCaixaBOLocal = New TipoDivergenciaCaixaBO(Me.LocalBDados)
            ' The key is split on ';', and only part zero identifies this record.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The record is read from the server side. When it is missing, no local write happens.
            TipoDivergenciaCaixaBOLocal = TipoDivergenciaCaixaBPServidor._obter(DsChave)
            If Not TipoDivergenciaCaixaBOLocal Is Nothing Then
                TipoDivergenciaCaixaBOLocal.IcSincronizando = True
                ' The switch to the local database comes right before the save and after the flag
                ' is set.
                TipoDivergenciaCaixaBOLocal.DefinirBDados(Me.LocalBDados)
                TipoDivergenciaCaixaBOLocal._salvar()
            End If
            ' The entry is deleted once no exception has occurred up to this point.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoDivergenciaCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A connection lost mid-run is escalated, and other errors are absorbed into the False
            ' result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoDocumentoDespesa synchronization entry with the single-part key.
    ''' </summary>
    Private Function _receberTipoDocumentoDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDocumentoDespesaBPServidor As TipoDocumentoDespesaBP
        Dim TipoDocumentoDespesaBPLocal As TipoDocumentoDespesaBP
        Dim TipoDocumentoDespesaBOLocal As TipoDocumentoDespesaBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoDocumentoDespesaBPServidor = New TipoDocumentoDespesaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoDocumentoDespesaBPLocal = New TipoDocumentoDespesaBP(Me.LocalBDados, Me.usuarioVO)
            TipoDocumentoDespesaBOLocal = New TipoDocumentoDespesaBO(Me.LocalBDados)
            ' For "30", Campos is {"30"}, so indexing part zero is always valid for a non-null
            ' DsChave.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The server BP returns the record, or Nothing when the key is not found.
            TipoDocumentoDespesaBOLocal = TipoDocumentoDespesaBPServidor._obter(DsChave)
            If Not TipoDocumentoDespesaBOLocal Is Nothing Then
                TipoDocumentoDespesaBOLocal.IcSincronizando = True
                ' After rebinding, _salvar targets the local database.
                TipoDocumentoDespesaBOLocal.DefinirBDados(Me.LocalBDados)
                TipoDocumentoDespesaBOLocal._salvar()
            End If
            ' The entry removal happens after the local update, keeping failed entries pending.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoDocumentoDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection texts are rethrown.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies one TipoDocumentoECF synchronization entry, the last type handled in this part of
    ''' the class.
    ''' </summary>
    Private Function _receberTipoDocumentoECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDocumentoECFBPServidor As TipoDocumentoECFBP
        Dim TipoDocumentoECFBPLocal As TipoDocumentoECFBP
        Dim TipoDocumentoECFBOLocal As TipoDocumentoECFBO = Nothing
        Dim DsChave As String
        Dim Campos() As String
        Try
            TipoDocumentoECFBPServidor = New TipoDocumentoECFBP(Me.ServidorBDados, Me.usuarioVO)
            TipoDocumentoECFBPLocal = New TipoDocumentoECFBP(Me.LocalBDados, Me.usuarioVO)
            TipoDocumentoECFBOLocal = New TipoDocumentoECFBO(Me.LocalBDados)
            ' The key is split on ';', and only the first part is needed here.
            Campos = SincronizacaoBO.DsChave.Split(";")
            DsChave = Campos(0)
            ' The read goes through the server-bound BP. Nothing skips the save but not the
            ' deletion.
            TipoDocumentoECFBOLocal = TipoDocumentoECFBPServidor._obter(DsChave)
            If Not TipoDocumentoECFBOLocal Is Nothing Then
                TipoDocumentoECFBOLocal.IcSincronizando = True
                ' The object is rebound to LocalBDados so that the following _salvar writes
                ' locally.
                TipoDocumentoECFBOLocal.DefinirBDados(Me.LocalBDados)
                TipoDocumentoECFBOLocal._salvar()
            End If
            ' This is reached only when the lookup and any save finished without an exception.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoDocumentoECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection loss propagates to stop the caller.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' Other errors leave the entry on the server and report failure as False.
            Return False
        End Try
    End Function

#End Region

End Class
