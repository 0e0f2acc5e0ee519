' Applies pending deletions from a synchronization queue to the local database, with one method
' per table. Each method reads the record's key from the semicolon-separated DsChave of a
' SincronizacaoBO and loads the matching record through that table's BP. If the record is found,
' the method binds it to LocalBDados, reloads it, sets IcSincronizando and deletes it. Only after
' that does it call _excluirSincronizacaoServidor to drop the queue entry by IdSincronizacao. Any
' exception stops this sequence, is reported through the Andamento event and the text log, and
' makes the method return False instead of throwing.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

#Region "Exclusão"

    ''' <summary>
    ''' Deletes one local SangriaNaoRegistrada row named by the queue entry and then clears that
    ''' entry. QtTotalDeRegistro and QtRegistroProcessado are used only in the progress event raised
    ''' on failure.
    ''' </summary>
    Private Function _excluirSangriaNaoRegistradaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim SangriaNaoRegistradaBP As New SangriaNaoRegistradaBP(LocalBDados, usuarioVO)
            Dim SangriaNaoRegistradaBO As New SangriaNaoRegistradaBO(LocalBDados)

            ' DsChave must hold at least two parts, with the position first: "7;42" gives
            ' IdPosicao "7" and IdSangriaNaoRegistrada "42". A key with fewer parts throws
            ' IndexOutOfRangeException, which lands in the Catch, so the queue entry is not
            ' removed. Extra parts are ignored.
            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IdPosicao As String = IdentificadorCriacao(0)
            Dim IdSangriaNaoRegistrada As String = IdentificadorCriacao(1)

            ' The instance built above is replaced by whatever _obter returns, which can be
            ' Nothing when no local row matches the key.
            SangriaNaoRegistradaBO = SangriaNaoRegistradaBP._obter(IdPosicao, IdSangriaNaoRegistrada)

            ' A missing row is not treated as an error. The method still clears the queue entry
            ' and returns True, so repeating a deletion that already happened locally succeeds.
            If SangriaNaoRegistradaBO IsNot Nothing Then
                With SangriaNaoRegistradaBO
                    ' The returned object is bound to LocalBDados before _consultar reloads it, so
                    ' both the read and the delete run against the local database.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    ' The flag is set after the reload and before _excluir, so it is on when the
                    ' delete runs.
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Reached only when the local lookup and delete finished without an exception; if
            ' _excluir throws, the queue entry on the server stays in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Reports the failure with the caller's counts and a label naming the table, then logs
            ' the full exception. The exception is not rethrown, so the caller sees only the False
            ' result.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela SangriaNaoRegistrada", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as the method above, for the Sangria table, keyed by position and sangria id.
    ''' </summary>
    Private Function _excluirSangriaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim SangriaBP As New SangriaBP(LocalBDados, usuarioVO)
            Dim SangriaBO As New SangriaBO(LocalBDados)

            ' A DsChave of Nothing throws NullReferenceException here, and the Catch turns it into
            ' a False result with the entry kept.
            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            ' "3;15" yields IDPosicao "3" and IDSangria "15".
            Dim IDPosicao As String = IdentificadorCriacao(0)
            Dim IDSangria As String = IdentificadorCriacao(1)

            SangriaBO = SangriaBP._obter(IDPosicao, IDSangria)

            If SangriaBO IsNot Nothing Then
                With SangriaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The queue entry is cleared whether or not a local Sangria row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Sangria", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a daily balance row identified by company, store and balance date.
    ''' </summary>
    Private Function _excluirSaldoDiarioContaGerencialLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim SaldoDiarioContaGerencialBP As New SaldoDiarioContaGerencialBP(LocalBDados, usuarioVO)
            Dim SaldoDiarioContaGerencialBO As New SaldoDiarioContaGerencialBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDEmpresa As String = IdentificadorCriacao(0)
            Dim IDLoja As String = IdentificadorCriacao(1)
            ' DtSaldo stays the exact text found in the key, and no date parsing happens here. The
            ' third segment must therefore be in whatever form SaldoDiarioContaGerencialBP._obter
            ' accepts, and a two-part key throws at this index.
            Dim DtSaldo As String = IdentificadorCriacao(2)

            SaldoDiarioContaGerencialBO = SaldoDiarioContaGerencialBP._obter(IDEmpresa, IDLoja, DtSaldo)

            If SaldoDiarioContaGerencialBO IsNot Nothing Then
                With SaldoDiarioContaGerencialBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    ' Set between reload and delete, as in every method of this region.
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Runs after the balance row is gone, or immediately when none was found for that
            ' company, store and date.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela SaldoDiarioContaGerencial", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ResumoEletronicoCartaoEDI row identified by position and record id.
    ''' </summary>
    Private Function _excluirResumoEletronicoCartaoEDILocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ResumoEletronicoCartaoEDIBP As New ResumoEletronicoCartaoEDIBP(LocalBDados, usuarioVO)
            Dim ResumoEletronicoCartaoEDIBO As New ResumoEletronicoCartaoEDIBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            ' "1;800" gives IDPosicao "1" and IDResumoEletronicoCartaoEDI "800"; the segment order
            ' must match the order _obter takes its arguments.
            Dim IDPosicao As String = IdentificadorCriacao(0)
            Dim IDResumoEletronicoCartaoEDI As String = IdentificadorCriacao(1)

            ResumoEletronicoCartaoEDIBO = ResumoEletronicoCartaoEDIBP._obter(IDPosicao, IDResumoEletronicoCartaoEDI)

            If ResumoEletronicoCartaoEDIBO IsNot Nothing Then
                With ResumoEletronicoCartaoEDIBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Clears the queue entry only after the EDI summary has been handled locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The table label in the progress event lets the failed entry be matched to this
            ' table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ResumoEletronicoCartaoEDI", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a sales restriction identified by company, store and restriction id.
    ''' </summary>
    Private Function _excluirRestricaoDeVendaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim RestricaoDeVendaBP As New RestricaoDeVendaBP(LocalBDados, usuarioVO)
            Dim RestricaoDeVendaBO As New RestricaoDeVendaBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDEmpresa As String = IdentificadorCriacao(0)
            Dim IDLoja As String = IdentificadorCriacao(1)
            ' "1;4;30" gives company "1", store "4" and restriction "30". A key missing the third
            ' part fails here, before any lookup.
            Dim IDRestricaoDeVenda As String = IdentificadorCriacao(2)

            RestricaoDeVendaBO = RestricaoDeVendaBP._obter(IDEmpresa, IDLoja, IDRestricaoDeVenda)

            If RestricaoDeVendaBO IsNot Nothing Then
                With RestricaoDeVendaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' A restriction already absent locally still has its queue entry removed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RestricaoDeVenda", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RespBico row identified by the longest key in this region: position, store,
    ''' operator and movement date.
    ''' </summary>
    Private Function _excluirRespBicoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim RespBicoBP As New RespBicoBP(LocalBDados, usuarioVO)
            Dim RespBicoBO As New RespBicoBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDPosicao As String = IdentificadorCriacao(0)
            Dim IDLoja As String = IdentificadorCriacao(1)
            Dim IDOperador As String = IdentificadorCriacao(2)
            ' All four segments are required. A three-part key throws at index 3, which keeps the
            ' queue entry and returns False. DtMovimentacao is passed on as text without
            ' conversion.
            Dim DtMovimentacao As String = IdentificadorCriacao(3)

            ' The four values go to _obter in the same order they appear in DsChave.
            RespBicoBO = RespBicoBP._obter(IDPosicao, IDLoja, IDOperador, DtMovimentacao)

            If RespBicoBO IsNot Nothing Then
                With RespBicoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Runs only after all four key parts were read and the delete, if any, succeeded.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RespBico", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a loyalty program redemption identified by a single id.
    ''' </summary>
    Private Function _excluirResgateProgramaFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ResgateProgramaFidelidadeBP As New ResgateProgramaFidelidadeBP(LocalBDados, usuarioVO)
            Dim ResgateProgramaFidelidadeBO As New ResgateProgramaFidelidadeBO(LocalBDados)

            ' A key with no semicolon still works, because Split returns the whole string as
            ' element 0; any further segments are ignored.
            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            ' Only the first segment is used, so "55" and "55;9" both look up redemption "55".
            Dim IDResgate As String = IdentificadorCriacao(0)

            ResgateProgramaFidelidadeBO = ResgateProgramaFidelidadeBP._obter(IDResgate)

            If ResgateProgramaFidelidadeBO IsNot Nothing Then
                With ResgateProgramaFidelidadeBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The queue entry is removed even when redemption IDResgate was not found locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ResgateProgramaFidelidade", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a redemption tied to a loyalty administrator, identified by redemption id and then
    ''' administrator id.
    ''' </summary>
    Private Function _excluirResgateFidelidadeAdministradoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ResgateFidelidadeAdministradoraBP As New ResgateFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            Dim ResgateFidelidadeAdministradoraBO As New ResgateFidelidadeAdministradoraBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDResgate As String = IdentificadorCriacao(0)
            ' The redemption comes first and the administrator second, the reverse of how the
            ' method name orders them.
            Dim IDFidelidadeAdministradora As String = IdentificadorCriacao(1)

            ResgateFidelidadeAdministradoraBO = ResgateFidelidadeAdministradoraBP._obter(IDResgate, IDFidelidadeAdministradora)

            If ResgateFidelidadeAdministradoraBO IsNot Nothing Then
                With ResgateFidelidadeAdministradoraBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Cleared after the local delete, on the same terms as the other methods.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ResgateFidelidadeAdministradora", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a cheque redemption identified by a category segment and the redemption id.
    ''' </summary>
    Private Function _excluirResgateDeChequeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ResgateDeChequeBP As New ResgateDeChequeBP(LocalBDados, usuarioVO)
            Dim ResgateDeChequeBO As New ResgateDeChequeBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            ' The first segment is read into IDCategoriaProduto and passed first to _obter; "2;61"
            ' gives "2" there and "61" as IDResgateDeCheque.
            Dim IDCategoriaProduto As String = IdentificadorCriacao(0)
            Dim IDResgateDeCheque As String = IdentificadorCriacao(1)

            ResgateDeChequeBO = ResgateDeChequeBP._obter(IDCategoriaProduto, IDResgateDeCheque)

            If ResgateDeChequeBO IsNot Nothing Then
                With ResgateDeChequeBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Reached for both a found-and-deleted row and a row that was never present locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ResgateDeCheque", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a user's favourite report identified by user, store and favourite id.
    ''' </summary>
    Private Function _excluirRelatorioFavoritoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim RelatorioFavoritoBP As New RelatorioFavoritoBP(LocalBDados, usuarioVO)
            Dim RelatorioFavoritoBO As New RelatorioFavoritoBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDUsuario As String = IdentificadorCriacao(0)
            Dim IDLoja As String = IdentificadorCriacao(1)
            ' A favourite key needs three segments. A two-part key fails here, while a two-part
            ' key for the Relatorio method below would be valid.
            Dim IDRelatorioFavorito As String = IdentificadorCriacao(2)

            RelatorioFavoritoBO = RelatorioFavoritoBP._obter(IDUsuario, IDLoja, IDRelatorioFavorito)

            If RelatorioFavoritoBO IsNot Nothing Then
                With RelatorioFavoritoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The favourite's queue entry is cleared only after the local state matches the
            ' deletion.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RelatorioFavorito", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a report identified by user and report id.
    ''' </summary>
    Private Function _excluirRelatorioLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim RelatorioBP As New RelatorioBP(LocalBDados, usuarioVO)
            Dim RelatorioBO As New RelatorioBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDUsuario As String = IdentificadorCriacao(0)
            ' "10;3" gives IDUsuario "10" and IDRelatorio "3".
            Dim IDRelatorio As String = IdentificadorCriacao(1)

            RelatorioBO = RelatorioBP._obter(IDUsuario, IDRelatorio)

            If RelatorioBO IsNot Nothing Then
                With RelatorioBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Cleared whether or not the report existed locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Relatorio", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a product-level loyalty rule identified by category, product and rule.
    ''' </summary>
    Private Function _excluirRegraProgramaFidelidadeProdutoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim RegraProgramaFidelidadeProdutoBP As New RegraProgramaFidelidadeProdutoBP(LocalBDados, usuarioVO)
            Dim RegraProgramaFidelidadeProdutoBO As New RegraProgramaFidelidadeProdutoBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDCategoriaProduto As String = IdentificadorCriacao(0)
            Dim IDProduto As String = IdentificadorCriacao(1)
            ' The rule id is the last of three segments here, but the first segment in the
            ' RegraProgramaFidelidade key below.
            Dim IDRegraProgramaFidelidade As String = IdentificadorCriacao(2)

            RegraProgramaFidelidadeProdutoBO = RegraProgramaFidelidadeProdutoBP._obter(IDCategoriaProduto, IDProduto, IDRegraProgramaFidelidade)

            If RegraProgramaFidelidadeProdutoBO IsNot Nothing Then
                With RegraProgramaFidelidadeProdutoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The product rule's queue entry is removed only after the lookup and delete complete
            ' without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegraProgramaFidelidadeProduto", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a loyalty program rule identified by rule id and then program id.
    ''' </summary>
    Private Function _excluirRegraProgramaFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim RegraProgramaFidelidadeBP As New RegraProgramaFidelidadeBP(LocalBDados, usuarioVO)
            Dim RegraProgramaFidelidadeBO As New RegraProgramaFidelidadeBO(LocalBDados)

            Dim IdentificadorCriacao() As String = SincronizacaoBO.DsChave.Split(";")

            Dim IDRegraProgramaFidelidade As String = IdentificadorCriacao(0)
            ' "8;2" gives rule "8" and program "2"; swapping the segments would look up a
            ' different rule.
            Dim IDProgramaFidelidade As String = IdentificadorCriacao(1)

            RegraProgramaFidelidadeBO = RegraProgramaFidelidadeBP._obter(IDRegraProgramaFidelidade, IDProgramaFidelidade)

            If RegraProgramaFidelidadeBO IsNot Nothing Then
                With RegraProgramaFidelidadeBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Removes the queue entry once the rule is gone locally or was never there.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' As in every method here, a failure yields the event, a log entry and False, with the
            ' queue entry left untouched.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegraProgramaFidelidade", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

End Class
