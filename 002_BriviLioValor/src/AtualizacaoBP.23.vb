' Receives changed records for twelve parameter and operational tables from the server database
' into the local one, one change entry per call. Each _receber function splits the entry's DsChave
' on ";" into key parts and reads the record through a BP bound to ServidorBDados. It then marks
' the record IcSincronizando, rebinds it to LocalBDados and saves it, and only then deletes the
' entry with _excluirSincronizacaoServidor. All of them share the class's ServidorBDados,
' LocalBDados, usuarioVO, the Andamento event and LogErrosEmTxt. A failure returns False with the
' entry kept, except that the two connection messages make the exception propagate to the caller.
Imports BriviLio.NFe
Imports BriviLio.Comum.NFeConversao.Base
Imports BriviLio.BancoDeDados
Imports BriviLio.CTe
Imports BriviLio.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Propriedades"
#End Region

#Region "Métodos"

#Region "ParamtroLmc"
    ''' <summary>
    ''' Copies one ParametroLmc record from the server to the local database and deletes its change
    ''' entry. Returns True on success and False on an ordinary error. Rethrows only on a lost
    ''' connection.
    ''' </summary>
    Private Function _receberParametroLmc(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        ' The key parts and the split array are declared before the Try. They are only filled
        ' inside it, and the Catch never reads them, so a failure part way through the key leaves
        ' nothing for the error path to use.
        Dim IdEmpresa As String
        Dim IdParametroLmc As String
        Dim Linha() As String
        ' It starts as Nothing so the variable is assigned on every path, even if building the BP
        ' objects below throws before anything else runs.
        Dim ParametroLmcLocalBO As ParametroLmcBO = Nothing
        Try
            ' Reads go through a BP built on ServidorBDados with the current usuarioVO. The next
            ' line builds a second BP on LocalBDados with the same user.
            Dim ParametroLmcServidorBP As New ParametroLmcBP(ServidorBDados, usuarioVO)
            Dim ParametroLmcLocalBP As New ParametroLmcBP(LocalBDados, usuarioVO)
            ParametroLmcLocalBO = New ParametroLmcBO(LocalBDados)

            ' DsChave holds the key fields joined by ";", in the order _obter expects. For
            ' example, "1;25" gives IdEmpresa "1" and IdParametroLmc "25". A key with fewer than
            ' two parts throws IndexOutOfRangeException, which lands in the Catch and keeps the
            ' entry. Extra parts are ignored.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            IdParametroLmc = Linha(1)

            ' This replaces the object created above; only the returned instance is saved.
            ParametroLmcLocalBO = ParametroLmcServidorBP._obter(IdEmpresa, IdParametroLmc)

            ' When the server returns Nothing, nothing is written locally, yet the change entry
            ' below is still deleted. Any existing local copy is left as it is.
            If ParametroLmcLocalBO IsNot Nothing Then
                ' The flag is set on the received object before the local save, so the save runs
                ' with it on.
                ParametroLmcLocalBO.IcSincronizando = True
                ' The object was read through the server connection. It is rebound to LocalBDados
                ' here, before _salvar, so the save goes to the local database.
                ParametroLmcLocalBO.DefinirBDados(LocalBDados)
                ' Because IcSincronizando and the local binding were both set just above, this
                ' save writes to the local database with the flag already on. An exception here
                ' skips the deletion below.
                ParametroLmcLocalBO._salvar()
            End If

            ' The change entry is deleted only after the local save succeeds. If splitting,
            ' reading or saving throws, this line is skipped and the entry stays on the server to
            ' be processed again.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is returned both when a record was saved and when the server returned Nothing.
            ' In both cases the change entry is already gone, so the caller cannot tell the two
            ' apart from the result.
            Return True
        Catch ex As Exception
            ' The progress event carries the processed and total counts with the Errado state, so
            ' the caller can show which record failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroLmc", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            ' The log is written after the event and before the rethrow check. A connection error
            ' that leaves this method is therefore logged here once, as well as reported.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only two connection-failure texts make the error leave this method; every other
            ' error is swallowed as False. The match is on the exact message wording, so a
            ' reworded or translated message returns False instead.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' The exception leaves this method instead of the False result. The change entry
                ' has not been deleted, so it is still on the server for a later run.
                Throw ex
            Else
                ' False means the change entry stays on the server, so the same DsChave is read
                ' again the next time the entry is processed.
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroModoControleVendaCartao"
    ''' <summary>
    ''' Same flow for ParametroModoControleVendaCartao; the key is company;id.
    ''' </summary>
    Private Function _receberParametroModoControleVendaCartao(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim IdParametroModoControleVendaCartao As String
        Dim Linha() As String
        Dim ParametroModoControleVendaCartaoLocalBO As ParametroModoControleVendaCartaoBO = Nothing
        Try
            Dim ParametroModoControleVendaCartaoServidorBP As New ParametroModoControleVendaCartaoBP(ServidorBDados, usuarioVO)
            Dim ParametroModoControleVendaCartaoLocalBP As New ParametroModoControleVendaCartaoBP(LocalBDados, usuarioVO)
            ParametroModoControleVendaCartaoLocalBO = New ParametroModoControleVendaCartaoBO(LocalBDados)

            ' For example, DsChave "2;5" gives IdEmpresa "2" and
            ' IdParametroModoControleVendaCartao "5". A DsChave with no ";" fails on Linha(1), so
            ' nothing is read and the entry is kept.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            IdParametroModoControleVendaCartao = Linha(1)

            ' The key parts are passed as strings, in the same order they appear in DsChave. Any
            ' conversion to numbers happens beyond this call.
            ParametroModoControleVendaCartaoLocalBO = ParametroModoControleVendaCartaoServidorBP._obter(IdEmpresa, IdParametroModoControleVendaCartao)

            ' When the server returns Nothing, the save is skipped but the entry is still deleted
            ' below. A record missing on the server is therefore not retried.
            If ParametroModoControleVendaCartaoLocalBO IsNot Nothing Then
                ParametroModoControleVendaCartaoLocalBO.IcSincronizando = True
                ParametroModoControleVendaCartaoLocalBO.DefinirBDados(LocalBDados)
                ParametroModoControleVendaCartaoLocalBO._salvar()
            End If

            ' Deleted only after the save, as in the other receivers.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' This is reached only after the split, the read and any save all succeeded, and after
            ' the entry was deleted.
            Return True
        Catch ex As Exception
            ' The progress text names this table, so a failed entry can be told apart from
            ' failures of the other receivers.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroModoControleVendaCartao", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' These are the same two message checks as in the other receivers. IndexOf finds the
            ' text anywhere in ex.Message, so surrounding text does not prevent a match.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroPortalCliente"
    ''' <summary>
    ''' Same flow for ParametroPortalCliente; the key is the company alone.
    ''' </summary>
    Private Function _receberParametroPortalCliente(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim Linha() As String
        Dim ParametroPortalClienteLocalBO As ParametroPortalClienteBO = Nothing
        Try
            Dim ParametroPortalClienteServidorBP As New ParametroPortalClienteBP(ServidorBDados, usuarioVO)
            Dim ParametroPortalClienteLocalBP As New ParametroPortalClienteBP(LocalBDados, usuarioVO)
            ParametroPortalClienteLocalBO = New ParametroPortalClienteBO(LocalBDados)

            ' A DsChave with no ";" yields a single part, which is all this method reads. Unlike
            ' the two-part receivers, it does not fail for lack of a second field.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            ' Only the first key part is used, so any further parts are ignored.
            IdEmpresa = Linha(0)

            ' Only the company is passed, so each entry fetches the single record _obter returns
            ' for that company.
            ParametroPortalClienteLocalBO = ParametroPortalClienteServidorBP._obter(IdEmpresa)

            If ParametroPortalClienteLocalBO IsNot Nothing Then
                ParametroPortalClienteLocalBO.IcSincronizando = True
                ParametroPortalClienteLocalBO.DefinirBDados(LocalBDados)
                ParametroPortalClienteLocalBO._salvar()
            End If

            ' This deletion runs after an optional save. A company whose record the server no
            ' longer has still loses its entry here.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is also returned when the server had nothing for the company and no local write
            ' happened.
            Return True
        Catch ex As Exception
            ' The processed and total counts are passed through unchanged from the caller. This
            ' method does not advance them.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroPortalCliente", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' The exception propagates only for the two connection messages checked above. Any
                ' other error comes back as False.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroProgramaFidelidade"
    ''' <summary>
    ''' Same flow for ParametroProgramaFidelidade; the key is its own id alone.
    ''' </summary>
    Private Function _receberParametroProgramaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdParametroProgramaFidelidade As String
        Dim Linha() As String
        Dim ParametroProgramaFidelidadeLocalBO As ParametroProgramaFidelidadeBO = Nothing
        Try
            Dim ParametroProgramaFidelidadeServidorBP As New ParametroProgramaFidelidadeBP(ServidorBDados, usuarioVO)
            Dim ParametroProgramaFidelidadeLocalBP As New ParametroProgramaFidelidadeBP(LocalBDados, usuarioVO)
            ParametroProgramaFidelidadeLocalBO = New ParametroProgramaFidelidadeBO(LocalBDados)

            ' For example, DsChave "11" gives IdParametroProgramaFidelidade "11". DsChave "11;3"
            ' gives the same value, since only Linha(0) is read.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            ' The key is a single id with no company part.
            IdParametroProgramaFidelidade = Linha(0)

            ' No company value is passed to _obter. The lookup uses this single id only.
            ParametroProgramaFidelidadeLocalBO = ParametroProgramaFidelidadeServidorBP._obter(IdParametroProgramaFidelidade)

            If ParametroProgramaFidelidadeLocalBO IsNot Nothing Then
                ParametroProgramaFidelidadeLocalBO.IcSincronizando = True
                ParametroProgramaFidelidadeLocalBO.DefinirBDados(LocalBDados)
                ' The save runs through LocalBDados, as set by DefinirBDados on the previous line.
                ' Without that call it would use the server binding the object was read with.
                ParametroProgramaFidelidadeLocalBO._salvar()
            End If

            ' The entry is deleted after the save, so an exception from _salvar keeps it for
            ' another attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is returned even when the server had no such id and nothing was saved.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroProgramaFidelidade", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            ' The error is logged under "Sincronizacao", as in the other receivers, with the full
            ' exception passed along.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' This rethrow is the only way a failure here reaches the caller as an exception.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroProgramaFidelidadeAdministradora"
    ''' <summary>
    ''' Same flow for ParametroProgramaFidelidadeAdministradora; the key is company;id.
    ''' </summary>
    Private Function _receberParametroProgramaFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim IdParametroProgramaFidelidadeAdministradora As String
        Dim Linha() As String
        Dim ParametroProgramaFidelidadeAdministradoraLocalBO As ParametroProgramaFidelidadeAdministradoraBO = Nothing
        Try
            Dim ParametroProgramaFidelidadeAdministradoraServidorBP As New ParametroProgramaFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            Dim ParametroProgramaFidelidadeAdministradoraLocalBP As New ParametroProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            ParametroProgramaFidelidadeAdministradoraLocalBO = New ParametroProgramaFidelidadeAdministradoraBO(LocalBDados)

            ' For example, DsChave "1;6" gives IdEmpresa "1" and
            ' IdParametroProgramaFidelidadeAdministradora "6". With only one part, Linha(1) throws
            ' and the entry stays.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            IdParametroProgramaFidelidadeAdministradora = Linha(1)

            ' The company goes first and the id second, matching their order in DsChave.
            ParametroProgramaFidelidadeAdministradoraLocalBO = ParametroProgramaFidelidadeAdministradoraServidorBP._obter(IdEmpresa, IdParametroProgramaFidelidadeAdministradora)

            If ParametroProgramaFidelidadeAdministradoraLocalBO IsNot Nothing Then
                ParametroProgramaFidelidadeAdministradoraLocalBO.IcSincronizando = True
                ParametroProgramaFidelidadeAdministradoraLocalBO.DefinirBDados(LocalBDados)
                ' This is reached only when the server returned a record. It is saved with
                ' IcSincronizando on and bound to LocalBDados.
                ParametroProgramaFidelidadeAdministradoraLocalBO._salvar()
            End If

            ' The entry is removed only after the optional save above completed without an
            ' exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True tells the caller the entry was handled and removed, whether or not a record was
            ' written.
            Return True
        Catch ex As Exception
            ' The failed entry is reported with the Errado state, and the processed and total
            ' counts are left as the caller passed them.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' The exception propagates only for the two connection messages. Other errors fall
                ' through to False.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroRecebimentoTEF"
    ''' <summary>
    ''' Same flow for ParametroRecebimentoTEF; the key is company;banco;administradora, three parts.
    ''' </summary>
    Private Function _receberParametroRecebimentoTEF(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim IdCadatroBanco As String
        Dim IdCadastroAdministradora As String
        Dim Linha() As String
        Dim ParametroRecebimentoTEFLocalBO As ParametroRecebimentoTEFBO = Nothing
        Try
            Dim ParametroRecebimentoTEFServidorBP As New ParametroRecebimentoTEFBP(ServidorBDados, usuarioVO)
            Dim ParametroRecebimentoTEFLocalBP As New ParametroRecebimentoTEFBP(LocalBDados, usuarioVO)
            ParametroRecebimentoTEFLocalBO = New ParametroRecebimentoTEFBO(LocalBDados)

            ' A DsChave with fewer than three parts fails on the first missing index. Nothing has
            ' been read or saved by then, so the entry is simply kept.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            ' In this key the banco comes before the administradora, the reverse of
            ' ParcelaFechamentoCartaoBandeira.
            IdCadatroBanco = Linha(1)
            IdCadastroAdministradora = Linha(2)

            ' For example, DsChave "1;7;12" calls _obter("1", "7", "12"), with 7 as the banco and
            ' 12 as the administradora.
            ParametroRecebimentoTEFLocalBO = ParametroRecebimentoTEFServidorBP._obter(IdEmpresa, IdCadatroBanco, IdCadastroAdministradora)

            If ParametroRecebimentoTEFLocalBO IsNot Nothing Then
                ParametroRecebimentoTEFLocalBO.IcSincronizando = True
                ParametroRecebimentoTEFLocalBO.DefinirBDados(LocalBDados)
                ' The save happens only when the server returned a record, and it goes to
                ' LocalBDados with IcSincronizando set.
                ParametroRecebimentoTEFLocalBO._salvar()
            End If

            ' Deleted only after the save, so a failed save leaves the entry for another attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is also returned when no record came back, after the entry has been deleted.
            Return True
        Catch ex As Exception
            ' The message names ParametroRecebimentoTEF, so this failure can be told apart from
            ' those of the other receivers.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroRecebimentoTEF", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' As in every receiver here, only the two connection messages make the exception
                ' leave this method.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroSpedPisCofins"
    ''' <summary>
    ''' Same flow for ParametroSpedPisCofins; the key is its own id alone.
    ''' </summary>
    Private Function _receberParametroSpedPisCofins(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdParametroPisCofins As String
        Dim Linha() As String
        Dim ParametroSpedPisCofinsLocalBO As ParametroSpedPisCofinsBO = Nothing
        Try
            Dim ParametroSpedPisCofinsServidorBP As New ParametroSpedPisCofinsBP(ServidorBDados, usuarioVO)
            Dim ParametroSpedPisCofinsLocalBP As New ParametroSpedPisCofinsBP(LocalBDados, usuarioVO)
            ParametroSpedPisCofinsLocalBO = New ParametroSpedPisCofinsBO(LocalBDados)

            ' For example, DsChave "9" gives "9" as the single key. Further parts would be
            ' ignored, since only Linha(0) is read.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            ' The key is a single id with no company part.
            IdParametroPisCofins = Linha(0)

            ' One argument is passed, as in the other single-id receivers, and no company value is
            ' used.
            ParametroSpedPisCofinsLocalBO = ParametroSpedPisCofinsServidorBP._obter(IdParametroPisCofins)

            If ParametroSpedPisCofinsLocalBO IsNot Nothing Then
                ParametroSpedPisCofinsLocalBO.IcSincronizando = True
                ParametroSpedPisCofinsLocalBO.DefinirBDados(LocalBDados)
                ' This save runs only for a non-Nothing result. Its exception goes to the Catch,
                ' before the entry is deleted.
                ParametroSpedPisCofinsLocalBO._salvar()
            End If

            ' A missing server record still reaches this line, so its entry is removed without any
            ' local change.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' The same True covers both a saved record and an entry that was only removed.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroSpedPisCofins", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' The exception propagates only when one of the two connection messages appears in
                ' ex.Message.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroSpedPisCofinsCfop"
    ''' <summary>
    ''' Same flow for ParametroSpedPisCofinsCfop; the key is company;cfop id.
    ''' </summary>
    Private Function _receberParametroSpedPisCofinsCfop(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim IdParametroCfop As String
        Dim Linha() As String
        Dim ParametroSpedPisCofinsCfopLocalBO As ParametroSpedPisCofinsCfopBO = Nothing
        Try
            Dim ParametroSpedPisCofinsCfopServidorBP As New ParametroSpedPisCofinsCfopBP(ServidorBDados, usuarioVO)
            Dim ParametroSpedPisCofinsCfopLocalBP As New ParametroSpedPisCofinsCfopBP(LocalBDados, usuarioVO)
            ParametroSpedPisCofinsCfopLocalBO = New ParametroSpedPisCofinsCfopBO(LocalBDados)

            ' For example, DsChave "2;40" gives IdEmpresa "2" and IdParametroCfop "40". A
            ' single-part key throws on Linha(1) and keeps the entry.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            IdParametroCfop = Linha(1)

            ' The company and the id are passed in DsChave order to the server BP.
            ParametroSpedPisCofinsCfopLocalBO = ParametroSpedPisCofinsCfopServidorBP._obter(IdEmpresa, IdParametroCfop)

            If ParametroSpedPisCofinsCfopLocalBO IsNot Nothing Then
                ParametroSpedPisCofinsCfopLocalBO.IcSincronizando = True
                ParametroSpedPisCofinsCfopLocalBO.DefinirBDados(LocalBDados)
                ' The object returned from the server is the one saved locally, after the flag and
                ' the local binding are set.
                ParametroSpedPisCofinsCfopLocalBO._salvar()
            End If

            ' Deletion follows the save, so a failed save leaves the entry on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is returned once the entry has been deleted, whether or not a record was saved.
            Return True
        Catch ex As Exception
            ' The progress text names ParametroSpedPisCofinsCfop, so the failure is attributed to
            ' this table.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroSpedPisCofinsCfop", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' A lost connection propagates to the caller. Anything else returns False below.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroTerminalTEF"
    ''' <summary>
    ''' Same flow for ParametroTerminalTEF; the key is its own id alone.
    ''' </summary>
    Private Function _receberParametroTerminalTEF(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdParametroTerminalTef As String
        Dim Linha() As String
        Dim ParametroTerminalTEFLocalBO As ParametroTerminalTEFBO = Nothing
        Try
            Dim ParametroTerminalTEFServidorBP As New ParametroTerminalTEFBP(ServidorBDados, usuarioVO)
            Dim ParametroTerminalTEFLocalBP As New ParametroTerminalTEFBP(LocalBDados, usuarioVO)
            ParametroTerminalTEFLocalBO = New ParametroTerminalTEFBO(LocalBDados)

            ' For example, DsChave "5" gives IdParametroTerminalTef "5". A key with more parts
            ' still uses only the first.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            ' The key is a single id with no company part.
            IdParametroTerminalTef = Linha(0)

            ' The server lookup takes only this id, with no company value.
            ParametroTerminalTEFLocalBO = ParametroTerminalTEFServidorBP._obter(IdParametroTerminalTef)

            If ParametroTerminalTEFLocalBO IsNot Nothing Then
                ParametroTerminalTEFLocalBO.IcSincronizando = True
                ParametroTerminalTEFLocalBO.DefinirBDados(LocalBDados)
                ' This save is reached only when _obter returned an object. It writes with the
                ' flag on and through LocalBDados.
                ParametroTerminalTEFLocalBO._salvar()
            End If

            ' A Nothing result from the server also ends here, so its entry is removed without a
            ' local write.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True means the entry was removed, whether or not a record was written.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroTerminalTEF", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' The exception propagates only for the two connection messages. Other failures
                ' keep the entry and return False.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParcelaFechamentoCartaoBandeira"
    ''' <summary>
    ''' Same flow for ParcelaFechamentoCartaoBandeira; the key is
    ''' company;administradora;banco;fechamento, four parts.
    ''' </summary>
    Private Function _receberParcelaFechamentoCartaoBandeira(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim IdCadastroAdministradora As String
        Dim IdCadastroBanco As String
        Dim IdFechamentoCartao As String
        Dim Linha() As String
        Dim ParcelaFechamentoCartaoBandeiraLocalBO As ParcelaFechamentoCartaoBandeiraBO = Nothing
        Try
            Dim ParcelaFechamentoCartaoBandeiraServidorBP As New ParcelaFechamentoCartaoBandeiraBP(ServidorBDados, usuarioVO)
            Dim ParcelaFechamentoCartaoBandeiraLocalBP As New ParcelaFechamentoCartaoBandeiraBP(LocalBDados, usuarioVO)
            ParcelaFechamentoCartaoBandeiraLocalBO = New ParcelaFechamentoCartaoBandeiraBO(LocalBDados)

            ' For example, DsChave "1;4;9;30" gives empresa 1, administradora 4, banco 9 and
            ' fechamento 30. With fewer than four parts, the first missing index throws and the
            ' entry stays.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            ' In this key the administradora comes before the banco, the reverse of
            ' ParametroRecebimentoTEF. Parts are read strictly by position.
            IdCadastroAdministradora = Linha(1)
            IdCadastroBanco = Linha(2)
            IdFechamentoCartao = Linha(3)

            ' The four parts go to _obter in DsChave order. Passing them in another order would
            ' change which record is looked up.
            ParcelaFechamentoCartaoBandeiraLocalBO = ParcelaFechamentoCartaoBandeiraServidorBP._obter(IdEmpresa, _
                                                                                                   IdCadastroAdministradora, _
                                                                                                   IdCadastroBanco, _
                                                                                                   IdFechamentoCartao)

            If ParcelaFechamentoCartaoBandeiraLocalBO IsNot Nothing Then
                ParcelaFechamentoCartaoBandeiraLocalBO.IcSincronizando = True
                ParcelaFechamentoCartaoBandeiraLocalBO.DefinirBDados(LocalBDados)
                ' This save is reached only with a record from the server, already flagged and
                ' bound to LocalBDados.
                ParcelaFechamentoCartaoBandeiraLocalBO._salvar()
            End If

            ' Deleted only after the save, so a failed save leaves the entry for another attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is returned after the deletion, including when the server had no matching
            ' record.
            Return True
        Catch ex As Exception
            ' The Errado state comes with the caller's counts, which are left unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParcelaFechamentoCartaoBandeira", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' Only a lost connection makes the exception leave this method.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "PercursoMDFe"
    ''' <summary>
    ''' Same flow for PercursoMDFe; the key is company;mdfe;percurso, three parts.
    ''' </summary>
    Private Function _receberPercursoMDFe(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdEmpresa As String
        Dim IdMdfe As String
        Dim IdPercurso As String
        Dim Linha() As String
        Dim PercursoMDFeLocalBO As PercursoMDFeBO = Nothing
        Try
            Dim PercursoMDFeServidorBP As New PercursoMDFeBP(ServidorBDados, usuarioVO)
            Dim PercursoMDFeLocalBP As New PercursoMDFeBP(LocalBDados, usuarioVO)
            PercursoMDFeLocalBO = New PercursoMDFeBO(LocalBDados)

            ' For example, DsChave "1;20;2" gives IdEmpresa "1", IdMdfe "20" and IdPercurso "2". A
            ' two-part key throws on Linha(2).
            Linha = Split(SincronizacaoBO.DsChave, ";")

            IdEmpresa = Linha(0)
            IdMdfe = Linha(1)
            IdPercurso = Linha(2)

            ' The three parts are passed in DsChave order, with the company first.
            PercursoMDFeLocalBO = PercursoMDFeServidorBP._obter(IdEmpresa, IdMdfe, IdPercurso)

            If PercursoMDFeLocalBO IsNot Nothing Then
                PercursoMDFeLocalBO.IcSincronizando = True
                PercursoMDFeLocalBO.DefinirBDados(LocalBDados)
                ' The save goes to LocalBDados with IcSincronizando on. An exception skips the
                ' deletion below.
                PercursoMDFeLocalBO._salvar()
            End If

            ' A Nothing result from the server still reaches this line and removes the entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True covers both a saved record and an entry that was only removed.
            Return True
        Catch ex As Exception
            ' The progress text names PercursoMDFe, so the failure is attributed to this table.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PercursoMDFe", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' As in every receiver here, only the two connection messages cause the exception
                ' to propagate.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "PerdaComunicacaoBico"
    ''' <summary>
    ''' Same flow for PerdaComunicacaoBico; the key is contador;bico;perda, three parts.
    ''' </summary>
    Private Function _receberPerdaComunicacaoBico(ByVal SincronizacaoBO As SincronizacaoBO, _
                                          ByVal QtTotalDeRegistro As Integer, _
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdContador As String
        Dim IdBico As String
        Dim IdPerdaComunicacaoBico As String
        Dim Linha() As String
        Dim PerdaComunicacaoBicoLocalBO As PerdaComunicacaoBicoBO = Nothing
        Try
            Dim PerdaComunicacaoBicoServidorBP As New PerdaComunicacaoBicoBP(ServidorBDados, usuarioVO)
            Dim PerdaComunicacaoBicoLocalBP As New PerdaComunicacaoBicoBP(LocalBDados, usuarioVO)
            PerdaComunicacaoBicoLocalBO = New PerdaComunicacaoBicoBO(LocalBDados)

            ' For example, DsChave "3;8;15" gives contador "3", bico "8" and perda "15". Fewer
            ' than three parts throws before any read.
            Linha = Split(SincronizacaoBO.DsChave, ";")

            ' This key has no company part; the first field is the contador.
            IdContador = Linha(0)
            IdBico = Linha(1)
            IdPerdaComunicacaoBico = Linha(2)

            ' The three parts, none of them a company, go to _obter in DsChave order.
            PerdaComunicacaoBicoLocalBO = PerdaComunicacaoBicoServidorBP._obter(IdContador, IdBico, IdPerdaComunicacaoBico)

            If PerdaComunicacaoBicoLocalBO IsNot Nothing Then
                PerdaComunicacaoBicoLocalBO.IcSincronizando = True
                PerdaComunicacaoBicoLocalBO.DefinirBDados(LocalBDados)
                ' This save is reached only when the server returned a record. It runs with the
                ' flag on and through LocalBDados.
                PerdaComunicacaoBicoLocalBO._salvar()
            End If

            ' The deletion comes after the save, so an exception from _salvar keeps the entry for
            ' another attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' True is also returned when the server had nothing for this key and no local write
            ' happened.
            Return True
        Catch ex As Exception
            ' The message names PerdaComunicacaoBico, so this failure can be told apart in the
            ' progress report.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PerdaComunicacaoBico", ex.Message, AndamentoProcessamento.Errado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' The exception propagates to the caller only for the two connection messages.
                Throw ex
            Else
                ' Any other error ends here as False, and the change entry stays on the server.
                Return False
            End If
        End Try
    End Function
#End Region


#End Region

End Class
