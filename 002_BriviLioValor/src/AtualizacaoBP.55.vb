' Copies pending rows of twelve tables from the local database to the server, handling one
' synchronization entry per call. Each method splits the entry's DsChave on semicolons into key
' parts and reads the matching record through a BP bound to LocalBDados. It hands that record the
' BDados of a second BP built on ServidorBDados, saves it with IcSincronizando set, and only then
' deletes the local synchronization entry. Failures are reported through the Andamento event and
' written to the text log. Most errors end in a False return, but errors whose message shows a
' closed or dropped connection are rethrown to the caller.
Imports NReco.PdfGenerator
Imports BriviLio.Valor.Comum
Imports Boleto.Net
Imports System.Data.SqlClient

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Sends the ParametroLmc record whose key holds IDCaixa then Serie. Returns True when the
    ''' record was saved on the server or no longer exists locally. Returns False when a
    ''' non-connection error was caught. In that case, and when the error is rethrown, the local
    ''' synchronization entry is not deleted.
    ''' </summary>
    Private Function _enviarParametroLmc(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        ' Both variables hold the same BP class. The local one performs the lookup, and the server
        ' one is used only to supply its BDados for the save.
        Dim ParametroLmcBP As ParametroLmcBP, ParametroLmcBPServidor As ParametroLmcBP
        Dim Sincronizar() As String
        Dim ParametroLmcBO As ParametroLmcBO = Nothing
        Dim IDCaixa As String, Serie As String
        Try
            ParametroLmcBP = New ParametroLmcBP(LocalBDados, usuarioVO)
            ParametroLmcBPServidor = New ParametroLmcBP(ServidorBDados, usuarioVO)
            ParametroLmcBO = New ParametroLmcBO(ParametroLmcBPServidor.BDados)
            ' Example: DsChave "10;A" gives IDCaixa "10" and Serie "A", and any further parts are
            ' ignored. A key with no semicolon makes Sincronizar(1) throw
            ' IndexOutOfRangeException, which the Catch reports and turns into False.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDCaixa = Sincronizar(0)
            Serie = Sincronizar(1)
            ' The lookup runs against the local database, with the key parts passed as strings.
            ' Nothing means no local row matches the key.
            ParametroLmcBO = ParametroLmcBP._obter(IDCaixa, Serie)

            If ParametroLmcBO IsNot Nothing Then
                ' The flag is set before the save, so the object written out carries
                ' IcSincronizando as True.
                ParametroLmcBO.IcSincronizando = True
                ' The object was loaded through the local BP. It receives the server BP's BDados
                ' here, before _salvar is called.
                ParametroLmcBO.DefinirBDados(ParametroLmcBPServidor.BDados)
                ParametroLmcBO._salvar()
            End If

            ' Reached only after a successful save, or when no local row was found. If _salvar
            ' throws, control jumps to the Catch and this deletion never runs, so the pending
            ' entry remains.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failure with the count processed so far, the total and the Erro status
            ' before anything else happens in the handler.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroLmc", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The test compares message text, not exception type. Only messages containing one of
            ' these exact Portuguese phrases, for a closed connection or a connection cancelled by
            ' the remote host, are rethrown; every other error ends in False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' The exception leaves the method after it has already been reported through
                ' Andamento and logged.
                Throw ex
            End If
            ' A False return tells the caller that this entry failed without a connection loss,
            ' and the entry stays in the local table.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroModoControleVendaCartao record keyed by IDEmpresa then IDTipoCartao. It
    ''' follows the same read-local, save-on-server, delete-entry order, with True for saved or
    ''' absent records and False for non-connection errors.
    ''' </summary>
    Private Function _enviarParametroModoControleVendaCartao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroModoControleVendaCartaoBP As ParametroModoControleVendaCartaoBP, ParametroModoControleVendaCartaoBPServidor As ParametroModoControleVendaCartaoBP
        Dim Sincronizar() As String
        Dim ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO = Nothing
        Dim IDEmpresa As String, IDTipoCartao As String
        Try
            ParametroModoControleVendaCartaoBP = New ParametroModoControleVendaCartaoBP(LocalBDados, usuarioVO)
            ParametroModoControleVendaCartaoBPServidor = New ParametroModoControleVendaCartaoBP(ServidorBDados, usuarioVO)
            ParametroModoControleVendaCartaoBO = New ParametroModoControleVendaCartaoBO(ParametroModoControleVendaCartaoBPServidor.BDados)
            ' Example: DsChave "3;2" yields IDEmpresa "3" and IDTipoCartao "2". A key without a
            ' second part fails at Sincronizar(1) and the method returns False.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            IDTipoCartao = Sincronizar(1)
            ParametroModoControleVendaCartaoBO = ParametroModoControleVendaCartaoBP._obter(IDEmpresa, IDTipoCartao)

            ' When the local lookup finds nothing, the save is skipped, but the entry is still
            ' deleted below and True is returned.
            If ParametroModoControleVendaCartaoBO IsNot Nothing Then
                ParametroModoControleVendaCartaoBO.IcSincronizando = True
                ParametroModoControleVendaCartaoBO.DefinirBDados(ParametroModoControleVendaCartaoBPServidor.BDados)
                ParametroModoControleVendaCartaoBO._salvar()
            End If

            ' Deleting after the save means an exception from _salvar leaves the entry in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroModoControleVendaCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' These are the same two message phrases used by the other methods. Only a closed or
            ' remotely cancelled connection escapes as an exception.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroPortalCliente record, keyed by IDEmpresa alone, with the same steps and
    ''' return rules as the methods above.
    ''' </summary>
    Private Function _enviarParametroPortalCliente(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroPortalClienteBP As ParametroPortalClienteBP, ParametroPortalClienteBPServidor As ParametroPortalClienteBP
        Dim Sincronizar() As String
        Dim ParametroPortalClienteBO As ParametroPortalClienteBO = Nothing
        Dim IDEmpresa As String
        Try
            ParametroPortalClienteBP = New ParametroPortalClienteBP(LocalBDados, usuarioVO)
            ParametroPortalClienteBPServidor = New ParametroPortalClienteBP(ServidorBDados, usuarioVO)
            ParametroPortalClienteBO = New ParametroPortalClienteBO(ParametroPortalClienteBPServidor.BDados)
            ' Only the first part is read, so both "5" and "5;9" look up IDEmpresa "5".
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            ParametroPortalClienteBO = ParametroPortalClienteBP._obter(IDEmpresa)

            ' A missing local record is treated as nothing to send, not as an error.
            If ParametroPortalClienteBO IsNot Nothing Then
                ParametroPortalClienteBO.IcSincronizando = True
                ParametroPortalClienteBO.DefinirBDados(ParametroPortalClienteBPServidor.BDados)
                ParametroPortalClienteBO._salvar()
            End If

            ' The entry is removed whether or not a record was found, as long as no exception
            ' occurred.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroPortalCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Any message other than the two connection phrases, including a failed lookup or
            ' save, falls through to False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroProgramaFidelidade record, keyed by IDEmpresa alone.
    ''' </summary>
    Private Function _enviarParametroProgramaFidelidade(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroProgramaFidelidadeBP As ParametroProgramaFidelidadeBP, ParametroProgramaFidelidadeBPServidor As ParametroProgramaFidelidadeBP
        Dim Sincronizar() As String
        Dim ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO = Nothing
        Dim IDEmpresa As String
        Try
            ParametroProgramaFidelidadeBP = New ParametroProgramaFidelidadeBP(LocalBDados, usuarioVO)
            ParametroProgramaFidelidadeBPServidor = New ParametroProgramaFidelidadeBP(ServidorBDados, usuarioVO)
            ParametroProgramaFidelidadeBO = New ParametroProgramaFidelidadeBO(ParametroProgramaFidelidadeBPServidor.BDados)
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            ' The record is read from the local database; the server BP is used only for its
            ' BDados on the save below.
            ParametroProgramaFidelidadeBO = ParametroProgramaFidelidadeBP._obter(IDEmpresa)

            If ParametroProgramaFidelidadeBO IsNot Nothing Then
                ParametroProgramaFidelidadeBO.IcSincronizando = True
                ' The rebind must precede _salvar; saving first would run with the BDados the
                ' object was loaded with.
                ParametroProgramaFidelidadeBO.DefinirBDados(ParametroProgramaFidelidadeBPServidor.BDados)
                ParametroProgramaFidelidadeBO._salvar()
            End If

            ' Runs only when no exception occurred, so a failed save keeps its entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroProgramaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroProgramaFidelidadeAdministradora record, keyed by IDEmpresa then
    ''' IDParametroFidelidadeAdministradora.
    ''' </summary>
    Private Function _enviarParametroProgramaFidelidadeAdministradora(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroProgramaFidelidadeAdministradoraBP As ParametroProgramaFidelidadeAdministradoraBP, ParametroProgramaFidelidadeAdministradoraBPServidor As ParametroProgramaFidelidadeAdministradoraBP
        Dim Sincronizar() As String
        Dim ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO = Nothing
        Dim IDEmpresa As String, IDParametroFidelidadeAdministradora As String
        Try
            ParametroProgramaFidelidadeAdministradoraBP = New ParametroProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            ParametroProgramaFidelidadeAdministradoraBPServidor = New ParametroProgramaFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            ParametroProgramaFidelidadeAdministradoraBO = New ParametroProgramaFidelidadeAdministradoraBO(ParametroProgramaFidelidadeAdministradoraBPServidor.BDados)
            ' Example: DsChave "4;12" gives IDEmpresa "4" and IDParametroFidelidadeAdministradora
            ' "12". A one-part key throws at index 1 and ends in False.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            IDParametroFidelidadeAdministradora = Sincronizar(1)
            ParametroProgramaFidelidadeAdministradoraBO = ParametroProgramaFidelidadeAdministradoraBP._obter(IDEmpresa, IDParametroFidelidadeAdministradora)

            ' A Nothing result skips the save, yet True is still returned after the entry is
            ' deleted.
            If ParametroProgramaFidelidadeAdministradoraBO IsNot Nothing Then
                ParametroProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                ParametroProgramaFidelidadeAdministradoraBO.DefinirBDados(ParametroProgramaFidelidadeAdministradoraBPServidor.BDados)
                ParametroProgramaFidelidadeAdministradoraBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroProgramaFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A rethrow here stops this method without deleting the entry and passes the
            ' connection error to the caller.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroRecebimentoTEF record, whose three-part key is IDEmpresa,
    ''' IDRecebimentoTEF and IDFormaTerminalTEF.
    ''' </summary>
    Private Function _enviarParametroRecebimentoTEF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroRecebimentoTEFBP As ParametroRecebimentoTEFBP, ParametroRecebimentoTEFBPServidor As ParametroRecebimentoTEFBP
        Dim Sincronizar() As String
        Dim ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO = Nothing
        Dim IDEmpresa As String, IDRecebimentoTEF As String, IDFormaTerminalTEF As String
        Try
            ParametroRecebimentoTEFBP = New ParametroRecebimentoTEFBP(LocalBDados, usuarioVO)
            ParametroRecebimentoTEFBPServidor = New ParametroRecebimentoTEFBP(ServidorBDados, usuarioVO)
            ParametroRecebimentoTEFBO = New ParametroRecebimentoTEFBO(ParametroRecebimentoTEFBPServidor.BDados)
            ' Example: DsChave "1;5;3" maps to IDEmpresa "1", IDRecebimentoTEF "5" and
            ' IDFormaTerminalTEF "3". A two-part key like "1;5" throws at Sincronizar(2) and the
            ' method returns False.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            IDRecebimentoTEF = Sincronizar(1)
            IDFormaTerminalTEF = Sincronizar(2)
            ' All three parts are passed as strings, in the same order they appear in DsChave.
            ParametroRecebimentoTEFBO = ParametroRecebimentoTEFBP._obter(IDEmpresa, IDRecebimentoTEF, IDFormaTerminalTEF)

            If ParametroRecebimentoTEFBO IsNot Nothing Then
                ParametroRecebimentoTEFBO.IcSincronizando = True
                ParametroRecebimentoTEFBO.DefinirBDados(ParametroRecebimentoTEFBPServidor.BDados)
                ParametroRecebimentoTEFBO._salvar()
            End If

            ' The entry is removed only after the save, or after finding no local row.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroRecebimentoTEF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroSpedPisCofins record, keyed by IDEmpresa alone.
    ''' </summary>
    Private Function _enviarParametroSpedPisCofins(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroSpedPisCofinsBP As ParametroSpedPisCofinsBP, ParametroSpedPisCofinsBPServidor As ParametroSpedPisCofinsBP
        Dim Sincronizar() As String
        Dim ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO = Nothing
        Dim IDEmpresa As String
        Try
            ParametroSpedPisCofinsBP = New ParametroSpedPisCofinsBP(LocalBDados, usuarioVO)
            ParametroSpedPisCofinsBPServidor = New ParametroSpedPisCofinsBP(ServidorBDados, usuarioVO)
            ParametroSpedPisCofinsBO = New ParametroSpedPisCofinsBO(ParametroSpedPisCofinsBPServidor.BDados)
            ' Parts after the first are not read.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            ParametroSpedPisCofinsBO = ParametroSpedPisCofinsBP._obter(IDEmpresa)

            If ParametroSpedPisCofinsBO IsNot Nothing Then
                ' The flag goes on the object that is then saved through the server's BDados.
                ParametroSpedPisCofinsBO.IcSincronizando = True
                ParametroSpedPisCofinsBO.DefinirBDados(ParametroSpedPisCofinsBPServidor.BDados)
                ParametroSpedPisCofinsBO._salvar()
            End If

            ' Deletion follows the save, so an exception from _salvar keeps the entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroSpedPisCofins", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroSpedPisCofinsCfop record, keyed by IDEmpresa then
    ''' IDParametroSpedPisCofins.
    ''' </summary>
    Private Function _enviarParametroSpedPisCofinsCfop(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroSpedPisCofinsCfopBP As ParametroSpedPisCofinsCfopBP, ParametroSpedPisCofinsCfopBPServidor As ParametroSpedPisCofinsCfopBP
        Dim Sincronizar() As String
        Dim ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO = Nothing
        Dim IDEmpresa As String, IDParametroSpedPisCofins As String
        Try
            ParametroSpedPisCofinsCfopBP = New ParametroSpedPisCofinsCfopBP(LocalBDados, usuarioVO)
            ParametroSpedPisCofinsCfopBPServidor = New ParametroSpedPisCofinsCfopBP(ServidorBDados, usuarioVO)
            ParametroSpedPisCofinsCfopBO = New ParametroSpedPisCofinsCfopBO(ParametroSpedPisCofinsCfopBPServidor.BDados)
            ' Example: DsChave "2;8" gives IDEmpresa "2" and IDParametroSpedPisCofins "8". Without
            ' a second part, the method ends in False.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDEmpresa = Sincronizar(0)
            IDParametroSpedPisCofins = Sincronizar(1)
            ParametroSpedPisCofinsCfopBO = ParametroSpedPisCofinsCfopBP._obter(IDEmpresa, IDParametroSpedPisCofins)

            If ParametroSpedPisCofinsCfopBO IsNot Nothing Then
                ParametroSpedPisCofinsCfopBO.IcSincronizando = True
                ParametroSpedPisCofinsCfopBO.DefinirBDados(ParametroSpedPisCofinsCfopBPServidor.BDados)
                ParametroSpedPisCofinsCfopBO._salvar()
            End If

            ' Reached for both a saved record and a record that no longer exists locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroSpedPisCofinsCfop", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The rethrow condition depends on the message text alone, as in every method here.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParametroTerminalTEF record, whose key holds only IDTerminalTEF and no company
    ''' part.
    ''' </summary>
    Private Function _enviarParametroTerminalTEF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParametroTerminalTEFBP As ParametroTerminalTEFBP, ParametroTerminalTEFBPServidor As ParametroTerminalTEFBP
        Dim Sincronizar() As String
        Dim ParametroTerminalTEFBO As ParametroTerminalTEFBO = Nothing
        Dim IDTerminalTEF As String
        Try
            ParametroTerminalTEFBP = New ParametroTerminalTEFBP(LocalBDados, usuarioVO)
            ParametroTerminalTEFBPServidor = New ParametroTerminalTEFBP(ServidorBDados, usuarioVO)
            ParametroTerminalTEFBO = New ParametroTerminalTEFBO(ParametroTerminalTEFBPServidor.BDados)
            ' The single part is taken as the terminal id; "9;x" would still look up "9".
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDTerminalTEF = Sincronizar(0)
            ParametroTerminalTEFBO = ParametroTerminalTEFBP._obter(IDTerminalTEF)

            ' A terminal with no local row is skipped without error.
            If ParametroTerminalTEFBO IsNot Nothing Then
                ParametroTerminalTEFBO.IcSincronizando = True
                ParametroTerminalTEFBO.DefinirBDados(ParametroTerminalTEFBPServidor.BDados)
                ParametroTerminalTEFBO._salvar()
            End If

            ' Removing the entry here means this key is not processed again unless a new entry is
            ' written.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroTerminalTEF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the ParcelaFechamentoCartaoBandeira record, which has the widest key in this class at
    ''' four parts.
    ''' </summary>
    Private Function _enviarParcelaFechamentoCartaoBandeira(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ParcelaFechamentoCartaoBandeiraBP As ParcelaFechamentoCartaoBandeiraBP, ParcelaFechamentoCartaoBandeiraBPServidor As ParcelaFechamentoCartaoBandeiraBP
        Dim Sincronizar() As String
        Dim ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO = Nothing
        Dim IDFechamentoCaixa As String, IDOperadoraCartao As String, IDTipoCartao As String, Parcela As String
        Try
            ParcelaFechamentoCartaoBandeiraBP = New ParcelaFechamentoCartaoBandeiraBP(LocalBDados, usuarioVO)
            ParcelaFechamentoCartaoBandeiraBPServidor = New ParcelaFechamentoCartaoBandeiraBP(ServidorBDados, usuarioVO)
            ParcelaFechamentoCartaoBandeiraBO = New ParcelaFechamentoCartaoBandeiraBO(ParcelaFechamentoCartaoBandeiraBPServidor.BDados)
            ' Example: DsChave "7;2;1;3" gives IDFechamentoCaixa "7", IDOperadoraCartao "2",
            ' IDTipoCartao "1" and Parcela "3". Parcela stays a string and is not converted to a
            ' number here.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDFechamentoCaixa = Sincronizar(0)
            IDOperadoraCartao = Sincronizar(1)
            IDTipoCartao = Sincronizar(2)
            Parcela = Sincronizar(3)
            ' The lookup needs all four parts, so a three-part key throws at Sincronizar(3) before
            ' this call is reached.
            ParcelaFechamentoCartaoBandeiraBO = ParcelaFechamentoCartaoBandeiraBP._obter(IDFechamentoCaixa, IDOperadoraCartao, IDTipoCartao, Parcela)

            ' When the record is absent locally, the method still deletes the entry and returns
            ' True.
            If ParcelaFechamentoCartaoBandeiraBO IsNot Nothing Then
                ParcelaFechamentoCartaoBandeiraBO.IcSincronizando = True
                ParcelaFechamentoCartaoBandeiraBO.DefinirBDados(ParcelaFechamentoCartaoBandeiraBPServidor.BDados)
                ParcelaFechamentoCartaoBandeiraBO._salvar()
            End If

            ' The entry is deleted only once the save has finished without throwing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParcelaFechamentoCartaoBandeira", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the PercursoMDFe record, keyed by IDMDFe, IDEstado and NumeroSequencia in that order.
    ''' </summary>
    Private Function _enviarPercursoMDFe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim PercursoMDFeBP As PercursoMDFeBP, PercursoMDFeBPServidor As PercursoMDFeBP
        Dim Sincronizar() As String
        Dim PercursoMDFeBO As PercursoMDFeBO = Nothing
        Dim IDMDFe As String, IDEstado As String, NumeroSequencia As String
        Try
            PercursoMDFeBP = New PercursoMDFeBP(LocalBDados, usuarioVO)
            PercursoMDFeBPServidor = New PercursoMDFeBP(ServidorBDados, usuarioVO)
            PercursoMDFeBO = New PercursoMDFeBO(PercursoMDFeBPServidor.BDados)
            ' Example: DsChave "20;35;1" gives IDMDFe "20", IDEstado "35" and NumeroSequencia "1".
            ' Fewer than three parts throws at the first missing index and ends in False.
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            IDMDFe = Sincronizar(0)
            IDEstado = Sincronizar(1)
            NumeroSequencia = Sincronizar(2)
            PercursoMDFeBO = PercursoMDFeBP._obter(IDMDFe, IDEstado, NumeroSequencia)

            If PercursoMDFeBO IsNot Nothing Then
                PercursoMDFeBO.IcSincronizando = True
                ' The server BP's BDados is assigned before the save, as in every method here.
                PercursoMDFeBO.DefinirBDados(PercursoMDFeBPServidor.BDados)
                PercursoMDFeBO._salvar()
            End If

            ' Runs after the save; a failed save leaves the entry untouched.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PercursoMDFe", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the PerdaComunicacaoBico record, keyed by CdLado, IDBico and IDMedicao in that order.
    ''' </summary>
    Private Function _enviarPerdaComunicacaoBico(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim PerdaComunicacaoBicoBP As PerdaComunicacaoBicoBP, PerdaComunicacaoBicoBPServidor As PerdaComunicacaoBicoBP
        Dim Sincronizar() As String
        Dim PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO = Nothing
        Dim CdLado As String, IDBico As String, IDMedicao As String
        Try
            PerdaComunicacaoBicoBP = New PerdaComunicacaoBicoBP(LocalBDados, usuarioVO)
            PerdaComunicacaoBicoBPServidor = New PerdaComunicacaoBicoBP(ServidorBDados, usuarioVO)
            PerdaComunicacaoBicoBO = New PerdaComunicacaoBicoBO(PerdaComunicacaoBicoBPServidor.BDados)
            ' Example: DsChave "A;4;100" gives CdLado "A", IDBico "4" and IDMedicao "100".
            Sincronizar = SincronizacaoBO.DsChave.Split(";")
            CdLado = Sincronizar(0)
            IDBico = Sincronizar(1)
            IDMedicao = Sincronizar(2)
            ' The three parts are passed in the same order as they appear in the key.
            PerdaComunicacaoBicoBO = PerdaComunicacaoBicoBP._obter(CdLado, IDBico, IDMedicao)

            If PerdaComunicacaoBicoBO IsNot Nothing Then
                PerdaComunicacaoBicoBO.IcSincronizando = True
                PerdaComunicacaoBicoBO.DefinirBDados(PerdaComunicacaoBicoBPServidor.BDados)
                PerdaComunicacaoBicoBO._salvar()
            End If

            ' Deletion again waits for the save, so an exception keeps the entry pending.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PerdaComunicacaoBico", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection phrases are rethrown. Any other failure, such as a malformed
            ' key, is reported, logged and ends in False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' False means the entry remains in the local table after the error was reported.
            Return False
        End Try
    End Function

End Class
