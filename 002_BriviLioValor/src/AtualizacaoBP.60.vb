' Copies single pending records from the local database to the server, with one function per
' table, each driven by a SincronizacaoBO queue entry. Every function splits the entry's DsChave
' on semicolons into key parts and loads the record through a BP bound to LocalBDados. It then
' sets IcSincronizando, rebinds the record to ServidorBDados with DefinirBDados, calls _salvar,
' and removes the queue entry with _excluirSincronizacaoLocal. The record must be loaded before
' the rebind, and the queue entry is removed only after the save returns. Ordinary failures raise
' Andamento with the Erro state, are logged and return False, while the two connection-loss
' messages are rethrown.
Partial Public Class AtualizacaoBP


    ''' <summary>
    ''' Sends one ResgateFidelidadeAdministradora row. DsChave needs at least two parts, the code
    ''' first and the company second: "15;2" gives CdResgFideAdmi "15" and CdEmpr "2", and any parts
    ''' after the second are ignored. QtTotalDeRegistro and QtRegistroProcessado are used only to
    ''' report progress when something fails.
    ''' </summary>
    Private Function _enviarResgateFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO = Nothing
            Dim oResgateFidelidadeAdministradoraCon As New ResgateFidelidadeAdministradoraBP(Me.LocalBDados, Me.usuarioVO)
            Dim oResgateFidelidadeAdministradoraConSr As New ResgateFidelidadeAdministradoraBP(Me.ServidorBDados, Me.usuarioVO)
            oResgateFidelidadeAdministradoraBO = New ResgateFidelidadeAdministradoraBO(oResgateFidelidadeAdministradoraConSr.BDados)
            ' A key with fewer parts than are read, such as "15" alone, makes ArChave(1) throw
            ' IndexOutOfRangeException. That lands in the Catch and returns False before the queue
            ' entry is touched.
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdResgFideAdmi As String = ArChave(0)
            Dim CdEmpr As String = ArChave(1)

            'Enviar ResgateFidelidadeAdministradora
            oResgateFidelidadeAdministradoraBO = oResgateFidelidadeAdministradoraCon._obter(CdResgFideAdmi, CdEmpr)
            ' When the local lookup returns Nothing, the save is skipped but the queue entry is
            ' still removed and True is returned, so a key for a row no longer present locally is
            ' consumed rather than retried.
            If oResgateFidelidadeAdministradoraBO IsNot Nothing Then
                oResgateFidelidadeAdministradoraBO.IcSincronizando = True
                ' DefinirBDados switches the object from the local database it was read from to
                ' the server one, so the _salvar that follows writes to the server.
                ' IcSincronizando is set beforehand so the save sees the flag.
                oResgateFidelidadeAdministradoraBO.DefinirBDados(oResgateFidelidadeAdministradoraConSr.BDados)
                oResgateFidelidadeAdministradoraBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' Reached only when both the server save and the queue removal finish without
            ' throwing. If the removal throws, the row is already on the server, yet the Catch
            ' returns False.
            Return True
        Catch ex As Exception

            ' Reports this record's position in the batch, the table name and the exception text,
            ' so a listener can show which table and which record failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ResgateFidelidadeAdministradora", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' IndexOf returns -1 when the text is absent, so only messages containing one of these
            ' two exact Portuguese texts (closed connection, or a connection forcibly cancelled by
            ' the remote host) are rethrown to the caller. Any other error, or the same error
            ' worded in another language, returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function


    ''' <summary>
    ''' Sends one ResgateProgramaFidelidade row identified by a single key part. "8" and "8;9" both
    ''' load code "8", because only ArChave(0) is read.
    ''' </summary>
    Private Function _enviarResgateProgramaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = Nothing
            Dim oResgateProgramaFidelidadeCon As New ResgateProgramaFidelidadeBP(Me.LocalBDados, Me.usuarioVO)
            Dim oResgateProgramaFidelidadeConSr As New ResgateProgramaFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            oResgateProgramaFidelidadeBO = New ResgateProgramaFidelidadeBO(oResgateProgramaFidelidadeConSr.BDados)
            ' Split always yields at least one element, so with a one-part key this method cannot
            ' fail on a missing index the way the multi-part ones can.
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdResgProgFide As String = ArChave(0)

            'Enviar ResgateProgramaFidelidade
            oResgateProgramaFidelidadeBO = oResgateProgramaFidelidadeCon._obter(CdResgProgFide)
            ' As elsewhere, a missing local row still ends with the queue entry removed and True
            ' returned.
            If oResgateProgramaFidelidadeBO IsNot Nothing Then
                oResgateProgramaFidelidadeBO.IcSincronizando = True
                oResgateProgramaFidelidadeBO.DefinirBDados(oResgateProgramaFidelidadeConSr.BDados)
                oResgateProgramaFidelidadeBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ResgateProgramaFidelidade", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection-loss texts are rethrown to the caller; every other failure returns False
            ' and leaves the queue entry in place.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function


    ''' <summary>
    ''' Sends one RespBico row. DsChave needs four parts in the order nozzle code, work-front
    ''' sequence, response sequence and date, and each is passed to _obter as text in that same
    ''' order.
    ''' </summary>
    Private Function _enviarRespBico(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oRespBicoBO As RespBicoBO = Nothing
            Dim oRespBicoCon As New RespBicoBP(Me.LocalBDados, Me.usuarioVO)
            Dim oRespBicoConSr As New RespBicoBP(Me.ServidorBDados, Me.usuarioVO)
            oRespBicoBO = New RespBicoBO(oRespBicoConSr.BDados)
            ' A three-part key such as "3;1;5" has no date and fails at ArChave(3), returning
            ' False. The date part is forwarded exactly as written in the key, so its format is
            ' whatever _obter accepts.
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdBico As String = ArChave(0)
            Dim SqFrentTrab As String = ArChave(1)
            Dim SqRespBico As String = ArChave(2)
            Dim DtRespBico As String = ArChave(3)

            'Enviar RespBico
            oRespBicoBO = oRespBicoCon._obter(CdBico, SqFrentTrab, SqRespBico, DtRespBico)
            ' IcSincronizando and the server connection are applied only to the object just read
            ' locally, so the values saved are the local ones.
            If oRespBicoBO IsNot Nothing Then
                oRespBicoBO.IcSincronizando = True
                oRespBicoBO.DefinirBDados(oRespBicoConSr.BDados)
                oRespBicoBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RespBico", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The error check is the same string match used by every function here, so changing
            ' the message texts means changing all of them.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one RestricaoDeVenda row. Here the company is the third part, after payment form and
    ''' product, unlike the Sangria and SerieNF keys where it comes first: "4;120;1" gives CdFormaPg
    ''' "4", CdProduto "120" and CdEmpresa "1".
    ''' </summary>
    Private Function _enviarRestricaoDeVenda(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oRestricaoDeVendaBO As RestricaoDeVendaBO = Nothing
            Dim oRestricaoDeVendaCon As New RestricaoDeVendaBP(Me.LocalBDados, Me.usuarioVO)
            Dim oRestricaoDeVendaConSr As New RestricaoDeVendaBP(Me.ServidorBDados, Me.usuarioVO)
            oRestricaoDeVendaBO = New RestricaoDeVendaBO(oRestricaoDeVendaConSr.BDados)
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdFormaPg As String = ArChave(0)
            Dim CdProduto As String = ArChave(1)
            Dim CdEmpresa As String = ArChave(2)

            'Enviar RestricaoDeVenda
            oRestricaoDeVendaBO = oRestricaoDeVendaCon._obter(CdFormaPg, CdProduto, CdEmpresa)
            ' A restriction missing locally is not deleted on the server; the method only drops
            ' the queue entry and returns True.
            If oRestricaoDeVendaBO IsNot Nothing Then
                oRestricaoDeVendaBO.IcSincronizando = True
                oRestricaoDeVendaBO.DefinirBDados(oRestricaoDeVendaConSr.BDados)
                oRestricaoDeVendaBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RestricaoDeVenda", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A rethrow here skips the Return, so the caller receives the exception instead of
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one ResumoEletronicoCartaoEDI row keyed by card sequence and bank number, in that
    ''' order: "7;341" gives SqCartCred "7" and NuBanc "341".
    ''' </summary>
    Private Function _enviarResumoEletronicoCartaoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oResumoEletronicoCartaoEDIBO As ResumoEletronicoCartaoEDIBO = Nothing
            Dim oResumoEletronicoCartaoEDICon As New ResumoEletronicoCartaoEDIBP(Me.LocalBDados, Me.usuarioVO)
            Dim oResumoEletronicoCartaoEDIConSr As New ResumoEletronicoCartaoEDIBP(Me.ServidorBDados, Me.usuarioVO)
            oResumoEletronicoCartaoEDIBO = New ResumoEletronicoCartaoEDIBO(oResumoEletronicoCartaoEDIConSr.BDados)
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim SqCartCred As String = ArChave(0)
            Dim NuBanc As String = ArChave(1)

            'Enviar ResumoEletronicoCartaoEDI
            oResumoEletronicoCartaoEDIBO = oResumoEletronicoCartaoEDICon._obter(SqCartCred, NuBanc)
            ' The server write happens only through _salvar on the rebound object; nothing else in
            ' this method touches the server connection.
            If oResumoEletronicoCartaoEDIBO IsNot Nothing Then
                oResumoEletronicoCartaoEDIBO.IcSincronizando = True
                oResumoEletronicoCartaoEDIBO.DefinirBDados(oResumoEletronicoCartaoEDIConSr.BDados)
                oResumoEletronicoCartaoEDIBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ResumoEletronicoCartaoEDI", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Both the progress event and the log entry are written before this check, so rethrown
            ' errors are also reported and logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one SaldoDiarioContaGerencial row. The key holds account, account option and balance
    ''' date, so one account produces a separate queue entry for each date.
    ''' </summary>
    Private Function _enviarSaldoDiarioContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oSaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO = Nothing
            Dim oSaldoDiarioContaGerencialCon As New SaldoDiarioContaGerencialBP(Me.LocalBDados, Me.usuarioVO)
            Dim oSaldoDiarioContaGerencialConSr As New SaldoDiarioContaGerencialBP(Me.ServidorBDados, Me.usuarioVO)
            oSaldoDiarioContaGerencialBO = New SaldoDiarioContaGerencialBO(oSaldoDiarioContaGerencialConSr.BDados)
            ' A key missing the date part fails at ArChave(2) and returns False, leaving the entry
            ' queued.
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdContaGere As String = ArChave(0)
            Dim CdOpcaContaGere As String = ArChave(1)
            Dim DtSaldoDiarContaGere As String = ArChave(2)

            'Enviar SaldoDiarioContaGerencial
            oSaldoDiarioContaGerencialBO = oSaldoDiarioContaGerencialCon._obter(CdContaGere, CdOpcaContaGere, DtSaldoDiarContaGere)
            ' The saved object carries the balance exactly as read from the local database; no
            ' recalculation happens here.
            If oSaldoDiarioContaGerencialBO IsNot Nothing Then
                oSaldoDiarioContaGerencialBO.IcSincronizando = True
                oSaldoDiarioContaGerencialBO.DefinirBDados(oSaldoDiarioContaGerencialConSr.BDados)
                oSaldoDiarioContaGerencialBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela SaldoDiarioContaGerencial", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one Sangria row keyed by company then sequence, e.g. "2;45" gives CdEmpr "2" and
    ''' SqSangr "45".
    ''' </summary>
    Private Function _enviarSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oSangriaBO As SangriaBO = Nothing
            Dim oSangriaCon As New SangriaBP(Me.LocalBDados, Me.usuarioVO)
            Dim oSangriaConSr As New SangriaBP(Me.ServidorBDados, Me.usuarioVO)
            oSangriaBO = New SangriaBO(oSangriaConSr.BDados)
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpr As String = ArChave(0)
            Dim SqSangr As String = ArChave(1)

            'Enviar Sangria
            oSangriaBO = oSangriaCon._obter(CdEmpr, SqSangr)
            ' Sangria and SangriaNaoRegistrada use the same key layout but different BP classes,
            ' so the table is decided by which of these functions the caller chooses for the
            ' entry, not by the key.
            If oSangriaBO IsNot Nothing Then
                oSangriaBO.IcSincronizando = True
                oSangriaBO.DefinirBDados(oSangriaConSr.BDados)
                oSangriaBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Sangria", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one SangriaNaoRegistrada row, keyed by company then its own sequence SqSangrNaoRegi.
    ''' </summary>
    Private Function _enviarSangriaNaoRegistrada(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oSangriaNaoRegistradaBO As SangriaNaoRegistradaBO = Nothing
            Dim oSangriaNaoRegistradaCon As New SangriaNaoRegistradaBP(Me.LocalBDados, Me.usuarioVO)
            Dim oSangriaNaoRegistradaConSr As New SangriaNaoRegistradaBP(Me.ServidorBDados, Me.usuarioVO)
            oSangriaNaoRegistradaBO = New SangriaNaoRegistradaBO(oSangriaNaoRegistradaConSr.BDados)
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpr As String = ArChave(0)
            Dim SqSangrNaoRegi As String = ArChave(1)

            'Enviar SangriaNaoRegistrada
            oSangriaNaoRegistradaBO = oSangriaNaoRegistradaCon._obter(CdEmpr, SqSangrNaoRegi)
            ' Skipped when the local row is absent; the queue entry is still consumed below.
            If oSangriaNaoRegistradaBO IsNot Nothing Then
                oSangriaNaoRegistradaBO.IcSincronizando = True
                oSangriaNaoRegistradaBO.DefinirBDados(oSangriaNaoRegistradaConSr.BDados)
                oSangriaNaoRegistradaBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela SangriaNaoRegistrada", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one SaqueConBan row keyed by terminal code then withdrawal code, e.g. "5;901" gives
    ''' CdTerm "5" and CdSaqu "901".
    ''' </summary>
    Private Function _enviarSaqueConBan(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oSaqueConBanBO As SaqueConBanBO = Nothing
            Dim oSaqueConBanCon As New SaqueConBanBP(Me.LocalBDados, Me.usuarioVO)
            Dim oSaqueConBanConSr As New SaqueConBanBP(Me.ServidorBDados, Me.usuarioVO)
            oSaqueConBanBO = New SaqueConBanBO(oSaqueConBanConSr.BDados)
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdTerm As String = ArChave(0)
            Dim CdSaqu As String = ArChave(1)

            'Enviar SaqueConBan
            oSaqueConBanBO = oSaqueConBanCon._obter(CdTerm, CdSaqu)
            If oSaqueConBanBO IsNot Nothing Then
                oSaqueConBanBO.IcSincronizando = True
                oSaqueConBanBO.DefinirBDados(oSaqueConBanConSr.BDados)
                oSaqueConBanBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela SaqueConBan", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection texts propagate; for example, a constraint violation on the
            ' server save returns False here.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Sends one SerieNF row keyed by company then series code. The series is kept as text, so a
    ''' value such as "001" reaches _obter unchanged.
    ''' </summary>
    Private Function _enviarSerieNF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oSerieNFBO As SerieNFBO = Nothing
            Dim oSerieNFCon As New SerieNFBP(Me.LocalBDados, Me.usuarioVO)
            Dim oSerieNFConSr As New SerieNFBP(Me.ServidorBDados, Me.usuarioVO)
            oSerieNFBO = New SerieNFBO(oSerieNFConSr.BDados)
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpr As String = ArChave(0)
            Dim CdSerie As String = ArChave(1)

            'Enviar SerieNF
            oSerieNFBO = oSerieNFCon._obter(CdEmpr, CdSerie)
            If oSerieNFBO IsNot Nothing Then
                oSerieNFBO.IcSincronizando = True
                oSerieNFBO.DefinirBDados(oSerieNFConSr.BDados)
                oSerieNFBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela SerieNF", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A False result leaves the queue entry, so the same key is presented again on a later
            ' pass.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function


    ''' <summary>
    ''' Sends one ServicoCTe row using the longest key in this class, five parts: company, service
    ''' species sequence, then the three sub-sequences NuSeqSubAdno, NuSeqSubCida and NuSeqSub.
    ''' </summary>
    Private Function _enviarServicoCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim oServicoCTeBO As ServicoCTeBO = Nothing
            Dim oServicoCTeCon As New ServicoCTeBP(Me.LocalBDados, Me.usuarioVO)
            Dim oServicoCTeConSr As New ServicoCTeBP(Me.ServidorBDados, Me.usuarioVO)
            oServicoCTeBO = New ServicoCTeBO(oServicoCTeConSr.BDados)
            ' "1;2;3;4;5" maps each part in order to the five variables below; a four-part key
            ' fails at ArChave(4) and returns False.
            Dim ArChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpr As String = ArChave(0)
            Dim SqEspeServ As String = ArChave(1)
            Dim NuSeqSubAdno As String = ArChave(2)
            Dim NuSeqSubCida As String = ArChave(3)
            Dim NuSeqSub As String = ArChave(4)

            'Enviar ServicoCTe
            oServicoCTeBO = oServicoCTeCon._obter(CdEmpr, SqEspeServ, NuSeqSubAdno, NuSeqSubCida, NuSeqSub)
            ' The five parts are passed to _obter in the same order they were read, so the key
            ' must be written in that order.
            If oServicoCTeBO IsNot Nothing Then
                oServicoCTeBO.IcSincronizando = True
                oServicoCTeBO.DefinirBDados(oServicoCTeConSr.BDados)
                oServicoCTeBO._salvar()
            End If
            'Após enviar remove a Chave da Tabela de sincronização
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ServicoCTe", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            'Grava log de erro
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same connection-loss check as the other functions: a match rethrows, and anything
            ' else returns False after the event and the log entry.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

End Class
