' Copies locally stored rows of several "Tipo..." lookup tables up to the server database, one
' private function per table, each driven by a single synchronization entry. Each function reads
' the row key from the entry's semicolon-separated DsChave and loads the row through a BP bound to
' LocalBDados. It then points the loaded BO at the server connection, flags it with
' IcSincronizando, saves it and removes the local entry. On failure it raises Andamento with
' AndamentoProcessamento.Erro, writes a text log and returns False, except for two connection-lost
' messages, which are rethrown to the caller.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador


Partial Public Class AtualizacaoBP
#Region "Eventos Customizados"
#End Region

#Region "Metodos Privados"
    ''' <summary>
    ''' Handles one TipoCaixa sync entry, returning True when the entry was processed and removed
    ''' and False when a non-connection error was logged. The key goes through CByte, so it must be
    ''' a whole number from 0 to 255. DsChave "7" yields _obter(7). "300" raises OverflowException,
    ''' and "abc" or an empty key raise InvalidCastException. Both end in the Catch with False and
    ''' the entry left in place.
    ''' </summary>
    Private Function _enviarTipoCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCaixaBO As TipoCaixaBO = Nothing
        Try
            ' Both BPs wrap the same table under the same usuarioVO. The local one is used only
            ' for reading, and the server one supplies the BDados that the save is redirected to.
            Dim TipoCaixaCntrlLocal As New TipoCaixaBP(Me.LocalBDados, usuarioVO)
            Dim TipoCaixaCntrlServidor As New TipoCaixaBP(Me.ServidorBDados, usuarioVO)
            TipoCaixaBO = New TipoCaixaBO(TipoCaixaCntrlServidor.BDados)

            ' DsChave may hold several key parts separated by ";", and this table needs only the
            ' first. A key without a semicolon still yields a one-element array, so index 0 always
            ' exists once DsChave is not Nothing.
            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCaixa As String = vetChaveSincronizacao(0)

            ' A Nothing result means the row no longer exists locally. In that case nothing is
            ' sent, but the entry is still removed and True is returned, so the entry is consumed
            ' either way.
            TipoCaixaBO = TipoCaixaCntrlLocal._obter(CByte(pIdTipoCaixa))
            If TipoCaixaBO IsNot Nothing Then
                ' The flag is set on the object before it is rebound and saved, so _salvar sees it
                ' already in place when it runs.
                TipoCaixaBO.IcSincronizando = True
                ' Swaps the object's connection from the local database it was read from to the
                ' server one, so the following _salvar writes the local values to the server
                ' instead of back to the local table.
                TipoCaixaBO.DefinirBDados(TipoCaixaCntrlServidor.BDados)
                Call TipoCaixaBO._salvar()
            End If

            ' Reached only after _salvar returned normally. If the save throws, control goes
            ' straight to the Catch and this entry is not deleted.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The first argument is the caller's processed count and the last is the total. The
            ' text names the table, so listeners can tell which function failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            ' Runs for every caught error, including the two connection errors rethrown below, so
            ' those are logged before they propagate.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The test compares message text, not exception type. It therefore matches only when
            ' the data provider reports exactly these Portuguese wordings for a closed connection
            ' or a connection reset by the remote host.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection-lost errors propagate out of the function instead of being reported
                ' as a per-record False, after the event and the log entry above have already been
                ' issued.
                Throw ex
            End If

            ' Any other error, such as a bad key or a save rejected by the server, is reported
            ' only through the event and log. The entry is kept.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send-and-dequeue flow as _enviarTipoCaixa for TipoCartaFrete, but the key is converted
    ''' with CInt and so accepts the full Int32 range. DsChave "1200" gives _obter(1200), while
    ''' "3000000000" exceeds Int32 and raises OverflowException, which ends as a logged False.
    ''' </summary>
    Private Function _enviarTipoCartaFrete(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCartaFreteBO As TipoCartaFreteBO = Nothing
        Try
            Dim TipoCartaFreteCntrlLocal As New TipoCartaFreteBP(Me.LocalBDados, usuarioVO)
            Dim TipoCartaFreteCntrlServidor As New TipoCartaFreteBP(Me.ServidorBDados, usuarioVO)
            TipoCartaFreteBO = New TipoCartaFreteBO(TipoCartaFreteCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCartaFrete As String = vetChaveSincronizacao(0)

            TipoCartaFreteBO = TipoCartaFreteCntrlLocal._obter(CInt(pIdTipoCartaFrete))
            If TipoCartaFreteBO IsNot Nothing Then
                TipoCartaFreteBO.IcSincronizando = True
                TipoCartaFreteBO.DefinirBDados(TipoCartaFreteCntrlServidor.BDados)
                ' The save targets the server connection set just above. Any exception here skips
                ' the entry removal below.
                Call TipoCartaFreteBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCartaFrete", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pushes one TipoCartao row, keyed by an Int32 taken from the first DsChave part. A DsChave of
    ''' "15;x" still works, because only "15" is read and the rest is ignored.
    ''' </summary>
    Private Function _enviarTipoCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCartaoBO As TipoCartaoBO = Nothing
        Try
            Dim TipoCartaoCntrlLocal As New TipoCartaoBP(Me.LocalBDados, usuarioVO)
            Dim TipoCartaoCntrlServidor As New TipoCartaoBP(Me.ServidorBDados, usuarioVO)
            TipoCartaoBO = New TipoCartaoBO(TipoCartaoCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCartao As String = vetChaveSincronizacao(0)

            TipoCartaoBO = TipoCartaoCntrlLocal._obter(CInt(pIdTipoCartao))
            If TipoCartaoBO IsNot Nothing Then
                TipoCartaoBO.IcSincronizando = True
                TipoCartaoBO.DefinirBDados(TipoCartaoCntrlServidor.BDados)
                ' If this save fails, the sync entry survives and the error follows the Catch
                ' path. A connection-lost message is rethrown after logging, and anything else
                ' returns False.
                Call TipoCartaoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one TipoCartaoCliente row to the server. The numeric Int32 key comes from the first
    ''' DsChave part, and a missing local row still counts as success.
    ''' </summary>
    Private Function _enviarTipoCartaoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCartaoClienteBO As TipoCartaoClienteBO = Nothing
        Try
            Dim TipoCartaoClienteCntrlLocal As New TipoCartaoClienteBP(Me.LocalBDados, usuarioVO)
            Dim TipoCartaoClienteCntrlServidor As New TipoCartaoClienteBP(Me.ServidorBDados, usuarioVO)
            TipoCartaoClienteBO = New TipoCartaoClienteBO(TipoCartaoClienteCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCartaoCliente As String = vetChaveSincronizacao(0)

            TipoCartaoClienteBO = TipoCartaoClienteCntrlLocal._obter(CInt(pIdTipoCartaoCliente))
            If TipoCartaoClienteBO IsNot Nothing Then
                TipoCartaoClienteBO.IcSincronizando = True
                ' Rebinding before _salvar is what makes the write land on the server. Without it
                ' the object would keep the local connection it was read with.
                TipoCartaoClienteBO.DefinirBDados(TipoCartaoClienteCntrlServidor.BDados)
                Call TipoCartaoClienteBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCartaoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for TipoContaAPagar with a CInt key. For example, DsChave "42" loads local row
    ''' 42, copies it to the server and deletes the sync entry.
    ''' </summary>
    Private Function _enviarTipoContaAPagar(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoContaAPagarBO As TipoContaAPagarBO = Nothing
        Try
            Dim TipoContaAPagarCntrlLocal As New TipoContaAPagarBP(Me.LocalBDados, usuarioVO)
            Dim TipoContaAPagarCntrlServidor As New TipoContaAPagarBP(Me.ServidorBDados, usuarioVO)
            TipoContaAPagarBO = New TipoContaAPagarBO(TipoContaAPagarCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoContaAPagar As String = vetChaveSincronizacao(0)

            TipoContaAPagarBO = TipoContaAPagarCntrlLocal._obter(CInt(pIdTipoContaAPagar))
            If TipoContaAPagarBO IsNot Nothing Then
                TipoContaAPagarBO.IcSincronizando = True
                TipoContaAPagarBO.DefinirBDados(TipoContaAPagarCntrlServidor.BDados)
                Call TipoContaAPagarBO._salvar()
            End If

            ' Removal uses IdSincronizacao, not the parsed key, so only this one entry is dequeued
            ' even if other entries name the same row.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoContaAPagar", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles TipoContaAReceber. Like TipoCaixa, its key is converted with CByte, so only 0 to 255
    ''' are valid: "255" loads row 255, while "256" overflows and is reported as an error with
    ''' False.
    ''' </summary>
    Private Function _enviarTipoContaAReceber(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoContaAReceberBO As TipoContaAReceberBO = Nothing
        Try
            Dim TipoContaAReceberCntrlLocal As New TipoContaAReceberBP(Me.LocalBDados, usuarioVO)
            Dim TipoContaAReceberCntrlServidor As New TipoContaAReceberBP(Me.ServidorBDados, usuarioVO)
            TipoContaAReceberBO = New TipoContaAReceberBO(TipoContaAReceberCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoContaAReceber As String = vetChaveSincronizacao(0)

            TipoContaAReceberBO = TipoContaAReceberCntrlLocal._obter(CByte(pIdTipoContaAReceber))
            If TipoContaAReceberBO IsNot Nothing Then
                TipoContaAReceberBO.IcSincronizando = True
                TipoContaAReceberBO.DefinirBDados(TipoContaAReceberCntrlServidor.BDados)
                Call TipoContaAReceberBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Raised before the connection check, so listeners are notified of connection-lost
            ' failures as well as ordinary ones.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoContaAReceber", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one TipoCorrecaoNotaSaida row, keyed by an Int32 from the first DsChave part, through
    ''' the same local-read, server-save and dequeue sequence.
    ''' </summary>
    Private Function _enviarTipoCorrecaoNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO = Nothing
        Try
            Dim TipoCorrecaoNotaSaidaCntrlLocal As New TipoCorrecaoNotaSaidaBP(Me.LocalBDados, usuarioVO)
            Dim TipoCorrecaoNotaSaidaCntrlServidor As New TipoCorrecaoNotaSaidaBP(Me.ServidorBDados, usuarioVO)
            TipoCorrecaoNotaSaidaBO = New TipoCorrecaoNotaSaidaBO(TipoCorrecaoNotaSaidaCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCorrecaoNotaSaida As String = vetChaveSincronizacao(0)

            TipoCorrecaoNotaSaidaBO = TipoCorrecaoNotaSaidaCntrlLocal._obter(CInt(pIdTipoCorrecaoNotaSaida))
            If TipoCorrecaoNotaSaidaBO IsNot Nothing Then
                TipoCorrecaoNotaSaidaBO.IcSincronizando = True
                TipoCorrecaoNotaSaidaBO.DefinirBDados(TipoCorrecaoNotaSaidaCntrlServidor.BDados)
                ' An error thrown by the server-side save lands in the Catch with the entry still
                ' queued, exactly as for the other tables.
                Call TipoCorrecaoNotaSaidaBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCorrecaoNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' TipoCTe is identified by two numbers, so DsChave must carry at least two ";"-separated
    ''' parts, both converted with CInt. DsChave "12;3" gives _obter(12, 3), and any parts beyond
    ''' the second are ignored.
    ''' </summary>
    Private Function _enviarTipoCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCTeBO As TipoCTeBO = Nothing
        Try
            Dim TipoCTeCntrlLocal As New TipoCTeBP(Me.LocalBDados, usuarioVO)
            Dim TipoCTeCntrlServidor As New TipoCTeBP(Me.ServidorBDados, usuarioVO)
            TipoCTeBO = New TipoCTeBO(TipoCTeCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCTe As String = vetChaveSincronizacao(0)
            ' If DsChave has no semicolon, the array has one element and this index raises
            ' IndexOutOfRangeException. The Catch turns that into False with the entry kept.
            Dim peIcTipoCTe As String = vetChaveSincronizacao(1)

            TipoCTeBO = TipoCTeCntrlLocal._obter(CInt(pIdTipoCTe), CInt(peIcTipoCTe))
            ' Nothing here means no local row matched the pair of values. The entry is still
            ' removed without sending anything.
            If TipoCTeBO IsNot Nothing Then
                TipoCTeBO.IcSincronizando = True
                TipoCTeBO.DefinirBDados(TipoCTeCntrlServidor.BDados)
                Call TipoCTeBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCTe", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same two-part key handling as _enviarTipoCTe, applied to TipoCtrc. "8;0" gives _obter(8, 0),
    ''' and "8" alone fails at index 1 and returns False.
    ''' </summary>
    Private Function _enviarTipoCtrc(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoCtrcBO As TipoCtrcBO = Nothing
        Try
            Dim TipoCtrcCntrlLocal As New TipoCtrcBP(Me.LocalBDados, usuarioVO)
            Dim TipoCtrcCntrlServidor As New TipoCtrcBP(Me.ServidorBDados, usuarioVO)
            TipoCtrcBO = New TipoCtrcBO(TipoCtrcCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoCtrc As String = vetChaveSincronizacao(0)
            ' Either part failing CInt, for example "8;a", raises InvalidCastException before any
            ' database read, so nothing is written to the server.
            Dim peIcTipoCtrc As String = vetChaveSincronizacao(1)

            TipoCtrcBO = TipoCtrcCntrlLocal._obter(CInt(pIdTipoCtrc), CInt(peIcTipoCtrc))
            If TipoCtrcBO IsNot Nothing Then
                TipoCtrcBO.IcSincronizando = True
                TipoCtrcBO.DefinirBDados(TipoCtrcCntrlServidor.BDados)
                Call TipoCtrcBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoCtrc", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one TipoDespesa row using a single Int32 key, such as "9" to _obter(9). An entry whose
    ''' row is missing locally is simply dropped with True.
    ''' </summary>
    Private Function _enviarTipoDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDespesaBO As TipoDespesaBO = Nothing
        Try
            Dim TipoDespesaCntrlLocal As New TipoDespesaBP(Me.LocalBDados, usuarioVO)
            Dim TipoDespesaCntrlServidor As New TipoDespesaBP(Me.ServidorBDados, usuarioVO)
            TipoDespesaBO = New TipoDespesaBO(TipoDespesaCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoDespesa As String = vetChaveSincronizacao(0)

            TipoDespesaBO = TipoDespesaCntrlLocal._obter(CInt(pIdTipoDespesa))
            If TipoDespesaBO IsNot Nothing Then
                TipoDespesaBO.IcSincronizando = True
                TipoDespesaBO.DefinirBDados(TipoDespesaCntrlServidor.BDados)
                ' The object was read locally and is written to the server through the rebound
                ' connection. Its IcSincronizando flag travels with it into the save.
                Call TipoDespesaBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one TipoDivergenciaCaixa row identified by the Int32 first part of DsChave, sharing
    ''' the error contract of the other functions: True on success or missing row, False on a logged
    ''' non-connection error.
    ''' </summary>
    Private Function _enviarTipoDivergenciaCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO = Nothing
        Try
            Dim TipoDivergenciaCaixaCntrlLocal As New TipoDivergenciaCaixaBP(Me.LocalBDados, usuarioVO)
            Dim TipoDivergenciaCaixaCntrlServidor As New TipoDivergenciaCaixaBP(Me.ServidorBDados, usuarioVO)
            TipoDivergenciaCaixaBO = New TipoDivergenciaCaixaBO(TipoDivergenciaCaixaCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoDivergenciaCaixa As String = vetChaveSincronizacao(0)

            TipoDivergenciaCaixaBO = TipoDivergenciaCaixaCntrlLocal._obter(CInt(pIdTipoDivergenciaCaixa))
            If TipoDivergenciaCaixaBO IsNot Nothing Then
                TipoDivergenciaCaixaBO.IcSincronizando = True
                TipoDivergenciaCaixaBO.DefinirBDados(TipoDivergenciaCaixaCntrlServidor.BDados)
                Call TipoDivergenciaCaixaBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoDivergenciaCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection texts escape as exceptions. A timeout or constraint error
            ' with different wording is swallowed and returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one TipoDocumentoDespesa row to the server. A key that is empty or not numeric fails
    ''' at CInt and is reported with this table's name in the event text.
    ''' </summary>
    Private Function _enviarTipoDocumentoDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDocumentoDespesaBO As TipoDocumentoDespesaBO = Nothing
        Try
            Dim TipoDocumentoDespesaCntrlLocal As New TipoDocumentoDespesaBP(Me.LocalBDados, usuarioVO)
            Dim TipoDocumentoDespesaCntrlServidor As New TipoDocumentoDespesaBP(Me.ServidorBDados, usuarioVO)
            TipoDocumentoDespesaBO = New TipoDocumentoDespesaBO(TipoDocumentoDespesaCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoDocumentoDespesa As String = vetChaveSincronizacao(0)

            TipoDocumentoDespesaBO = TipoDocumentoDespesaCntrlLocal._obter(CInt(pIdTipoDocumentoDespesa))
            If TipoDocumentoDespesaBO IsNot Nothing Then
                TipoDocumentoDespesaBO.IcSincronizando = True
                TipoDocumentoDespesaBO.DefinirBDados(TipoDocumentoDespesaCntrlServidor.BDados)
                Call TipoDocumentoDespesaBO._salvar()
            End If

            ' Runs after a successful save or a missing local row. Either way this entry will not
            ' be processed again.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoDocumentoDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one TipoDocumentoECF row keyed by the Int32 first DsChave part, following the same
    ''' load-locally, rebind, save-to-server and dequeue order.
    ''' </summary>
    Private Function _enviarTipoDocumentoECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TipoDocumentoECFBO As TipoDocumentoECFBO = Nothing
        Try
            Dim TipoDocumentoECFCntrlLocal As New TipoDocumentoECFBP(Me.LocalBDados, usuarioVO)
            Dim TipoDocumentoECFCntrlServidor As New TipoDocumentoECFBP(Me.ServidorBDados, usuarioVO)
            TipoDocumentoECFBO = New TipoDocumentoECFBO(TipoDocumentoECFCntrlServidor.BDados)

            Dim vetChaveSincronizacao() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdTipoDocumentoECF As String = vetChaveSincronizacao(0)

            TipoDocumentoECFBO = TipoDocumentoECFCntrlLocal._obter(CInt(pIdTipoDocumentoECF))
            If TipoDocumentoECFBO IsNot Nothing Then
                TipoDocumentoECFBO.IcSincronizando = True
                TipoDocumentoECFBO.DefinirBDados(TipoDocumentoECFCntrlServidor.BDados)
                Call TipoDocumentoECFBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoDocumentoECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' Returning False rather than throwing lets the caller move on to the next entry,
            ' while the failed entry stays queued for a later run.
            Return False
        End Try
    End Function
#End Region
End Class
