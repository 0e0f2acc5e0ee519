' Copies single pending changes from the local database to the server, with one sender per table,
' each driven by a SincronizacaoBO whose DsChave holds the record's key pieces separated by
' semicolons. Each sender follows the same path. It splits DsChave and loads the record through a
' BP on LocalBDados. It then sets IcSincronizando, gives the record the BDados of a second BP
' built on ServidorBDados, and calls _salvar. Only then does it delete the local sync entry by
' IdSincronizacao and return True. On failure it raises Andamento, logs under "Sincronizacao" and
' rethrows only two connection-loss messages, returning False for everything else.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

#Region "Eventos"
#End Region

#Region "Métodos Privados"

#Region "Métodos do MFD"

#Region "MFDCuponsFiscais"

    ''' <summary>
    ''' Enviar os MFDCuponsFiscais do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMFDCuponsFiscais(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MFDCuponsFiscaisBO As MFDCuponsFiscaisBO = Nothing
        Dim _CNPJemitente As String
        Dim arrChave As String()
        Try
            ' Both BPs share usuarioVO. The one on LocalBDados is only used to read the record,
            ' and the one on ServidorBDados only supplies its BDados for the write.
            Dim _MFDCuponsFiscaisBP As New MFDCuponsFiscaisBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MFDCuponsFiscaisBP(ServidorBDados, usuarioVO)
            _MFDCuponsFiscaisBO = New MFDCuponsFiscaisBO(BDServidor.BDados)
            ' Split(";") cuts at every semicolon and keeps empty pieces, so "A;B" yields ("A","B")
            ' and only arrChave(0) = "A" is used as the emitter key. A DsChave of Nothing throws
            ' NullReferenceException, which lands in the Catch and yields False.
            arrChave = SincronizacaoBO.DsChave.Split(";")
            _CNPJemitente = arrChave(0)
            ' If _obter returns Nothing, the save is skipped but the sync entry is still deleted
            ' below and True is returned, so a change whose row no longer exists locally leaves
            ' the queue without reaching the server.
            _MFDCuponsFiscaisBO = _MFDCuponsFiscaisBP._obter(_CNPJemitente)
            If _MFDCuponsFiscaisBO IsNot Nothing Then
                _MFDCuponsFiscaisBO.IcSincronizando = True
                ' The record was loaded through LocalBDados. Handing it the server BP's BDados
                ' before _salvar makes the save use that connection, with IcSincronizando already
                ' set to True on the object.
                _MFDCuponsFiscaisBO.DefinirBDados(BDServidor.BDados)
                _MFDCuponsFiscaisBO._salvar()
            End If

            ' Runs only after loading and saving completed without an exception. Any throw above
            ' jumps to the Catch, skips this deletion and leaves the entry with this
            ' IdSincronizacao for a later run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' QtRegistroProcessado and QtTotalDeRegistro are passed through unchanged for progress
            ' display, and the status stays AndamentoProcessamento.Normal even on error, with
            ' ex.Message as the detail text.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDCuponsFiscais", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' IndexOf(String) compares using the current culture and needs the exact Portuguese
            ' wording. A closed-connection or remote-reset error worded any other way fails both
            ' tests and is returned as False instead of being rethrown.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Only these two connection-loss messages leave the method as an exception; the
                ' event and the text log above have already run by this point.
                Throw ex
            End If

            ' False means the record failed for some other reason, such as a bad key or a save
            ' error, and its sync entry was not deleted.
            Return False
        End Try
    End Function

#End Region

#Region "MFDIdentidadeECF"

    ''' <summary>
    ''' Enviar os MFDIdentidadeECF do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMFDIdentidadeECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MFDIdentidadeECFBO As MFDIdentidadeECFBO = Nothing
        Dim _DsChave As String
        Dim arrChave As String()
        Try
            Dim _MFDIdentidadeECFBP As New MFDIdentidadeECFBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MFDIdentidadeECFBP(ServidorBDados, usuarioVO)
            _MFDIdentidadeECFBO = New MFDIdentidadeECFBO(BDServidor.BDados)
            ' Only arrChave(0) is read, so anything after the first semicolon is ignored: "K;X" is
            ' looked up as "K".
            arrChave = SincronizacaoBO.DsChave.Split(";")
            _DsChave = arrChave(0)
            _MFDIdentidadeECFBO = _MFDIdentidadeECFBP._obter(_DsChave)
            ' A Nothing result means no local row matches the key: nothing is sent, yet the entry
            ' is still removed and the method reports success.
            If _MFDIdentidadeECFBO IsNot Nothing Then
                _MFDIdentidadeECFBO.IcSincronizando = True
                _MFDIdentidadeECFBO.DefinirBDados(BDServidor.BDados)
                _MFDIdentidadeECFBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The table label in this message is what tells MFDIdentidadeECF failures apart from
            ' the other senders in progress reports, since the log category is the same for all.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDIdentidadeECF", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "MFDItensCadastrados"

    ''' <summary>
    ''' Enviar os MFDItensCadastrados do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMFDItensCadastrados(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MFDItensCadastradosBO As MFDItensCadastradosBO = Nothing
        Dim _CNPJemitente As String
        Dim arrChave As String()
        Try
            Dim _MFDItensCadastradosBP As New MFDItensCadastradosBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MFDItensCadastradosBP(ServidorBDados, usuarioVO)
            _MFDItensCadastradosBO = New MFDItensCadastradosBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' Split does not trim, so a key such as " A" is passed to _obter with its leading
            ' space intact.
            _CNPJemitente = arrChave(0)
            _MFDItensCadastradosBO = _MFDItensCadastradosBP._obter(_CNPJemitente)
            If _MFDItensCadastradosBO IsNot Nothing Then
                _MFDItensCadastradosBO.IcSincronizando = True
                _MFDItensCadastradosBO.DefinirBDados(BDServidor.BDados)
                ' An exception from this save skips the deletion that follows, keeping the change
                ' queued.
                _MFDItensCadastradosBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDItensCadastrados", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Same two connection texts as every other sender in this class; any other
                ' exception message falls through to return False.
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "MFDItensPorCupom"

    ''' <summary>
    ''' Enviar os MFDItensPorCupom do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMFDItensPorCupom(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MFDItensPorCupomBO As MFDItensPorCupomBO = Nothing
        Dim _CNPJemitente As String
        Dim _CoItem As String
        Dim arrChave As String()
        Try
            Dim _MFDItensPorCupomBP As New MFDItensPorCupomBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MFDItensPorCupomBP(ServidorBDados, usuarioVO)
            _MFDItensPorCupomBO = New MFDItensPorCupomBO(BDServidor.BDados)
            ' Two-piece key: for "A;B", arrChave(0) = "A" becomes _CNPJemitente and arrChave(1) =
            ' "B" becomes _CoItem. A key without a semicolon splits into one element, so
            ' arrChave(1) throws IndexOutOfRangeException, whose message matches neither
            ' connection text, and the method returns False with the entry kept.
            arrChave = SincronizacaoBO.DsChave.Split(";")
            _CNPJemitente = arrChave(0)
            _CoItem = arrChave(1)
            ' Arguments follow the split positions: the emitter CNPJ first, the item code second.
            _MFDItensPorCupomBO = _MFDItensPorCupomBP._obter(_CNPJemitente, _CoItem)
            If _MFDItensPorCupomBO IsNot Nothing Then
                _MFDItensPorCupomBO.IcSincronizando = True
                _MFDItensPorCupomBO.DefinirBDados(BDServidor.BDados)
                _MFDItensPorCupomBO._salvar()
            End If

            ' Deletion uses IdSincronizacao, not the split key, so only this queue entry is
            ' removed even if several entries carry the same DsChave.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDItensPorCupom", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "MFDLeiturasX_ReducoesZ"

    ''' <summary>
    ''' Enviar os MFDLeiturasX_ReducoesZ do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMFDLeiturasX_ReducoesZ(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO = Nothing
        Dim _IdDocumento As String
        Dim arrChave As String()
        Try
            Dim _MFDLeiturasX_ReducoesZBP As New MFDLeiturasX_ReducoesZBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MFDLeiturasX_ReducoesZBP(ServidorBDados, usuarioVO)
            _MFDLeiturasX_ReducoesZBO = New MFDLeiturasX_ReducoesZBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' The document id stays a string taken straight from the key. Any conversion to
            ' another type happens inside _obter, and a failure there arrives in the Catch below.
            _IdDocumento = arrChave(0)
            _MFDLeiturasX_ReducoesZBO = _MFDLeiturasX_ReducoesZBP._obter(_IdDocumento)
            If _MFDLeiturasX_ReducoesZBO IsNot Nothing Then
                _MFDLeiturasX_ReducoesZBO.IcSincronizando = True
                _MFDLeiturasX_ReducoesZBO.DefinirBDados(BDServidor.BDados)
                ' The save goes through the server BDados assigned on the line above. Reversing
                ' those two lines would make _salvar use whatever BDados the object had when it
                ' was loaded.
                _MFDLeiturasX_ReducoesZBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Reported under the MFDLeiturasX_ReducoesZ label, with the counters unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDLeiturasX_ReducoesZ", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#End Region
#Region "MOPS"

#Region "ModeloBomba"

    ''' <summary>
    ''' Enviar os ModeloBomba do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarModeloBomba(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _ModeloBombaBO As ModeloBombaBO = Nothing
        Dim _DsChave As String
        Dim arrChave As String()
        Try
            Dim _ModeloBombaBP As New ModeloBombaBP(LocalBDados, usuarioVO)
            Dim BDServidor As New ModeloBombaBP(ServidorBDados, usuarioVO)
            _ModeloBombaBO = New ModeloBombaBO(BDServidor.BDados)
            ' Only the first piece is used as the model key, so for "M;N" the lookup is on "M".
            arrChave = SincronizacaoBO.DsChave.Split(";")
            _DsChave = arrChave(0)
            _ModeloBombaBO = _ModeloBombaBP._obter(_DsChave)
            ' A missing local row is not an error here: the queue entry is cleared and True is
            ' returned.
            If _ModeloBombaBO IsNot Nothing Then
                _ModeloBombaBO.IcSincronizando = True
                _ModeloBombaBO.DefinirBDados(BDServidor.BDados)
                _ModeloBombaBO._salvar()
            End If

            ' Reached only if _salvar returned normally; a save failure keeps the entry for the
            ' next run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ModeloBomba", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#End Region

#Region "Cadastros"

#Region "ModeloECF"

    ''' <summary>
    ''' Enviar os ModeloECF do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarModeloECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _ModeloECFBO As ModeloECFBO = Nothing
        Dim _DsChave As String
        Dim arrChave As String()
        Try
            Dim _ModeloECFBP As New ModeloECFBP(LocalBDados, usuarioVO)
            Dim BDServidor As New ModeloECFBP(ServidorBDados, usuarioVO)
            _ModeloECFBO = New ModeloECFBO(BDServidor.BDados)
            ' One-piece key, read from arrChave(0). A trailing semicolon, as in "M;", adds an
            ' empty second piece, which is ignored.
            arrChave = SincronizacaoBO.DsChave.Split(";")
            _DsChave = arrChave(0)
            _ModeloECFBO = _ModeloECFBP._obter(_DsChave)
            If _ModeloECFBO IsNot Nothing Then
                _ModeloECFBO.IcSincronizando = True
                _ModeloECFBO.DefinirBDados(BDServidor.BDados)
                ' IcSincronizando was set before DefinirBDados and _salvar, so the flag is already
                ' on the object when it is written through the server connection.
                _ModeloECFBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ModeloECF", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' Any error other than the two connection messages ends here, after being reported and
            ' logged once.
            Return False
        End Try
    End Function

#End Region

#Region "ModeloMedidorDeTanque"

    ''' <summary>
    ''' Enviar os ModeloMedidorDeTanque do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarModeloMedidorDeTanque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO = Nothing
        Dim _DsChave As String
        Dim arrChave As String()
        Try
            Dim _ModeloMedidorDeTanqueBP As New ModeloMedidorDeTanqueBP(LocalBDados, usuarioVO)
            Dim BDServidor As New ModeloMedidorDeTanqueBP(ServidorBDados, usuarioVO)
            _ModeloMedidorDeTanqueBO = New ModeloMedidorDeTanqueBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' Same single-piece key rule as the other model tables: only arrChave(0) reaches
            ' _obter.
            _DsChave = arrChave(0)
            _ModeloMedidorDeTanqueBO = _ModeloMedidorDeTanqueBP._obter(_DsChave)
            If _ModeloMedidorDeTanqueBO IsNot Nothing Then
                _ModeloMedidorDeTanqueBO.IcSincronizando = True
                _ModeloMedidorDeTanqueBO.DefinirBDados(BDServidor.BDados)
                _ModeloMedidorDeTanqueBO._salvar()
            End If

            ' Removing the entry only after the save means a crash between the save and this line
            ' leaves the entry queued, so the same record can be sent again later.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ModeloMedidorDeTanque", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection-loss errors escape this method; all other exceptions become a False
                ' result.
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "ModoAutorizacaoRecebimento"

    ''' <summary>
    ''' Enviar os ModoAutorizacaoRecebimento do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarModoAutorizacaoRecebimento(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO = Nothing
        Dim _IdModoAutorizacaoRecebimento As String
        Dim arrChave As String()
        Try
            Dim _ModoAutorizacaoRecebimentoBP As New ModoAutorizacaoRecebimentoBP(LocalBDados, usuarioVO)
            Dim BDServidor As New ModoAutorizacaoRecebimentoBP(ServidorBDados, usuarioVO)
            _ModoAutorizacaoRecebimentoBO = New ModoAutorizacaoRecebimentoBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' The authorization-mode id is kept as the raw key string from DsChave and passed to
            ' _obter unchanged.
            _IdModoAutorizacaoRecebimento = arrChave(0)
            _ModoAutorizacaoRecebimentoBO = _ModoAutorizacaoRecebimentoBP._obter(_IdModoAutorizacaoRecebimento)
            If _ModoAutorizacaoRecebimentoBO IsNot Nothing Then
                _ModoAutorizacaoRecebimentoBO.IcSincronizando = True
                _ModoAutorizacaoRecebimentoBO.DefinirBDados(BDServidor.BDados)
                ' This write uses the server BP's BDados, set one line earlier; the local BP is
                ' not used after _obter.
                _ModoAutorizacaoRecebimentoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ModoAutorizacaoRecebimento", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' The local entry survives a False result, because the deletion sits after the save
            ' inside the Try.
            Return False
        End Try
    End Function

#End Region

#Region "Motorista"

    ''' <summary>
    ''' Enviar os Motorista do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMotorista(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MotoristaBO As MotoristaBO = Nothing
        Dim _IdMotorista As String
        Dim arrChave As String()
        Try
            Dim _MotoristaBP As New MotoristaBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MotoristaBP(ServidorBDados, usuarioVO)
            _MotoristaBO = New MotoristaBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' The driver id is the first key piece; for "7;x" the lookup is on "7" and "x" is
            ' ignored.
            _IdMotorista = arrChave(0)
            _MotoristaBO = _MotoristaBP._obter(_IdMotorista)
            If _MotoristaBO IsNot Nothing Then
                _MotoristaBO.IcSincronizando = True
                _MotoristaBO.DefinirBDados(BDServidor.BDados)
                ' An exception thrown while saving to the server skips the deletion and goes
                ' straight to the Catch.
                _MotoristaBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The label names the Motorista table so its failures can be told apart in progress
            ' reports.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Motorista", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "MovimentoDiarioRecebivelCartao"

    ''' <summary>
    ''' Enviar os MovimentoDiarioRecebivelCartao do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarMovimentoDiarioRecebivelCartao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO = Nothing
        Dim _CNPJemitente, _CoModeloECF, _NuLoja, _DtMovimento As String
        Dim arrChave As String()
        Try
            Dim _MovimentoDiarioRecebivelCartaoBP As New MovimentoDiarioRecebivelCartaoBP(LocalBDados, usuarioVO)
            Dim BDServidor As New MovimentoDiarioRecebivelCartaoBP(ServidorBDados, usuarioVO)
            _MovimentoDiarioRecebivelCartaoBO = New MovimentoDiarioRecebivelCartaoBO(BDServidor.BDados)
            ' Four-piece key in fixed order: "A;B;C;D" gives CNPJ "A", ECF model "B", store number
            ' "C" and movement date "D". With only three pieces, as in "A;B;C", arrChave(3) throws
            ' after the first three assignments, and the method returns False.
            arrChave = SincronizacaoBO.DsChave.Split(";")
            _CNPJemitente = arrChave(0)
            _CoModeloECF = arrChave(1)
            _NuLoja = arrChave(2)
            ' The movement date is kept as the string from the key and is not parsed here, so its
            ' format reaches _obter exactly as stored in DsChave.
            _DtMovimento = arrChave(3)
            ' The four arguments follow the split positions; a fifth piece, if present, is never
            ' read.
            _MovimentoDiarioRecebivelCartaoBO = _MovimentoDiarioRecebivelCartaoBP._obter(_CNPJemitente, _CoModeloECF, _NuLoja, _DtMovimento)
            If _MovimentoDiarioRecebivelCartaoBO IsNot Nothing Then
                _MovimentoDiarioRecebivelCartaoBO.IcSincronizando = True
                _MovimentoDiarioRecebivelCartaoBO.DefinirBDados(BDServidor.BDados)
                _MovimentoDiarioRecebivelCartaoBO._salvar()
            End If

            ' One sync entry covers the whole four-part key, so deleting it clears the change for
            ' that emitter, model, store and date together.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MovimentoDiarioRecebivelCartao", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "NaturezaProduto"

    ''' <summary>
    ''' Enviar os NaturezaProduto do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarNaturezaProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _NaturezaProdutoBO As NaturezaProdutoBO = Nothing
        Dim _CoNaturezaProduto As String
        Dim arrChave As String()
        Try
            Dim _NaturezaProdutoBP As New NaturezaProdutoBP(LocalBDados, usuarioVO)
            Dim BDServidor As New NaturezaProdutoBP(ServidorBDados, usuarioVO)
            _NaturezaProdutoBO = New NaturezaProdutoBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' The product-nature code is the first piece only; extra semicolon-separated text is
            ' dropped.
            _CoNaturezaProduto = arrChave(0)
            _NaturezaProdutoBO = _NaturezaProdutoBP._obter(_CoNaturezaProduto)
            If _NaturezaProdutoBO IsNot Nothing Then
                _NaturezaProdutoBO.IcSincronizando = True
                _NaturezaProdutoBO.DefinirBDados(BDServidor.BDados)
                ' Saving through the server BDados happens before the queue entry is cleared,
                ' keeping the entry if the write fails.
                _NaturezaProdutoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NaturezaProduto", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' False is returned after Andamento and the log entry, leaving the change in the local
            ' queue.
            Return False
        End Try
    End Function

#End Region

#Region "NCMCapitulo"

    ''' <summary>
    ''' Enviar os NCMCapitulo do Banco Local para o Servidor
    ''' </summary>
    Private Function _enviarNCMCapitulo(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _NCMCapituloBO As NCMCapituloBO = Nothing
        Dim _CoNCMCapitulo As String
        Dim arrChave As String()
        Try
            Dim _NCMCapituloBP As New NCMCapituloBP(LocalBDados, usuarioVO)
            Dim BDServidor As New NCMCapituloBP(ServidorBDados, usuarioVO)
            _NCMCapituloBO = New NCMCapituloBO(BDServidor.BDados)
            arrChave = SincronizacaoBO.DsChave.Split(";")
            ' The NCM chapter code is taken from arrChave(0) as-is, without trimming or padding.
            _CoNCMCapitulo = arrChave(0)
            _NCMCapituloBO = _NCMCapituloBP._obter(_CoNCMCapitulo)
            If _NCMCapituloBO IsNot Nothing Then
                _NCMCapituloBO.IcSincronizando = True
                _NCMCapituloBO.DefinirBDados(BDServidor.BDados)
                ' Last step that touches the server: after this, only the local sync entry is
                ' deleted.
                _NCMCapituloBO._salvar()
            End If

            ' Skipped whenever the lookup or the save threw, so a failed NCMCapitulo change stays
            ' queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMCapitulo", ex.Message, Enumerador.AndamentoProcessamento.Normal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' As in every sender here, only the two connection-loss texts escape to the
                ' caller; other errors return False below.
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#End Region

#End Region

End Class
