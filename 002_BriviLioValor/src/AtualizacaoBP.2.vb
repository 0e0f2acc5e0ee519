' Copies single records from the server database into the local database, one method per table,
' each driven by a synchronization entry whose DsChave holds the record's key fields joined by
' semicolons. Each method splits that key and reads the record through a business object bound to
' ServidorBDados. It sets IcSincronizando, rebinds the object to LocalBDados and saves it, then
' removes the entry from the server queue through _excluirSincronizacaoServidor. All methods share
' the class's two connections, usuarioVO and the Andamento event. True means the entry was handled
' and dequeued. False means the error was reported and logged, and two connection-loss messages
' are rethrown to the caller instead.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP

#Region "Eventos"
#End Region

#Region "Privado"
    ''' <summary>
    ''' Receives one fuel record keyed by company and internal control number. QtTotalDeRegistro and
    ''' QtRegistroProcessado are read only in the error report, to place the failure within the
    ''' batch's progress.
    ''' </summary>
    Private Function _receberAbastecimento(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AbastecimentoBO As AbastecimentoBO = Nothing
        Try
            Dim AbastecimentoBPServidor As New AbastecimentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AbastecimentoBPLocal As New AbastecimentoBP(Me.LocalBDados, Me.usuarioVO)
            AbastecimentoBO = New AbastecimentoBO(Me.LocalBDados)
            ' A key of "3;1520" gives CdEmpresa "3" and NuControleInterno "1520". A key with no
            ' semicolon makes strChave(1) throw, which lands in the Catch and returns False before
            ' the entry is dequeued. Trailing segments beyond the second are ignored.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim NuControleInterno As String = strChave(1)
            ' The server record replaces the object built just above; the Nothing check below
            ' covers a key that matches no row.
            AbastecimentoBO = AbastecimentoBPServidor._obter(CdEmpresa, NuControleInterno)
            If (Not AbastecimentoBO Is Nothing) Then
                ' The flag is set on the object itself, so the _salvar call below carries it into
                ' this write.
                AbastecimentoBO.IcSincronizando = True
                ' Rebinding to LocalBDados before _salvar directs the save to the local database
                ' rather than to the server connection the record was read through.
                AbastecimentoBO.DefinirBDados(Me.LocalBDados)
                AbastecimentoBO._salvar()
            End If
            ' Dequeuing comes only after the save returned. When the server record was missing,
            ' nothing is saved but the entry is still removed and True returned, so that key is
            ' not attempted again by this queue entry.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            ' Reports the failure at position QtRegistroProcessado of QtTotalDeRegistro with the
            ' exception text and an Erro status, before writing it to the text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Abastecimento", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            ' Only messages containing one of these two exact texts, a closed connection or a
            ' connection forcibly cancelled by the remote host, are rethrown. Matching is by
            ' case-sensitive substring, so the same failure worded differently falls through to
            ' Return False.
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                ' Every other error, including a short key or a failed save, ends here with the
                ' entry left on the server, because the dequeue call was not reached.
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same flow as _receberAbastecimento for the adjustment table, again keyed by company and
    ''' internal control number.
    ''' </summary>
    Private Function _receberAcertoAbastecimento(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AcertoAbastecimentoBO As AcertoAbastecimentoBO = Nothing
        Try
            Dim AcertoAbastecimentoBPServidor As New AcertoAbastecimentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AcertoAbastecimentoBPLocal As New AcertoAbastecimentoBP(Me.LocalBDados, Me.usuarioVO)
            AcertoAbastecimentoBO = New AcertoAbastecimentoBO(Me.LocalBDados)
            ' For "1;88" the lookup uses company "1" and control number "88"; the segments are
            ' passed on as strings, with no numeric parsing here.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim NuControleInterno As String = strChave(1)
            AcertoAbastecimentoBO = AcertoAbastecimentoBPServidor._obter(CdEmpresa, NuControleInterno)
            If (Not AcertoAbastecimentoBO Is Nothing) Then
                AcertoAbastecimentoBO.IcSincronizando = True
                AcertoAbastecimentoBO.DefinirBDados(Me.LocalBDados)
                ' If this save throws, the queue entry survives and the method returns False or
                ' rethrows, so local and server state stay paired with the pending entry.
                AcertoAbastecimentoBO._salvar()
            End If
            ' Removal uses IdSincronizacao, not DsChave, so only this one queue entry is removed
            ' even if another entry carries the same key.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AcertoAbastecimento", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            ' Identical rethrow test to the other receivers; a change to these texts must be
            ' repeated in every method of the class.
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives a loyalty accumulation record keyed by company and administrator code rather than
    ''' by a control number.
    ''' </summary>
    Private Function _receberAcumuloFidelidadeAdministradora(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = Nothing
        Try
            Dim AcumuloFidelidadeAdministradoraBPServidor As New AcumuloFidelidadeAdministradoraBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AcumuloFidelidadeAdministradoraBPLocal As New AcumuloFidelidadeAdministradoraBP(Me.LocalBDados, Me.usuarioVO)
            AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(Me.LocalBDados)
            ' "5;12" yields CdEmpresa "5" and CdAdministradora "12"; the two values are passed to
            ' _obter in that order, which must match the key order written into DsChave.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim CdAdministradora As String = strChave(1)
            AcumuloFidelidadeAdministradoraBO = AcumuloFidelidadeAdministradoraBPServidor._obter(CdEmpresa, CdAdministradora)
            If (Not AcumuloFidelidadeAdministradoraBO Is Nothing) Then
                AcumuloFidelidadeAdministradoraBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraBO.DefinirBDados(Me.LocalBDados)
                ' The record is written locally only when the server returned one; the object is
                ' never created from the key alone.
                AcumuloFidelidadeAdministradoraBO._salvar()
            End If
            ' Reached whether or not a record was found, so a missing server row still clears its
            ' entry and reports success.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AcumuloFidelidadeAdministradora", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives the link between a loyalty accumulation and a fuel record, needing a three-part
    ''' key.
    ''' </summary>
    Private Function _receberAcumuloFidelidadeAdministradoraAbastecimento(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO = Nothing
        Try
            Dim AcumuloFidelidadeAdministradoraAbastecimentoBPServidor As New AcumuloFidelidadeAdministradoraAbastecimentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AcumuloFidelidadeAdministradoraAbastecimentoBPLocal As New AcumuloFidelidadeAdministradoraAbastecimentoBP(Me.LocalBDados, Me.usuarioVO)
            AcumuloFidelidadeAdministradoraAbastecimentoBO = New AcumuloFidelidadeAdministradoraAbastecimentoBO(Me.LocalBDados)
            ' "2;15;40077" maps to company "2", administrator "15" and control number "40077". A
            ' two-part key such as "2;15" fails at strChave(2) and returns False with the entry
            ' kept.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim CdAdministradora As String = strChave(1)
            Dim NuControleInterno As String = strChave(2)
            ' All three segments go to _obter in key order; swapping administrator and control
            ' number in DsChave would look up a different row or none.
            AcumuloFidelidadeAdministradoraAbastecimentoBO = AcumuloFidelidadeAdministradoraAbastecimentoBPServidor._obter(CdEmpresa, CdAdministradora, NuControleInterno)
            If (Not AcumuloFidelidadeAdministradoraAbastecimentoBO Is Nothing) Then
                AcumuloFidelidadeAdministradoraAbastecimentoBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(Me.LocalBDados)
                AcumuloFidelidadeAdministradoraAbastecimentoBO._salvar()
            End If
            ' The queue entry for this link is removed only after the local write, keeping a
            ' failed link retriable through the same entry.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AcumuloFidelidadeAdministradoraAbastecimento", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives the loyalty accumulation tied to a fiscal receipt, the widest key in this class at
    ''' five segments.
    ''' </summary>
    Private Function _receberAcumuloFidelidadeAdministradoraCupomFiscal(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO = Nothing
        Try
            Dim AcumuloFidelidadeAdministradoraCupomFiscalBPServidor As New AcumuloFidelidadeAdministradoraCupomFiscalBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AcumuloFidelidadeAdministradoraCupomFiscalBPLocal As New AcumuloFidelidadeAdministradoraCupomFiscalBP(Me.LocalBDados, Me.usuarioVO)
            AcumuloFidelidadeAdministradoraCupomFiscalBO = New AcumuloFidelidadeAdministradoraCupomFiscalBO(Me.LocalBDados)
            ' Segments map in order to company, administrator, receipt date, equipment and receipt
            ' number. Any key with fewer than five parts throws at the first missing index and
            ' returns False.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim CdAdministradora As String = strChave(1)
            ' The date stays a string exactly as written in DsChave; whatever format the entry
            ' uses is handed unchanged to _obter.
            Dim DtCupomFiscal As String = strChave(2)
            Dim CdEquipamento As String = strChave(3)
            Dim NuCupomFiscal As String = strChave(4)
            AcumuloFidelidadeAdministradoraCupomFiscalBO = AcumuloFidelidadeAdministradoraCupomFiscalBPServidor._obter(CdEmpresa, CdAdministradora, DtCupomFiscal, CdEquipamento, NuCupomFiscal)
            If (Not AcumuloFidelidadeAdministradoraCupomFiscalBO Is Nothing) Then
                AcumuloFidelidadeAdministradoraCupomFiscalBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraCupomFiscalBO.DefinirBDados(Me.LocalBDados)
                ' As elsewhere, the save uses the object read from the server, now bound to the
                ' local connection.
                AcumuloFidelidadeAdministradoraCupomFiscalBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AcumuloFidelidadeAdministradoraCupomFiscal", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            ' Connection-loss texts are rethrown even here, so a dropped link during a five-field
            ' lookup propagates rather than being counted as one failed record.
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives the loyalty accumulation tied to an outgoing note, keyed by company, administrator,
    ''' note type and note number.
    ''' </summary>
    Private Function _receberAcumuloFidelidadeAdministradoraNotaSaida(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO = Nothing
        Try
            Dim AcumuloFidelidadeAdministradoraNotaSaidaBPServidor As New AcumuloFidelidadeAdministradoraNotaSaidaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AcumuloFidelidadeAdministradoraNotaSaidaBPLocal As New AcumuloFidelidadeAdministradoraNotaSaidaBP(Me.LocalBDados, Me.usuarioVO)
            AcumuloFidelidadeAdministradoraNotaSaidaBO = New AcumuloFidelidadeAdministradoraNotaSaidaBO(Me.LocalBDados)
            ' "1;3;E;900" gives CdEmpresa "1", CdAdministradora "3", TpNotaSaida "E" and
            ' NuNotaSaida "900"; a three-part key fails at strChave(3).
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim CdAdministradora As String = strChave(1)
            Dim TpNotaSaida As String = strChave(2)
            Dim NuNotaSaida As String = strChave(3)
            AcumuloFidelidadeAdministradoraNotaSaidaBO = AcumuloFidelidadeAdministradoraNotaSaidaBPServidor._obter(CdEmpresa, CdAdministradora, TpNotaSaida, NuNotaSaida)
            If (Not AcumuloFidelidadeAdministradoraNotaSaidaBO Is Nothing) Then
                AcumuloFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(Me.LocalBDados)
                ' The local save follows the same flag-then-rebind order as the other receivers;
                ' reordering these steps would save with the object still bound to the server.
                AcumuloFidelidadeAdministradoraNotaSaidaBO._salvar()
            End If
            ' Dequeue follows the save; an exception from the dequeue itself is also caught below,
            ' so a save can succeed while the method returns False.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AcumuloFidelidadeAdministradoraNotaSaida", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives a customer advance keyed by company and advance code.
    ''' </summary>
    Private Function _receberAdiantamentoCliente(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AdiantamentoClienteBO As AdiantamentoClienteBO = Nothing
        Try
            Dim AdiantamentoClienteBPServidor As New AdiantamentoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AdiantamentoClienteBPLocal As New AdiantamentoClienteBP(Me.LocalBDados, Me.usuarioVO)
            AdiantamentoClienteBO = New AdiantamentoClienteBO(Me.LocalBDados)
            ' "4;210" yields company "4" and advance code "210"; extra segments are ignored and a
            ' missing second segment returns False through the Catch.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim CdAdiantamentoCliente As String = strChave(1)
            AdiantamentoClienteBO = AdiantamentoClienteBPServidor._obter(CdEmpresa, CdAdiantamentoCliente)
            If (Not AdiantamentoClienteBO Is Nothing) Then
                AdiantamentoClienteBO.IcSincronizando = True
                AdiantamentoClienteBO.DefinirBDados(Me.LocalBDados)
                ' Saved only when the server still holds the advance; otherwise nothing changes
                ' locally.
                AdiantamentoClienteBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            ' The progress message names the table so the error can be told apart from the other
            ' receivers sharing Andamento.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AdiantamentoCliente", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives a card administrator, the first receiver here whose key has a single segment and no
    ''' company code.
    ''' </summary>
    Private Function _receberAdministradoraCartao(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AdministradoraCartaoBO As AdministradoraCartaoBO = Nothing
        Try
            Dim AdministradoraCartaoBPServidor As New AdministradoraCartaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AdministradoraCartaoBPLocal As New AdministradoraCartaoBP(Me.LocalBDados, Me.usuarioVO)
            AdministradoraCartaoBO = New AdministradoraCartaoBO(Me.LocalBDados)
            ' Only strChave(0) is read, so a key without semicolons is valid, and with "7;x" the
            ' lookup still uses just "7".
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdAdministradoraCartao As String = strChave(0)
            AdministradoraCartaoBO = AdministradoraCartaoBPServidor._obter(CdAdministradoraCartao)
            If (Not AdministradoraCartaoBO Is Nothing) Then
                AdministradoraCartaoBO.IcSincronizando = True
                AdministradoraCartaoBO.DefinirBDados(Me.LocalBDados)
                AdministradoraCartaoBO._salvar()
            End If
            ' Cleared after the save or after an empty lookup, never before the server read.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AdministradoraCartao", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            ' The same two connection texts decide between rethrowing and returning False.
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives the EDI settings of a card administrator, keyed by one code just like
    ''' _receberAdministradoraCartao.
    ''' </summary>
    Private Function _receberAdministradoraCartaoEDI(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO = Nothing
        Try
            Dim AdministradoraCartaoEDIBPServidor As New AdministradoraCartaoEDIBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AdministradoraCartaoEDIBPLocal As New AdministradoraCartaoEDIBP(Me.LocalBDados, Me.usuarioVO)
            AdministradoraCartaoEDIBO = New AdministradoraCartaoEDIBO(Me.LocalBDados)
            ' A single-segment key means a short key cannot throw here; a failure would have to
            ' come from the lookup, the save or the dequeue.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdAdministradoraCartaoEDI As String = strChave(0)
            AdministradoraCartaoEDIBO = AdministradoraCartaoEDIBPServidor._obter(CdAdministradoraCartaoEDI)
            If (Not AdministradoraCartaoEDIBO Is Nothing) Then
                AdministradoraCartaoEDIBO.IcSincronizando = True
                AdministradoraCartaoEDIBO.DefinirBDados(Me.LocalBDados)
                ' Written to the local connection set on the line above, carrying the
                ' synchronizing flag.
                AdministradoraCartaoEDIBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            ' The reported position and total come straight from the caller's counters; nothing in
            ' this method changes them.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AdministradoraCartaoEDI", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives a loyalty administrator keyed by one code, with the same read, save and dequeue
    ''' sequence.
    ''' </summary>
    Private Function _receberAdministradoraFidelidade(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AdministradoraFidelidadeBO As AdministradoraFidelidadeBO = Nothing
        Try
            Dim AdministradoraFidelidadeBPServidor As New AdministradoraFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AdministradoraFidelidadeBPLocal As New AdministradoraFidelidadeBP(Me.LocalBDados, Me.usuarioVO)
            AdministradoraFidelidadeBO = New AdministradoraFidelidadeBO(Me.LocalBDados)
            ' "9" and "9;0" both look up code "9", since later segments are never read.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdAdministradoraFidelidade As String = strChave(0)
            AdministradoraFidelidadeBO = AdministradoraFidelidadeBPServidor._obter(CdAdministradoraFidelidade)
            If (Not AdministradoraFidelidadeBO Is Nothing) Then
                AdministradoraFidelidadeBO.IcSincronizando = True
                AdministradoraFidelidadeBO.DefinirBDados(Me.LocalBDados)
                AdministradoraFidelidadeBO._salvar()
            End If
            ' Removes the entry even when no administrator was found on the server, returning True
            ' in that case.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AdministradoraFidelidade", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives an administrator terminal keyed by company and terminal code.
    ''' </summary>
    Private Function _receberAdministradoraTerminal(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim AdministradoraTerminalBO As AdministradoraTerminalBO = Nothing
        Try
            Dim AdministradoraTerminalBPServidor As New AdministradoraTerminalBP(Me.ServidorBDados, Me.usuarioVO)
            Dim AdministradoraTerminalBPLocal As New AdministradoraTerminalBP(Me.LocalBDados, Me.usuarioVO)
            AdministradoraTerminalBO = New AdministradoraTerminalBO(Me.LocalBDados)
            ' "6;T01" maps to company "6" and terminal "T01"; a key without a semicolon fails at
            ' strChave(1) and returns False.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = strChave(0)
            Dim CdAdministradoraTerminal As String = strChave(1)
            AdministradoraTerminalBO = AdministradoraTerminalBPServidor._obter(CdEmpresa, CdAdministradoraTerminal)
            If (Not AdministradoraTerminalBO Is Nothing) Then
                AdministradoraTerminalBO.IcSincronizando = True
                AdministradoraTerminalBO.DefinirBDados(Me.LocalBDados)
                ' Local write of the server record, done only when _obter returned one.
                AdministradoraTerminalBO._salvar()
            End If
            ' The entry leaves the server queue only once this point is reached without an
            ' exception.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch exe As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AdministradoraTerminal", exe.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", exe.Message, exe)
            ' Connection-loss messages propagate; every other failure is reported, logged and
            ' returned as False.
            If (exe.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse exe.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw exe
            Else
                Return False
            End If
        End Try
    End Function
#End Region
End Class
