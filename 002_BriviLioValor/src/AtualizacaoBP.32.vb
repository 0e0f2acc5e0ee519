' Copies individual records from the server database into the local database, with one method per
' table, each driven by a SincronizacaoBO entry. Each method splits the entry's DsChave on ';'
' into key parts and fetches the record through a BP built on Me.ServidorBDados. It then points
' the fetched object at Me.LocalBDados, saves it there, and finally deletes the entry on the
' server through _excluirSincronizacaoServidor. All the methods share the class state
' ServidorBDados, LocalBDados and usuarioVO, and they report failures through the Andamento event
' and a text log. A method returns True once the entry is deleted and False on a handled error. It
' rethrows only two connection-loss messages, so those propagate instead of becoming False.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador.Enumerador
Imports System.Data.SqlClient
Imports BriviLio.Valor.OFX
Imports FirebirdSql.Data.FirebirdClient
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP

#Region "Propriedades"
#End Region

#Region "Pacotes Privados"

#Region "TipoRecebimentoECF"

    ''' <summary>
    ''' Receives one TipoRecebimentoECF row keyed by a single id. QtTotalDeRegistro and
    ''' QtRegistroProcessado play no part in the copy; they are only passed through to the Andamento
    ''' event when an error is reported.
    ''' </summary>
    Private Function _receberTipoRecebimentoECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TipoRecebimentoECFBO As TipoRecebimentoECFBO = Nothing
        Dim TipoRecebimentoECFBPServidor As TipoRecebimentoECFBP
        Dim TipoRecebimentoECFBPLocal As TipoRecebimentoECFBP

        Try
            TipoRecebimentoECFBPServidor = New TipoRecebimentoECFBP(Me.ServidorBDados, Me.usuarioVO)
            TipoRecebimentoECFBPLocal = New TipoRecebimentoECFBP(Me.LocalBDados, Me.usuarioVO)

            TipoRecebimentoECFBO = New TipoRecebimentoECFBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTipoRecebimentoECF As String

            ' DsChave holds the key parts joined by ';' in the order _obter takes them. Only the
            ' first part is read here, so "12" and "12;x" both give the id "12". A Nothing DsChave
            ' throws here and ends in the Catch, returning False with the entry kept.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTipoRecebimentoECF = Chave(0)
            ' The lookup goes through the server BP, so the row is read from Me.ServidorBDados.
            ' When it yields Nothing, nothing is written locally, yet the entry below is still
            ' deleted and True is returned.
            TipoRecebimentoECFBO = TipoRecebimentoECFBPServidor._obter(_IdTipoRecebimentoECF)

            If Not TipoRecebimentoECFBO Is Nothing Then
                ' The flag is set before _salvar, so this write is carried out with it on; apart
                ' from this the object is saved as it was read from the server.
                TipoRecebimentoECFBO.IcSincronizando = True

                ' The object was loaded through the server connection; switching it to
                ' Me.LocalBDados makes _salvar write to the local database.
                TipoRecebimentoECFBO.DefinirBDados(Me.LocalBDados)
                TipoRecebimentoECFBO._salvar()
            End If

            ' Deleting the entry comes last, so any exception above leaves it on the server to be
            ' received on a later pass. A failure in this delete also reaches the Catch and
            ' returns False, even though the local save already happened.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The error is reported with status Erro, and the caller's counters are passed back
            ' unchanged. It is then written to the text log under "Sincronizacao".
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoRecebimentoECF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only two errors are rethrown: the message saying the connection's current state is
            ' closed, and the TCP provider message for a connection forcibly cancelled by the
            ' remote host. The test is a substring match on ex.Message, so any other wording of a
            ' connection failure falls through to Return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' Any other failure is absorbed: the caller gets False and the sync entry stays on the
            ' server.
            Return False
        End Try
    End Function

#End Region

#Region "TipoRecebimentoIntegracao"

    ''' <summary>
    ''' Receives one TipoRecebimentoIntegracao row with the same read, save and delete order as
    ''' _receberTipoRecebimentoECF; the key is a single id.
    ''' </summary>
    Private Function _receberTipoRecebimentoIntegracao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO = Nothing
        Dim TipoRecebimentoIntegracaoBPServidor As TipoRecebimentoIntegracaoBP
        Dim TipoRecebimentoIntegracaoBPLocal As TipoRecebimentoIntegracaoBP

        Try
            TipoRecebimentoIntegracaoBPServidor = New TipoRecebimentoIntegracaoBP(Me.ServidorBDados, Me.usuarioVO)
            TipoRecebimentoIntegracaoBPLocal = New TipoRecebimentoIntegracaoBP(Me.LocalBDados, Me.usuarioVO)

            TipoRecebimentoIntegracaoBO = New TipoRecebimentoIntegracaoBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTipoRecebimentoIntegracao As String

            ' With DsChave "5;9" the id is "5"; extra parts are ignored, and an empty DsChave
            ' yields an empty id that still goes to _obter.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTipoRecebimentoIntegracao = Chave(0)
            TipoRecebimentoIntegracaoBO = TipoRecebimentoIntegracaoBPServidor._obter(_IdTipoRecebimentoIntegracao)

            If Not TipoRecebimentoIntegracaoBO Is Nothing Then
                TipoRecebimentoIntegracaoBO.IcSincronizando = True

                TipoRecebimentoIntegracaoBO.DefinirBDados(Me.LocalBDados)
                TipoRecebimentoIntegracaoBO._salvar()
            End If

            ' Reached only after the local save, or after the server lookup found nothing.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoRecebimentoIntegracao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss messages propagate to the caller; every other error makes this row
            ' return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TipoSaidaCheque"

    ''' <summary>
    ''' Receives one TipoSaidaCheque row, keyed by a single id from the first part of DsChave.
    ''' </summary>
    Private Function _receberTipoSaidaCheque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TipoSaidaChequeBO As TipoSaidaChequeBO = Nothing
        Dim TipoSaidaChequeBPServidor As TipoSaidaChequeBP
        Dim TipoSaidaChequeBPLocal As TipoSaidaChequeBP

        Try
            TipoSaidaChequeBPServidor = New TipoSaidaChequeBP(Me.ServidorBDados, Me.usuarioVO)
            TipoSaidaChequeBPLocal = New TipoSaidaChequeBP(Me.LocalBDados, Me.usuarioVO)

            TipoSaidaChequeBO = New TipoSaidaChequeBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTipoSaidaCheque As String

            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTipoSaidaCheque = Chave(0)
            ' A Nothing result still counts as success here: nothing is saved locally, but the
            ' entry is deleted and True is returned.
            TipoSaidaChequeBO = TipoSaidaChequeBPServidor._obter(_IdTipoSaidaCheque)

            If Not TipoSaidaChequeBO Is Nothing Then
                TipoSaidaChequeBO.IcSincronizando = True

                TipoSaidaChequeBO.DefinirBDados(Me.LocalBDados)
                TipoSaidaChequeBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoSaidaCheque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same two connection messages as in the other methods; the match is on exact text,
            ' including the provider prefix in parentheses.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TipoSangria"

    ''' <summary>
    ''' Receives one TipoSangria row, whose key has two parts.
    ''' </summary>
    Private Function _receberTipoSangria(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TipoSangriaBO As TipoSangriaBO = Nothing
        Dim TipoSangriaBPServidor As TipoSangriaBP
        Dim TipoSangriaBPLocal As TipoSangriaBP

        Try
            TipoSangriaBPServidor = New TipoSangriaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoSangriaBPLocal = New TipoSangriaBP(Me.LocalBDados, Me.usuarioVO)

            TipoSangriaBO = New TipoSangriaBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTipoSangria As String
            Dim _IdTipoGasto As String

            ' The key parts come in the order IdTipoSangria;IdTipoGasto, so "3;8" gives
            ' _IdTipoSangria "3" and _IdTipoGasto "8". A one-part DsChave such as "3" makes
            ' Chave(1) throw IndexOutOfRangeException, which the Catch turns into False while the
            ' entry is kept.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTipoSangria = Chave(0)
            _IdTipoGasto = Chave(1)
            ' Both parts are passed as strings in key order; swapping them would look up a
            ' different row.
            TipoSangriaBO = TipoSangriaBPServidor._obter(_IdTipoSangria, _IdTipoGasto)

            If Not TipoSangriaBO Is Nothing Then
                TipoSangriaBO.IcSincronizando = True

                TipoSangriaBO.DefinirBDados(Me.LocalBDados)
                TipoSangriaBO._salvar()
            End If

            ' The entry is removed only once both key parts were read and the save finished.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoSangria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TipoVenda"

    ''' <summary>
    ''' Receives one TipoVenda row, keyed by IdTipoVenda and IdTipoRecebimento.
    ''' </summary>
    Private Function _receberTipoVenda(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TipoVendaBO As TipoVendaBO = Nothing
        Dim TipoVendaBPServidor As TipoVendaBP
        Dim TipoVendaBPLocal As TipoVendaBP

        Try
            TipoVendaBPServidor = New TipoVendaBP(Me.ServidorBDados, Me.usuarioVO)
            TipoVendaBPLocal = New TipoVendaBP(Me.LocalBDados, Me.usuarioVO)

            TipoVendaBO = New TipoVendaBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTipoVenda As String
            Dim _IdTipoRecebimento As String

            ' For DsChave "2;4", _IdTipoVenda is "2" and _IdTipoRecebimento is "4"; a missing
            ' second part throws and the method returns False.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTipoVenda = Chave(0)
            _IdTipoRecebimento = Chave(1)
            TipoVendaBO = TipoVendaBPServidor._obter(_IdTipoVenda, _IdTipoRecebimento)

            If Not TipoVendaBO Is Nothing Then
                TipoVendaBO.IcSincronizando = True

                TipoVendaBO.DefinirBDados(Me.LocalBDados)
                TipoVendaBO._salvar()
            End If

            ' Deleting after the save means a row that failed to save is retried rather than lost.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoVenda", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TransacaoTEF"

    ''' <summary>
    ''' Receives one TransacaoTEF row, whose two-part key is IdTransacaoTEF;IdTipoRecebimento.
    ''' </summary>
    Private Function _receberTransacaoTEF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TransacaoTEFBO As TransacaoTEFBO = Nothing
        Dim TransacaoTEFBPServidor As TransacaoTEFBP
        Dim TransacaoTEFBPLocal As TransacaoTEFBP

        Try
            TransacaoTEFBPServidor = New TransacaoTEFBP(Me.ServidorBDados, Me.usuarioVO)
            TransacaoTEFBPLocal = New TransacaoTEFBP(Me.LocalBDados, Me.usuarioVO)

            TransacaoTEFBO = New TransacaoTEFBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTransacaoTEF As String
            Dim _IdTipoRecebimento As String

            ' For DsChave "100;1", the transaction id is "100" and the receipt type is "1"; the
            ' parts stay strings and are not parsed here.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTransacaoTEF = Chave(0)
            _IdTipoRecebimento = Chave(1)
            TransacaoTEFBO = TransacaoTEFBPServidor._obter(_IdTransacaoTEF, _IdTipoRecebimento)

            If Not TransacaoTEFBO Is Nothing Then
                TransacaoTEFBO.IcSincronizando = True

                TransacaoTEFBO.DefinirBDados(Me.LocalBDados)
                TransacaoTEFBO._salvar()
            End If

            ' The entry is deleted whether the row was saved or absent on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TransacaoTEF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TransferenciaAlmoxarifado"

    ''' <summary>
    ''' Receives one TransferenciaAlmoxarifado row, whose key is the transfer id followed by the
    ''' company id.
    ''' </summary>
    Private Function _receberTransferenciaAlmoxarifado(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO = Nothing
        Dim TransferenciaAlmoxarifadoBPServidor As TransferenciaAlmoxarifadoBP
        Dim TransferenciaAlmoxarifadoBPLocal As TransferenciaAlmoxarifadoBP

        Try
            TransferenciaAlmoxarifadoBPServidor = New TransferenciaAlmoxarifadoBP(Me.ServidorBDados, Me.usuarioVO)
            TransferenciaAlmoxarifadoBPLocal = New TransferenciaAlmoxarifadoBP(Me.LocalBDados, Me.usuarioVO)

            TransferenciaAlmoxarifadoBO = New TransferenciaAlmoxarifadoBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTransferenciaAlmoxarifado As String
            Dim _IdEmpresa As String

            ' For DsChave "15;2", _IdTransferenciaAlmoxarifado is "15" and _IdEmpresa is "2"; the
            ' same transfer id under another company is a different key.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTransferenciaAlmoxarifado = Chave(0)
            _IdEmpresa = Chave(1)
            TransferenciaAlmoxarifadoBO = TransferenciaAlmoxarifadoBPServidor._obter(_IdTransferenciaAlmoxarifado, _IdEmpresa)

            If Not TransferenciaAlmoxarifadoBO Is Nothing Then
                TransferenciaAlmoxarifadoBO.IcSincronizando = True

                TransferenciaAlmoxarifadoBO.DefinirBDados(Me.LocalBDados)
                TransferenciaAlmoxarifadoBO._salvar()
            End If

            ' Runs only after the local write, so an error in _salvar keeps the entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TransferenciaAlmoxarifado", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TransferenciaBanco"

    ''' <summary>
    ''' Receives one TransferenciaBanco row, keyed by the transfer id and the company id in that
    ''' order.
    ''' </summary>
    Private Function _receberTransferenciaBanco(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TransferenciaBancoBO As TransferenciaBancoBO = Nothing
        Dim TransferenciaBancoBPServidor As TransferenciaBancoBP
        Dim TransferenciaBancoBPLocal As TransferenciaBancoBP

        Try
            TransferenciaBancoBPServidor = New TransferenciaBancoBP(Me.ServidorBDados, Me.usuarioVO)
            TransferenciaBancoBPLocal = New TransferenciaBancoBP(Me.LocalBDados, Me.usuarioVO)

            TransferenciaBancoBO = New TransferenciaBancoBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTransferenciaBanco As String
            Dim _IdEmpresa As String

            ' For DsChave "40;2", the transfer is "40" and the company is "2"; fewer than two
            ' parts ends in the Catch with False.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTransferenciaBanco = Chave(0)
            _IdEmpresa = Chave(1)
            TransferenciaBancoBO = TransferenciaBancoBPServidor._obter(_IdTransferenciaBanco, _IdEmpresa)

            If Not TransferenciaBancoBO Is Nothing Then
                TransferenciaBancoBO.IcSincronizando = True

                TransferenciaBancoBO.DefinirBDados(Me.LocalBDados)
                TransferenciaBancoBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TransferenciaBanco", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection messages escape; a missing row, a bad key or a save error
            ' all return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "Transportador"

    ''' <summary>
    ''' Receives one Transportador row, keyed by a single id from the first part of DsChave.
    ''' </summary>
    Private Function _receberTransportador(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TransportadorBO As TransportadorBO = Nothing
        Dim TransportadorBPServidor As TransportadorBP
        Dim TransportadorBPLocal As TransportadorBP

        Try
            TransportadorBPServidor = New TransportadorBP(Me.ServidorBDados, Me.usuarioVO)
            TransportadorBPLocal = New TransportadorBP(Me.LocalBDados, Me.usuarioVO)

            TransportadorBO = New TransportadorBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdTransportador As String

            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdTransportador = Chave(0)
            ' The id is passed as read from DsChave; any spaces around it are kept, since nothing
            ' trims the parts.
            TransportadorBO = TransportadorBPServidor._obter(_IdTransportador)

            If Not TransportadorBO Is Nothing Then
                TransportadorBO.IcSincronizando = True

                TransportadorBO.DefinirBDados(Me.LocalBDados)
                TransportadorBO._salvar()
            End If

            ' Deleting here means the same DsChave is not received again unless a new entry is
            ' created on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Transportador", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TributosDespesa"

    ''' <summary>
    ''' Receives one TributosDespesa row, the widest key here, with five parts.
    ''' </summary>
    Private Function _receberTributosDespesa(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TributosDespesaBO As TributosDespesaBO = Nothing
        Dim TributosDespesaBPServidor As TributosDespesaBP
        Dim TributosDespesaBPLocal As TributosDespesaBP

        Try
            TributosDespesaBPServidor = New TributosDespesaBP(Me.ServidorBDados, Me.usuarioVO)
            TributosDespesaBPLocal = New TributosDespesaBP(Me.LocalBDados, Me.usuarioVO)

            TributosDespesaBO = New TributosDespesaBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdEmpresa As String
            Dim _IdDespesa As String
            Dim _IdTributo As String
            Dim _CdTributosDespesa As String
            Dim _VlDespesaTributo As String

            ' The five parts come in the order
            ' IdEmpresa;IdDespesa;IdTributo;CdTributosDespesa;VlDespesaTributo, so
            ' "1;20;3;4;150.00" maps to them in turn. The value part stays the raw string from
            ' DsChave and reaches _obter unchanged. With fewer than five parts, the first missing
            ' index throws and the method returns False.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdEmpresa = Chave(0)
            _IdDespesa = Chave(1)
            _IdTributo = Chave(2)
            _CdTributosDespesa = Chave(3)
            _VlDespesaTributo = Chave(4)
            ' All five parts take part in the lookup, so a row whose value changed on the server
            ' no longer matches an entry made with the old value.
            TributosDespesaBO = TributosDespesaBPServidor._obter(_IdEmpresa, _IdDespesa, _IdTributo, _CdTributosDespesa, _VlDespesaTributo)

            If Not TributosDespesaBO Is Nothing Then
                TributosDespesaBO.IcSincronizando = True

                TributosDespesaBO.DefinirBDados(Me.LocalBDados)
                TributosDespesaBO._salvar()
            End If

            ' Reached only after all five key parts were read and the save, if any, completed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TributosDespesa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "TrocaDeCheque"

    ''' <summary>
    ''' Receives one TrocaDeCheque row, keyed by the received cheque id and the exchange id.
    ''' </summary>
    Private Function _receberTrocaDeCheque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TrocaDeChequeBO As TrocaDeChequeBO = Nothing
        Dim TrocaDeChequeBPServidor As TrocaDeChequeBP
        Dim TrocaDeChequeBPLocal As TrocaDeChequeBP

        Try
            TrocaDeChequeBPServidor = New TrocaDeChequeBP(Me.ServidorBDados, Me.usuarioVO)
            TrocaDeChequeBPLocal = New TrocaDeChequeBP(Me.LocalBDados, Me.usuarioVO)

            TrocaDeChequeBO = New TrocaDeChequeBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdChequeRecebido As String
            Dim _IdTroca As String

            ' For DsChave "7;3", _IdChequeRecebido is "7" and _IdTroca is "3"; the cheque id comes
            ' first even though the table is named for the exchange.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdChequeRecebido = Chave(0)
            _IdTroca = Chave(1)
            TrocaDeChequeBO = TrocaDeChequeBPServidor._obter(_IdChequeRecebido, _IdTroca)

            If Not TrocaDeChequeBO Is Nothing Then
                TrocaDeChequeBO.IcSincronizando = True

                TrocaDeChequeBO.DefinirBDados(Me.LocalBDados)
                TrocaDeChequeBO._salvar()
            End If

            ' The entry is deleted whether or not a row was found on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TrocaDeCheque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "UF"

    ''' <summary>
    ''' Receives one UF row, keyed by a single id.
    ''' </summary>
    Private Function _receberUF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim UFBO As UFBO = Nothing
        Dim UFBPServidor As UFBP
        Dim UFBPLocal As UFBP

        Try
            UFBPServidor = New UFBP(Me.ServidorBDados, Me.usuarioVO)
            UFBPLocal = New UFBP(Me.LocalBDados, Me.usuarioVO)

            UFBO = New UFBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdUF As String

            ' Only Chave(0) is used; for DsChave "SP" the id is "SP", and the value goes to _obter
            ' as text.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdUF = Chave(0)
            UFBO = UFBPServidor._obter(_IdUF)

            If Not UFBO Is Nothing Then
                UFBO.IcSincronizando = True

                UFBO.DefinirBDados(Me.LocalBDados)
                UFBO._salvar()
            End If

            ' Once this runs, the method returns True regardless of whether a row was saved.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela UF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try
    End Function

#End Region

#Region "Unidade"

    ''' <summary>
    ''' Receives one Unidade row, keyed by a single id, with the same read, save and delete order as
    ''' the other methods.
    ''' </summary>
    Private Function _receberUnidade(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim UnidadeBO As UnidadeBO = Nothing
        Dim UnidadeBPServidor As UnidadeBP
        Dim UnidadeBPLocal As UnidadeBP

        Try
            UnidadeBPServidor = New UnidadeBP(Me.ServidorBDados, Me.usuarioVO)
            UnidadeBPLocal = New UnidadeBP(Me.LocalBDados, Me.usuarioVO)

            UnidadeBO = New UnidadeBO(Me.LocalBDados)

            'Pegando a chave composta
            Dim Chave As String()
            Dim _IdUnidade As String

            ' The first part of DsChave is the unit id; "6;0" gives "6", and the rest is ignored.
            Chave = SincronizacaoBO.DsChave.Split(";")
            _IdUnidade = Chave(0)
            UnidadeBO = UnidadeBPServidor._obter(_IdUnidade)

            If Not UnidadeBO Is Nothing Then
                UnidadeBO.IcSincronizando = True

                UnidadeBO.DefinirBDados(Me.LocalBDados)
                UnidadeBO._salvar()
            End If

            ' Last step before success: the entry leaves the server only after the local copy is
            ' written.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Unidade", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' These two connection errors propagate out of the method, so the caller must handle
            ' them; all others end in Return False below.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' The row is counted as failed, and its entry remains on the server.
            Return False
        End Try
    End Function

#End Region

#End Region

End Class
