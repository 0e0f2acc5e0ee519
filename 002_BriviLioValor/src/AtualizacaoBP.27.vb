' Copies single records from the server database into the local database, with one method per
' table, each driven by a synchronization entry whose DsChave holds the record's key fields joined
' by semicolons. Every method splits that key and asks a BP bound to ServidorBDados for the
' object. A found object is rebound to LocalBDados and saved there with IcSincronizando set; then
' the synchronization entry is deleted on the server and True is returned. Any exception is
' reported through the Andamento event and LogErrosEmTxt and yields False, leaving the entry in
' place, except that two connection-loss messages are rethrown to the caller.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

#Region " Eventos "
#End Region

#Region "REGISTRO ICMS"
    ''' <summary>
    ''' The key must hold eight fields in this order: IdLancamentoNotaFiscal,
    ''' CdRegistroDeEntradaICMS, CdIcms, CdOperacaoICMS, CDCFOP, CDCFOPIntra, IdProduto, VLAliquota.
    ''' QtTotalDeRegistro and QtRegistroProcessado are not used for the copy itself; they are only
    ''' passed on to the error event as progress figures.
    ''' </summary>
    Private Function _receberRegistroDeEntradaICMS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO = Nothing
        Try
            Dim oRegistroDeEntradaICMSBPServidor As New RegistroDeEntradaICMSBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegistroDeEntradaICMSBPLocal As New RegistroDeEntradaICMSBP(Me.LocalBDados, Me.usuarioVO)
            oRegistroDeEntradaICMSBO = New RegistroDeEntradaICMSBO(Me.LocalBDados)
            ' Split keeps empty segments and ignores surplus ones, so "5;;7;..." yields an empty
            ' string at index 1. A key with fewer than eight segments makes the indexing below
            ' throw IndexOutOfRangeException, which the Catch turns into False without deleting
            ' the entry.
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdLancamentoNotaFiscal As String = strValores(0)
            Dim pCdRegistroDeEntradaICMS As String = strValores(1)
            Dim pCdIcms As String = strValores(2)
            Dim pCdOperacaoICMS As String = strValores(3)
            Dim pCDCFOP As String = strValores(4)
            Dim pCDCFOPIntra As String = strValores(5)
            Dim pIdProduto As String = strValores(6)
            Dim pVLAliquota As String = strValores(7)
            ' Every key part reaches _obter as the raw string taken from DsChave, in the same
            ' order as it was split.
            oRegistroDeEntradaICMSBO = oRegistroDeEntradaICMSBPServidor._obter(pIdLancamentoNotaFiscal, pCdRegistroDeEntradaICMS, pCdIcms, pCdOperacaoICMS, pCDCFOP, pCDCFOPIntra, pIdProduto, pVLAliquota)
            ' A Nothing result is not treated as an error. The local save is skipped, but the
            ' entry is still deleted and True is returned.
            If Not oRegistroDeEntradaICMSBO Is Nothing Then
                ' The flag is set before DefinirBDados and _salvar so that the save runs with the
                ' object marked as being written by synchronization.
                oRegistroDeEntradaICMSBO.IcSincronizando = True
                ' The object was read through the server connection. Rebinding it to LocalBDados
                ' is what makes _salvar write to the local database instead of back to the server.
                oRegistroDeEntradaICMSBO.DefinirBDados(Me.LocalBDados)
                oRegistroDeEntradaICMSBO._salvar()
            End If
            ' The delete comes after the save, so an exception from _salvar skips this line and
            ' the entry stays on the server for a later attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The counters are echoed unchanged, and the text names the table, so a listener can
            ' tell which entity and position failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegistroDeEntradaICMS", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Matching is done on the message text, so only these two exact wordings escape to the
            ' caller: a closed connection, and a connection forcibly cancelled by the remote host.
            ' Any other failure is absorbed as a per-record False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' False tells the caller this entry was not applied. Its synchronization row was not
            ' deleted.
            Return False
        End Try
    End Function
#End Region
#Region "SaidasProdutosICMS"
    ''' <summary>
    ''' This follows the same flow as the entry-register method, but the fourth of the eight key
    ''' fields is DtSaidaICMS instead of an operation code. The order is IdLancamentoNotaFiscal,
    ''' CdRegistroDeSaidaICMS, CdIcms, DtSaidaICMS, CDCFOP, CDCFOPIntra, IdProduto, VLAliquota.
    ''' </summary>
    Private Function _receberRegistroDeSaidaICMS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO = Nothing
        Try
            Dim oRegistroDeSaidaICMSBPServidor As New RegistroDeSaidaICMSBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegistroDeSaidaICMSBPLocal As New RegistroDeSaidaICMSBP(Me.LocalBDados, Me.usuarioVO)
            oRegistroDeSaidaICMSBO = New RegistroDeSaidaICMSBO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdLancamentoNotaFiscal As String = strValores(0)
            Dim pCdRegistroDeSaidaICMS As String = strValores(1)
            Dim pCdIcms As String = strValores(2)
            ' The date is handed to _obter as the unparsed text from the key, not converted here.
            Dim pDtSaidaICMS As String = strValores(3)
            Dim pCDCFOP As String = strValores(4)
            Dim pCDCFOPIntra As String = strValores(5)
            Dim pIdProduto As String = strValores(6)
            Dim pVLAliquota As String = strValores(7)
            ' The server lookup uses all eight parts, so an entry whose key differs in any part
            ' from the stored row finds nothing, and the entry is simply deleted.
            oRegistroDeSaidaICMSBO = oRegistroDeSaidaICMSBPServidor._obter(pIdLancamentoNotaFiscal, pCdRegistroDeSaidaICMS, pCdIcms, pDtSaidaICMS, pCDCFOP, pCDCFOPIntra, pIdProduto, pVLAliquota)
            If Not oRegistroDeSaidaICMSBO Is Nothing Then
                oRegistroDeSaidaICMSBO.IcSincronizando = True
                oRegistroDeSaidaICMSBO.DefinirBDados(Me.LocalBDados)
                ' This write lands in LocalBDados because of the DefinirBDados call just above.
                oRegistroDeSaidaICMSBO._salvar()
            End If
            ' The entry is removed whether or not a server object was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegistroDeSaidaICMS", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only these two connection messages propagate. Everything else becomes False below.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "REGISTRO E2"
    ''' <summary>
    ''' The key has two fields: for example, DsChave "12;4" gives pCdTotalizacao "12" and
    ''' pCdOrganizador "4". Any text after a second semicolon is ignored.
    ''' </summary>
    Private Function _receberRegistroE2(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegistroE2BO As RegistroE2BO = Nothing
        Try
            Dim oRegistroE2BPServidor As New RegistroE2BP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegistroE2BPLocal As New RegistroE2BP(Me.LocalBDados, Me.usuarioVO)
            oRegistroE2BO = New RegistroE2BO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pCdTotalizacao As String = strValores(0)
            Dim pCdOrganizador As String = strValores(1)
            ' The lookup is keyed by both parts in that order; swapping them in DsChave would
            ' query a different record.
            oRegistroE2BO = oRegistroE2BPServidor._obter(pCdTotalizacao, pCdOrganizador)
            If Not oRegistroE2BO Is Nothing Then
                oRegistroE2BO.IcSincronizando = True
                oRegistroE2BO.DefinirBDados(Me.LocalBDados)
                ' The save only runs for a found object, after the flag and the local connection
                ' are applied.
                oRegistroE2BO._salvar()
            End If
            ' The entry is deleted after a successful save or after an empty lookup. An exception
            ' in either skips the delete.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegistroE2", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A rethrown connection error stops this method without a return value, so the caller
            ' decides how to handle the broken connection.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "REGISTRO E3"
    ''' <summary>
    ''' The key has two fields, CdTotalizadores then CdRegistroE3. For example, "3;15" looks up
    ''' totalizer "3", register "15".
    ''' </summary>
    Private Function _receberRegistroE3(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegistroE3BO As RegistroE3BO = Nothing
        Try
            Dim oRegistroE3BPServidor As New RegistroE3BP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegistroE3BPLocal As New RegistroE3BP(Me.LocalBDados, Me.usuarioVO)
            oRegistroE3BO = New RegistroE3BO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pCdTotalizadores As String = strValores(0)
            Dim pCdRegistroE3 As String = strValores(1)
            ' If the server has no such pair, the result is Nothing and nothing is written
            ' locally.
            oRegistroE3BO = oRegistroE3BPServidor._obter(pCdTotalizadores, pCdRegistroE3)
            If Not oRegistroE3BO Is Nothing Then
                oRegistroE3BO.IcSincronizando = True
                oRegistroE3BO.DefinirBDados(Me.LocalBDados)
                oRegistroE3BO._salvar()
            End If
            ' Deleting here marks the entry as consumed even when no object was copied.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegistroE3", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' This is the same connection-loss test as in the other receivers, so the same two
            ' messages are the only ones rethrown.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "RegistroLoteArquivoCNAB240"
    ''' <summary>
    ''' The key has four fields: IdLancamentoBancoRemessa, IdLancamentoBanco, CdRegistroCNAB,
    ''' CdSegmentoRegistroLoteArquivoCNAB240. For example, "100;200;3;A" puts "A" in the segment
    ''' field.
    ''' </summary>
    Private Function _receberRegistroLoteArquivoCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO = Nothing
        Try
            Dim oRegistroLoteArquivoCNAB240BPServidor As New RegistroLoteArquivoCNAB240BP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegistroLoteArquivoCNAB240BPLocal As New RegistroLoteArquivoCNAB240BP(Me.LocalBDados, Me.usuarioVO)
            oRegistroLoteArquivoCNAB240BO = New RegistroLoteArquivoCNAB240BO(Me.LocalBDados)
            ' With only three segments, reading strValores(3) throws, the error is reported and
            ' False is returned with the entry kept.
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdLancamentoBancoRemessa As String = strValores(0)
            Dim pIdLancamentoBanco As String = strValores(1)
            Dim pCdRegistroCNAB As String = strValores(2)
            Dim pCdSegmentoRegistroLoteArquivoCNAB240 As String = strValores(3)
            ' All four parts are needed to find the batch-file record on the server.
            oRegistroLoteArquivoCNAB240BO = oRegistroLoteArquivoCNAB240BPServidor._obter(pIdLancamentoBancoRemessa, pIdLancamentoBanco, pCdRegistroCNAB, pCdSegmentoRegistroLoteArquivoCNAB240)
            If Not oRegistroLoteArquivoCNAB240BO Is Nothing Then
                oRegistroLoteArquivoCNAB240BO.IcSincronizando = True
                oRegistroLoteArquivoCNAB240BO.DefinirBDados(Me.LocalBDados)
                oRegistroLoteArquivoCNAB240BO._salvar()
            End If
            ' This runs only after the optional local save completed without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegistroLoteArquivoCNAB240", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection loss is rethrown rather than reported as False, so the caller is not left
            ' counting a dead connection as a per-record failure.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "RegraProgramaFidelidade"
    ''' <summary>
    ''' The key has two fields, IdProgramaFidelidade then CdRegraProgramaFidelidade. For example,
    ''' "7;2" means program "7", rule "2".
    ''' </summary>
    Private Function _receberRegraProgramaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO = Nothing
        Try
            Dim oRegraProgramaFidelidadeBPServidor As New RegraProgramaFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegraProgramaFidelidadeBPLocal As New RegraProgramaFidelidadeBP(Me.LocalBDados, Me.usuarioVO)
            oRegraProgramaFidelidadeBO = New RegraProgramaFidelidadeBO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdProgramaFidelidade As String = strValores(0)
            Dim pCdRegraProgramaFidelidade As String = strValores(1)
            ' The rule is read from the server database; a missing rule leaves the local database
            ' untouched.
            oRegraProgramaFidelidadeBO = oRegraProgramaFidelidadeBPServidor._obter(pIdProgramaFidelidade, pCdRegraProgramaFidelidade)
            If Not oRegraProgramaFidelidadeBO Is Nothing Then
                oRegraProgramaFidelidadeBO.IcSincronizando = True
                oRegraProgramaFidelidadeBO.DefinirBDados(Me.LocalBDados)
                oRegraProgramaFidelidadeBO._salvar()
            End If
            ' The entry is deleted whether the rule was copied or absent.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegraProgramaFidelidade", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two listed connection messages escape; any other exception returns False
            ' below.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "RegraProgramaFidelidadeProduto"
    ''' <summary>
    ''' The key has three fields: program, rule and product. For example, "7;2;1500" gives
    ''' pIdPrograma "7", pCdRegra "2", pIdProduto "1500".
    ''' </summary>
    Private Function _receberRegraProgramaFidelidadeProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO = Nothing
        Try
            Dim oRegraProgramaFidelidadeProdutoBPServidor As New RegraProgramaFidelidadeProdutoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRegraProgramaFidelidadeProdutoBPLocal As New RegraProgramaFidelidadeProdutoBP(Me.LocalBDados, Me.usuarioVO)
            oRegraProgramaFidelidadeProdutoBO = New RegraProgramaFidelidadeProdutoBO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdPrograma As String = strValores(0)
            Dim pCdRegra As String = strValores(1)
            Dim pIdProduto As String = strValores(2)
            ' The three parts are passed in split order, so their positions in DsChave must match
            ' this order.
            oRegraProgramaFidelidadeProdutoBO = oRegraProgramaFidelidadeProdutoBPServidor._obter(pIdPrograma, pCdRegra, pIdProduto)
            If Not oRegraProgramaFidelidadeProdutoBO Is Nothing Then
                oRegraProgramaFidelidadeProdutoBO.IcSincronizando = True
                oRegraProgramaFidelidadeProdutoBO.DefinirBDados(Me.LocalBDados)
                ' The local save happens only for a found object, with the synchronization flag
                ' set and the local connection applied above.
                oRegraProgramaFidelidadeProdutoBO._salvar()
            End If
            ' The entry is removed only after that save succeeds or nothing was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RegraProgramaFidelidadeProduto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Every other exception message leads to the False return below, with the entry left
            ' in place.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "Relatorio"
    ''' <summary>
    ''' The key has two fields, IdRelatorio then IdSistema. For example, "40;1" requests report "40"
    ''' of system "1".
    ''' </summary>
    Private Function _receberRelatorio(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRelatorioBO As RelatorioBO = Nothing
        Try
            Dim oRelatorioBPServidor As New RelatorioBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRelatorioBPLocal As New RelatorioBP(Me.LocalBDados, Me.usuarioVO)
            oRelatorioBO = New RelatorioBO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdRelatorio As String = strValores(0)
            Dim pIdSistema As String = strValores(1)
            ' The report object is fetched from the server and, if present, rebound and saved
            ' locally below.
            oRelatorioBO = oRelatorioBPServidor._obter(pIdRelatorio, pIdSistema)
            If Not oRelatorioBO Is Nothing Then
                oRelatorioBO.IcSincronizando = True
                oRelatorioBO.DefinirBDados(Me.LocalBDados)
                oRelatorioBO._salvar()
            End If
            ' After this delete, the server no longer holds this entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Relatorio", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Matching is done on exact message substrings. An otherwise identical connection
            ' failure worded differently is returned as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "RelatorioFavorito"
    ''' <summary>
    ''' The key has three fields: IdUsuario, IdSistema, IdRelatorioFavorito. For example, "9;1;33"
    ''' selects favourite "33" of user "9" in system "1".
    ''' </summary>
    Private Function _receberRelatorioFavorito(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oRelatorioFavoritoBO As RelatorioFavoritoBO = Nothing
        Try
            Dim oRelatorioFavoritoBPServidor As New RelatorioFavoritoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oRelatorioFavoritoBPLocal As New RelatorioFavoritoBP(Me.LocalBDados, Me.usuarioVO)
            oRelatorioFavoritoBO = New RelatorioFavoritoBO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdUsuario As String = strValores(0)
            Dim pIdSistema As String = strValores(1)
            Dim pIdRelatorioFavorito As String = strValores(2)
            ' A favourite missing on the server produces Nothing, and the local copy step is
            ' skipped.
            oRelatorioFavoritoBO = oRelatorioFavoritoBPServidor._obter(pIdUsuario, pIdSistema, pIdRelatorioFavorito)
            If Not oRelatorioFavoritoBO Is Nothing Then
                oRelatorioFavoritoBO.IcSincronizando = True
                oRelatorioFavoritoBO.DefinirBDados(Me.LocalBDados)
                oRelatorioFavoritoBO._salvar()
            End If
            ' The entry is consumed here regardless of whether a favourite was copied.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RelatorioFavorito", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only connection loss propagates; any other failure ends as False after being
            ' reported and logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
#End Region
#Region "ResgateDeCheque"
    ''' <summary>
    ''' The key has two fields, IdBanco then IdResgateCheque. For example, "341;88" gives bank
    ''' "341", redemption "88".
    ''' </summary>
    Private Function _receberResgateDeCheque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oResgateDeChequeBO As ResgateDeChequeBO = Nothing
        Try
            Dim oResgateDeChequeBPServidor As New ResgateDeChequeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oResgateDeChequeBPLocal As New ResgateDeChequeBP(Me.LocalBDados, Me.usuarioVO)
            oResgateDeChequeBO = New ResgateDeChequeBO(Me.LocalBDados)
            Dim strValores As String() = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim pIdBanco As String = strValores(0)
            Dim pIdResgateCheque As String = strValores(1)
            ' The redemption is read from the server using both key parts in that order.
            oResgateDeChequeBO = oResgateDeChequeBPServidor._obter(pIdBanco, pIdResgateCheque)
            If Not oResgateDeChequeBO Is Nothing Then
                oResgateDeChequeBO.IcSincronizando = True
                oResgateDeChequeBO.DefinirBDados(Me.LocalBDados)
                oResgateDeChequeBO._salvar()
            End If
            ' The entry is deleted only after a successful save or when nothing was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ResgateDeCheque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' The rethrow leaves the method before any return value, so the entry also stays
                ' on the server in this case.
                Throw ex
            End If
            ' False signals that this entry was not applied. Its row remains for a later pass.
            Return False
        End Try
    End Function
#End Region
End Class
