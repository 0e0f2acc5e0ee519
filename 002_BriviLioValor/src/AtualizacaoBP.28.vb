' Pulls single records from the server database into the local database, with one method per
' table. Each method is driven by a pending synchronization entry whose DsChave holds the record
' key as semicolon-separated fields. Every method follows the same path: a BP bound to
' ServidorBDados loads the record by key, the loaded BO is rebound to LocalBDados and saved there,
' and only then is the server entry removed through _excluirSincronizacaoServidor. ServidorBDados,
' LocalBDados, usuarioVO, the Andamento event and _excluirSincronizacaoServidor come from the rest
' of the partial class. True means the entry was consumed, False means it stays pending, and a
' lost connection is rethrown so the caller can stop the whole run.
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador


Partial Public Class AtualizacaoBP

#Region "EVENTOS"

#End Region

#Region "sincronizacao"

    ''' <summary>
    ''' Copies one administrator loyalty redemption record, keyed by two DsChave fields, from server
    ''' to local. QtTotalDeRegistro and QtRegistroProcessado are used only in the progress report
    ''' raised on failure.
    ''' </summary>
    Private Function _receberResgateFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            ' The server-bound BP performs the read. The local database is reached later by
            ' rebinding the returned object, not by a separate local query.
            Dim _sBP As New ResgateFidelidadeAdministradoraBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New ResgateFidelidadeAdministradoraBP(LocalBDados, Me.usuarioVO)

            ' This instance is replaced by the result of _obter below, so the object that reaches
            ' _salvar is the one loaded from the server.
            Dim _Local As New ResgateFidelidadeAdministradoraBO(LocalBDados)

            ' Key fields are positional: for a DsChave of "1;500", CamposChave(0) is "1" and
            ' CamposChave(1) is "500". A key with fewer fields than are read below throws
            ' IndexOutOfRangeException, which the Catch turns into False, leaving the entry
            ' pending. Extra trailing fields are ignored.
            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdCentralFid As String = CamposChave(0)
            Dim strnrGerencialFid As String = CamposChave(1)

            ' Nothing means no server record exists for this key. The method still deletes the
            ' entry and returns True, so such an entry is consumed without any local change.
            _Local = _sBP._obter(strcdCentralFid, strnrGerencialFid)
            If _Local IsNot Nothing Then
                ' The flag is set before _salvar so that the save runs with the object marked as
                ' synchronizing.
                _Local.IcSincronizando = True
                ' The object was loaded through the server BP. Rebinding it to LocalBDados before
                ' saving is what directs the write at the local database.
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' This is reached only after the lookup and save succeed. If either throws, control
            ' jumps to the Catch and the entry stays on the server for a later run.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Reports the failure with the current position and the total. The literal 3 is passed
            ' unchanged by every method here.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ResgateFidelidadeAdministradora", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only two connection failures are matched, by message text, and rethrown: a closed
            ' connection and the remote host forcibly cancelling the TCP connection. Every other
            ' error is logged and returns False so processing can continue with other entries. The
            ' match depends on the exact Portuguese wording, so a differently localized message
            ' falls into the False branch.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same flow for a loyalty program redemption record, whose key is a single field. A DsChave
    ''' with no semicolon yields a one-element array and is handled normally.
    ''' </summary>
    Private Function _receberResgateProgramaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New ResgateProgramaFidelidadeBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New ResgateProgramaFidelidadeBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New ResgateProgramaFidelidadeBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            ' Only the first field is read. Anything after the first semicolon is ignored.
            Dim strnrGerencialFid As String = CamposChave(0)

            _Local = _sBP._obter(strnrGerencialFid)
            ' When the lookup returns Nothing, the save is skipped, but the entry is still deleted
            ' below.
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' Deletion happens after the local save, so a failed save leaves the entry pending.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ResgateProgramaFidelidade", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection losses propagate to the caller; other errors end this entry with False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one nozzle reading record, whose key needs four DsChave fields in order: company,
    ''' nozzle, employee and reading date.
    ''' </summary>
    Private Function _receberRespBico(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New RespBicoBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New RespBicoBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New RespBicoBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdEmpresa As String = CamposChave(0)
            Dim strcdBic As String = CamposChave(1)
            Dim strcdFunc As String = CamposChave(2)
            ' The date stays a string here, and its interpretation is left to _obter. The text in
            ' DsChave must therefore be in the form _obter accepts, or the lookup finds nothing or
            ' throws.
            Dim strdtLeitura As String = CamposChave(3)

            ' The argument order must follow the DsChave field order. Swapping two fields would
            ' look up a different record or none.
            _Local = _sBP._obter(strcdEmpresa, strcdBic, strcdFunc, strdtLeitura)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' Reached for both the saved and the not-found cases.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RespBico", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A malformed four-field key fails with an index error before any database work, and
            ' lands here as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one sales restriction record keyed by company, card and restriction code, in that
    ''' field order.
    ''' </summary>
    Private Function _receberRestricaoDeVenda(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New RestricaoDeVendaBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New RestricaoDeVendaBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New RestricaoDeVendaBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdEmpresa As String = CamposChave(0)
            Dim strcdCartao As String = CamposChave(1)
            Dim strcdRestricaoVenda As String = CamposChave(2)

            ' All three key fields are passed as strings, exactly as split from DsChave.
            _Local = _sBP._obter(strcdEmpresa, strcdCartao, strcdRestricaoVenda)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' The entry is removed only after the local write; an exception above skips this and
            ' keeps it pending.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RestricaoDeVenda", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one electronic card summary record keyed by two fields: company and summary code.
    ''' </summary>
    Private Function _receberResumoEletronicoCartaoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New ResumoEletronicoCartaoEDIBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New ResumoEletronicoCartaoEDIBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New ResumoEletronicoCartaoEDIBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdEmpresa As String = CamposChave(0)
            Dim strcdResumoEletCartaoEDI As String = CamposChave(1)

            ' A missing server record still results in True with no local write.
            _Local = _sBP._obter(strcdEmpresa, strcdResumoEletCartaoEDI)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ResumoEletronicoCartaoEDI", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same two connection messages trigger a rethrow; all other failures return False
            ' after logging.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one daily management-account balance keyed by company, account and reference date,
    ''' with the date as the third field.
    ''' </summary>
    Private Function _receberSaldoDiarioContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New SaldoDiarioContaGerencialBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New SaldoDiarioContaGerencialBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New SaldoDiarioContaGerencialBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdEmpresa As String = CamposChave(0)
            Dim strcdCtGerencial As String = CamposChave(1)
            Dim strdtreferencia As String = CamposChave(2)

            ' The reference date is passed as raw text from DsChave, so its format must match what
            ' _obter expects.
            _Local = _sBP._obter(strcdEmpresa, strcdCtGerencial, strdtreferencia)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' Runs only when the preceding steps did not throw.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela SaldoDiarioContaGerencial", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one cash withdrawal record keyed by cash register and withdrawal number.
    ''' </summary>
    Private Function _receberSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New SangriaBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New SangriaBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New SangriaBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdCaixa As String = CamposChave(0)
            Dim strnrSangria As String = CamposChave(1)

            ' Two fields are read; a DsChave with only one field fails with an index error and
            ' returns False.
            _Local = _sBP._obter(strcdCaixa, strnrSangria)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Sangria", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same key shape as Sangria but a separate table and separate BP/BO types. An entry is told
    ''' apart from a Sangria entry only by which method handles it, not by its key.
    ''' </summary>
    Private Function _receberSangriaNaoRegistrada(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New SangriaNaoRegistradaBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New SangriaNaoRegistradaBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New SangriaNaoRegistradaBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdCaixa As String = CamposChave(0)
            Dim strnrSangria As String = CamposChave(1)

            ' Nothing from _obter skips the save but still consumes the entry.
            _Local = _sBP._obter(strcdCaixa, strnrSangria)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela SangriaNaoRegistrada", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one bank-account withdrawal record keyed by cash register and withdrawal number.
    ''' </summary>
    Private Function _receberSaqueConBan(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New SaqueConBanBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New SaqueConBanBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New SaqueConBanBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdCaixa As String = CamposChave(0)
            Dim strnrSaqueConBan As String = CamposChave(1)

            ' The local copy is written only when the server returns a record.
            _Local = _sBP._obter(strcdCaixa, strnrSaqueConBan)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' Removing the entry here marks it as done even when no record was found.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela SaqueConBan", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one invoice series record keyed by company and series number.
    ''' </summary>
    Private Function _receberSerieNF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New SerieNFBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New SerieNFBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New SerieNFBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdEmpresa As String = CamposChave(0)
            Dim stnrSerie As String = CamposChave(1)

            ' The series number is forwarded as text; no numeric check happens before the lookup.
            _Local = _sBP._obter(strcdEmpresa, stnrSerie)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' Skipped when the lookup or save throws, so the entry remains for a retry.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela SerieNF", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies one transport service record with the widest key here: five fields in order, namely
    ''' company, transport company, model code, service code and CFOP number.
    ''' </summary>
    Private Function _receberServicoCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _sBP As New ServicoCTeBP(ServidorBDados, Me.usuarioVO)
            Dim _lbp As New ServicoCTeBP(LocalBDados, Me.usuarioVO)

            Dim _Local As New ServicoCTeBO(LocalBDados)

            Dim CamposChave() As String = SincronizacaoBO.DsChave.Split(";")

            Dim strcdEmpresa As String = CamposChave(0)
            Dim strcdEmpresaCTe As String = CamposChave(1)
            Dim strCodMod As String = CamposChave(2)
            Dim strcodServico As String = CamposChave(3)
            Dim strnrCfop As String = CamposChave(4)

            ' All five strings go to _obter positionally. A DsChave with four or fewer fields
            ' throws before this call and returns False.
            _Local = _sBP._obter(strcdEmpresa, strcdEmpresaCTe, strCodMod, strcodServico, strnrCfop)
            If _Local IsNot Nothing Then
                _Local.IcSincronizando = True
                _Local.DefinirBDados(LocalBDados)
                _Local._salvar()
            End If

            ' Consumes the entry once the local write has completed or the record was not found.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ServicoCTe", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' As in every method here, only the closed-connection and forced-cancellation messages
            ' escalate; any other error keeps the entry pending and returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

#End Region

End Class
