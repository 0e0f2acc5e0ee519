' Pushes locally queued changes to a server database and forwards pending integration records to
' SISCOM. Each _enviar* method splits the sync record's semicolon-separated key and loads the
' entity through a BP built on LocalBDados. It marks the entity, hands it the server BP's BDados,
' saves it, and then deletes the local sync entry. Failures are reported through the Andamento
' event and written to a text log. Only the two connection-loss messages are rethrown; any other
' error returns False. _enviarIntegracaoSISCOM reads the local integration records and routes each
' one by event code and table name, returning False if any routed call failed.
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorCTe
Imports System.Xml.Serialization
Imports DFe.Classes.Entidades
Imports DFe.Utils
Imports MDFe.Classes.Retornos
Imports MDFe.Damdfe.Fast

Partial Public Class AtualizacaoBP

#Region "Sincronizacao"

    ''' <summary>
    ''' Sends one user record. DsChave holds the user id and then the company id, so "12;3" gives
    ''' idUSuario "12" and idEmpresa "3". A key without a second part throws
    ''' IndexOutOfRangeException at Chave(1). That error does not match the connection texts, so it
    ''' is logged, False is returned and the sync entry stays in place.
    ''' </summary>
    Private Function _enviarUsuario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _UsuarioBO As UsuarioBO = Nothing

        Try

            Dim _UsuarioBP As UsuarioBP = New UsuarioBP(LocalBDados, usuarioVO)
            Dim _UsuarioServidorBP As UsuarioBP = New UsuarioBP(ServidorBDados, usuarioVO)

            _UsuarioBO = New UsuarioBO(_UsuarioServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idUSuario As String = Chave(0)
            Dim idEmpresa As String = Chave(1)

            ' The lookup goes through the BP built on LocalBDados, so the data sent is the local
            ' copy of the row.
            _UsuarioBO = _UsuarioBP._obter(idUSuario, idEmpresa)


            ' If the local row is gone, nothing is sent, but the sync entry is still deleted
            ' below, so the queue does not hold it forever.
            If _UsuarioBO IsNot Nothing Then
                _UsuarioBO.IcSincronizando = True
                ' The object was loaded through the local BP. Giving it the server BP's BDados
                ' before _salvar is what points the save at the server connection, so this order
                ' must not be swapped.
                _UsuarioBO.DefinirBDados(_UsuarioServidorBP.BDados)
                _UsuarioBO._salvar()
            End If

            ' This is reached only when the lookup and save did not throw, so a failed send leaves
            ' its sync entry queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress event carries the counters passed in by the caller, so the UI shows
            ' which position in the batch failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Usuario", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Errors are classified by matching the Portuguese message text. A connection-closed
            ' or forcibly-cancelled connection is rethrown to the caller, while any other
            ' exception becomes a False return.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for user-client links, with a three-part key of user, company and client. For
    ''' example, "12;3;40" gives idUSuario "12", idEmpresa "3" and idCliente "40". A key with fewer
    ''' than three parts fails at the missing index and returns False.
    ''' </summary>
    Private Function _enviarUsuarioCliente(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _UsuarioClienteBO As UsuarioClienteBO = Nothing

        Try

            Dim _UsuarioClienteBP As UsuarioClienteBP = New UsuarioClienteBP(LocalBDados, usuarioVO)
            Dim _UsuarioClienteServidorBP As UsuarioClienteBP = New UsuarioClienteBP(ServidorBDados, usuarioVO)

            _UsuarioClienteBO = New UsuarioClienteBO(_UsuarioClienteServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idUSuario As String = Chave(0)
            Dim idEmpresa As String = Chave(1)
            Dim idCliente As String = Chave(2)

            _UsuarioClienteBO = _UsuarioClienteBP._obter(idUSuario, idEmpresa, idCliente)


            If _UsuarioClienteBO IsNot Nothing Then
                _UsuarioClienteBO.IcSincronizando = True
                _UsuarioClienteBO.DefinirBDados(_UsuarioClienteServidorBP.BDados)
                _UsuarioClienteBO._salvar()
            End If

            ' Deleted only after a successful save or when the local row was not found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela UsuarioCliente", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same rule as the other senders: only the two connection-loss texts propagate as
            ' exceptions.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function


    ''' <summary>
    ''' Sends a Vale record keyed by vale id and company id, for example "7;1". Like the others, it
    ''' returns True even when the local row no longer exists.
    ''' </summary>
    Private Function _enviarVale(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _ValeBO As ValeBO = Nothing

        Try

            Dim _ValeBP As ValeBP = New ValeBP(LocalBDados, usuarioVO)
            Dim _ValeServidorBP As ValeBP = New ValeBP(ServidorBDados, usuarioVO)

            _ValeBO = New ValeBO(_ValeServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idVale As String = Chave(0)
            Dim idEmpresa As String = Chave(1)

            ' The local BP supplies the row; the server BP only contributes its BDados for the
            ' save.
            _ValeBO = _ValeBP._obter(idVale, idEmpresa)


            If _ValeBO IsNot Nothing Then
                _ValeBO.IcSincronizando = True
                _ValeBO.DefinirBDados(_ValeServidorBP.BDados)
                _ValeBO._salvar()
            End If

            ' The sync entry is removed only on this non-throwing path.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Vale", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' The vehicle key differs from the others: its second part is the plate (nuPlaca), not a
    ''' company id. So "9;ABC1234" looks up vehicle "9" with plate "ABC1234".
    ''' </summary>
    Private Function _enviarVeiculo(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _VeiculoBO As VeiculoBO = Nothing

        Try

            Dim _VeiculoBP As VeiculoBP = New VeiculoBP(LocalBDados, usuarioVO)
            Dim _VeiculoServidorBP As VeiculoBP = New VeiculoBP(ServidorBDados, usuarioVO)

            _VeiculoBO = New VeiculoBO(_VeiculoServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idVeiculo As String = Chave(0)
            Dim nuPlaca As String = Chave(1)

            _VeiculoBO = _VeiculoBP._obter(idVeiculo, nuPlaca)


            If _VeiculoBO IsNot Nothing Then
                _VeiculoBO.IcSincronizando = True
                _VeiculoBO.DefinirBDados(_VeiculoServidorBP.BDados)
                _VeiculoBO._salvar()
            End If

            ' As in the other senders, a missing local vehicle still clears its sync entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Veiculo", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' The key has a single part. Split on a string without ';' returns one element, so Chave(0)
    ''' never goes out of range here, and any extra parts are ignored.
    ''' </summary>
    Private Function _enviarVeiculoTransportador(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _VeiculoTransportadorBO As VeiculoTransportadorBO = Nothing

        Try

            Dim _VeiculoTransportadorBP As VeiculoTransportadorBP = New VeiculoTransportadorBP(LocalBDados, usuarioVO)
            Dim _VeiculoTransportadorServidorBP As VeiculoTransportadorBP = New VeiculoTransportadorBP(ServidorBDados, usuarioVO)

            _VeiculoTransportadorBO = New VeiculoTransportadorBO(_VeiculoTransportadorServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idVeiculoTransportador As String = Chave(0)

            ' The lookup is by id alone, with no company part, unlike most other senders in this
            ' region.
            _VeiculoTransportadorBO = _VeiculoTransportadorBP._obter(idVeiculoTransportador)


            If _VeiculoTransportadorBO IsNot Nothing Then
                _VeiculoTransportadorBO.IcSincronizando = True
                _VeiculoTransportadorBO.DefinirBDados(_VeiculoTransportadorServidorBP.BDados)
                _VeiculoTransportadorBO._salvar()
            End If

            ' Removal follows the save, so a thrown save keeps the entry queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela VeiculoTransportador", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends a card sale keyed by sale id and company id, for example "55;2". A single-part key
    ''' throws at Chave(1) and returns False without deleting the entry.
    ''' </summary>
    Private Function _enviarVendaCartao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _VendaCartaoBO As VendaCartaoBO = Nothing

        Try

            Dim _VendaCartaoBP As VendaCartaoBP = New VendaCartaoBP(LocalBDados, usuarioVO)
            Dim _VendaCartaoServidorBP As VendaCartaoBP = New VendaCartaoBP(ServidorBDados, usuarioVO)

            _VendaCartaoBO = New VendaCartaoBO(_VendaCartaoServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idVendaCartao As String = Chave(0)
            Dim idEmpresa As String = Chave(1)

            ' Read from the local database and rebound to the server just below.
            _VendaCartaoBO = _VendaCartaoBP._obter(idVendaCartao, idEmpresa)


            If _VendaCartaoBO IsNot Nothing Then
                _VendaCartaoBO.IcSincronizando = True
                _VendaCartaoBO.DefinirBDados(_VendaCartaoServidorBP.BDados)
                _VendaCartaoBO._salvar()
            End If

            ' Reached after the save succeeds or when the local row is absent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela VendaCartao", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends a card-sale-per-fiscal-receipt row. This sender has the widest key: six parts in the
    ''' order sale id, company, receipt, issue date, ECF equipment and card type.
    ''' </summary>
    Private Function _enviarVendaCartaoPorCupomFiscal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO = Nothing

        Try

            Dim _VendaCartaoPorCupomFiscalBP As VendaCartaoPorCupomFiscalBP = New VendaCartaoPorCupomFiscalBP(LocalBDados, usuarioVO)
            Dim _VendaCartaoPorCupomFiscalServidorBP As VendaCartaoPorCupomFiscalBP = New VendaCartaoPorCupomFiscalBP(ServidorBDados, usuarioVO)

            _VendaCartaoPorCupomFiscalBO = New VendaCartaoPorCupomFiscalBO(_VendaCartaoPorCupomFiscalServidorBP.BDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim idVendaCartaoPorCupomFiscal As String = Chave(0)
            Dim idEmpresa As String = Chave(1)
            Dim idCupomFiscal As String = Chave(2)
            ' The issue date stays a raw string from the key and is passed to _obter unchanged.
            ' Its text must therefore match whatever _obter accepts.
            Dim DtEmissao As String = Chave(3)
            Dim idEquipamentoECF As String = Chave(4)
            Dim idTipoCartao As String = Chave(5)

            ' If any of the six parts is missing, the earlier index access has already thrown, so
            ' this call is never reached for short keys.
            _VendaCartaoPorCupomFiscalBO = _VendaCartaoPorCupomFiscalBP._obter(idVendaCartaoPorCupomFiscal, idEmpresa, idCupomFiscal, DtEmissao, idEquipamentoECF, idTipoCartao)


            If _VendaCartaoPorCupomFiscalBO IsNot Nothing Then
                _VendaCartaoPorCupomFiscalBO.IcSincronizando = True
                _VendaCartaoPorCupomFiscalBO.DefinirBDados(_VendaCartaoPorCupomFiscalServidorBP.BDados)
                _VendaCartaoPorCupomFiscalBO._salvar()
            End If

            ' Cleared only once the server save did not throw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela VendaCartaoPorCupomFiscal", ex.Message, Enumerador.AndamentoProcessamento.Conexao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same two connection-loss texts as every sender in this region. Any other failure is
            ' swallowed into False after logging.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

#End Region

#Region "Integração SISCOM"

    ''' <summary>
    ''' Sends every pending local integration record to SISCOM. The return value is True only if
    ''' every routed call returned True. There is no Try here, so exceptions from the routed methods
    ''' propagate out and end the loop.
    ''' </summary>
    Private Function _enviarIntegracaoSISCOM() As Boolean

        ' Used only for the empty-queue return below, where it is always True.
        Dim blEnvioServidor As Boolean = True

        Dim RegEnviado As Boolean = True
        Dim fSaida As Boolean = True

        Dim lstIntegracao As New List(Of IntegracaoBO)

        Dim _IntegracaoBP As New IntegracaoBP(LocalBDados, usuarioVO)
        ' The records come from the local database only.
        lstIntegracao = _IntegracaoBP._consultar(0)
        Dim QtTotalRegistro As Integer = lstIntegracao.Count

        ' An empty queue counts as success: two events report that there is nothing to sync, and
        ' the method returns True.
        If lstIntegracao.Count = 0 Then
            RaiseEvent AndamentoRegistroExcluirLocal(Now.ToString)
            RaiseEvent AndamentoRegistro("Nao Existe Registro Para Sincronizar " & Now)
            blEnvioServidor = True
            Return blEnvioServidor
        End If

        For Each Integracao As IntegracaoBO In lstIntegracao
            ' In VB a local declared in a loop body without an initializer keeps its value between
            ' iterations, so this acts as a running counter. For three A/C/I records it reads 1,
            ' 2, 3 in turn.
            Dim QtRegistroEnviados As Integer

            Select Case Integracao.DsEvento.Trim
                Case "A" 'Tratamento para insert
                    QtRegistroEnviados += 1
                    ' NmTabela is compared exactly as stored, without trimming or case folding, so
                    ' " NotaSaida" or "notasaida" would land in Case Else.
                    Select Case Integracao.NmTabela
                        Case "CupomFiscal"
                            RegEnviado = _integracaoVendaSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        ' Both Sangria calls always run, even when the first one fails. RegEnviado
                        ' is overwritten by the second call, but fSaida already records a failure
                        ' from the first.
                        Case "Sangria"
                            RegEnviado = _integracaoSangriaSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                            'Efetua a sincronização da Nota do Cupom de Sangria
                            RegEnviado = _integracaoNFCeSangriaSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        ' Under event A, the LogDocumentoEmitidoECF table is routed to the
                        ' supplement (Suprimento) integration.
                        Case "LogDocumentoEmitidoECF"
                            RegEnviado = _integracaoSuprimentoSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        Case "MapaResumoECF"
                            RegEnviado = _integracaoMapaResumoECFSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        Case "NotaSaida"
                            RegEnviado = _integracaoVendaNFCeSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        ' Under event A, the Recebimento table is routed to the NFC-e supplement
                        ' integration.
                        Case "Recebimento"
                            RegEnviado = _integracaoNFCeSuprimentoSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        ' Insert records for tables not listed are deleted from the local
                        ' integration queue without being sent to SISCOM.
                        Case Else
                            _excluirIntegracaoLocal(Integracao.IdIntegracao)
                    End Select
                    ' These progress events fire for every A record and always use ConexaoSucesso,
                    ' whether or not the routed call succeeded.
                    RaiseEvent AndamentoRegistro("Enviando registro do servidor " & QtRegistroEnviados.ToString)
                    RaiseEvent Andamento(QtRegistroEnviados, "Enviando registro servidor da Tabela " & Integracao.NmTabela, "", Enumerador.AndamentoProcessamento.ConexaoSucesso, QtTotalRegistro)
                ' Cancellations are handled only for CupomFiscal and NotaSaida; any other table is
                ' deleted locally without being sent.
                Case "C" 'Tratamento para cancelamento

                    QtRegistroEnviados += 1
                    Select Case Integracao.NmTabela
                        Case "CupomFiscal"
                            RegEnviado = _integracaoVendaCanceladaSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        Case "NotaSaida"
                            ' The NotaSaida cancellation uses the NFC-e-specific cancel
                            ' integration, separate from the CupomFiscal one above.
                            RegEnviado = _integracaoVendaNFCeCanceladaSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        Case Else
                            _excluirIntegracaoLocal(Integracao.IdIntegracao)
                    End Select
                    RaiseEvent AndamentoRegistro("Enviando registro do servidor " & QtRegistroEnviados.ToString)
                    RaiseEvent Andamento(QtRegistroEnviados, "Enviando registro servidor da Tabela " & Integracao.NmTabela, "", Enumerador.AndamentoProcessamento.ConexaoSucesso, QtTotalRegistro)

                Case "I" 'Tratamento para inutilização da NFC-e
                    QtRegistroEnviados += 1
                    Select Case Integracao.NmTabela
                        Case "NotaSaida"
                            RegEnviado = _integracaoVendaNFCeInutilizadaSISCOM(Integracao, QtTotalRegistro, QtRegistroEnviados)
                            If RegEnviado = False Then
                                fSaida = False
                            End If
                        Case Else
                            _excluirIntegracaoLocal(Integracao.IdIntegracao)
                    End Select

                    ' As with A and C, the success-typed progress event is raised regardless of
                    ' RegEnviado.
                    RaiseEvent AndamentoRegistro("Enviando registro do servidor " & QtRegistroEnviados.ToString)
                    RaiseEvent Andamento(QtRegistroEnviados, "Enviando registro servidor da Tabela " & Integracao.NmTabela, "", Enumerador.AndamentoProcessamento.ConexaoSucesso, QtTotalRegistro)

            End Select
        Next

        ' A single failed record does not stop the loop. The remaining records are still
        ' processed, and only the final flag reflects the failure.
        Return fSaida

    End Function
#End Region
End Class
