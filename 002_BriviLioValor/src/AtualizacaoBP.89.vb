' Mirrors deletions into the local database, with one private function per table, each driven by a
' SincronizacaoBO entry. Every function splits the entry's DsChave on semicolons into positional
' key fields and looks the record up through that table's BP with _obter. When a record is found,
' it binds it to LocalBDados, calls _consultar, sets IcSincronizando and calls _excluir. It then
' passes the entry's IdSincronizacao to _excluirSincronizacaoServidor and returns True. Any
' exception raises Andamento with atErro, is written by LogErrosEmTxt under "Sincronizacao", and
' makes the function return False, so a failure before the server call means that call is never
' reached for the entry.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' The key holds five positional fields, in the order verdoUF, vershCNPJEmitente,
    ''' verseSerieCteMDFe, verdcNumeroCteMDFeOpe and verdiEmissaoSaida. For example, "1;2;3;4;5"
    ''' gives verdoUF "1" and verdiEmissaoSaida "5". QtTotalDeRegistro and QtRegistroProcessado are
    ''' used only when forwarding progress to Andamento on failure.
    ''' </summary>
    Private Function _excluirCteMDFeLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _CteMDFeBP As New CteMDFeBP(LocalBDados, usuarioVO)
            Dim CteMDFeBO As New CteMDFeBO(LocalBDados)

            ' A DsChave with only four fields, such as "1;2;3;4", makes montaCompletoChave(4)
            ' throw IndexOutOfRangeException, which the Catch turns into False. Fields after the
            ' fifth are ignored, and a DsChave of Nothing fails at Split and is caught the same
            ' way.
            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim verdoUF As String = montaCompletoChave(0)
            Dim vershCNPJEmitente As String = montaCompletoChave(1)
            Dim verseSerieCteMDFe As String = montaCompletoChave(2)
            Dim verdcNumeroCteMDFeOpe As String = montaCompletoChave(3)
            Dim verdiEmissaoSaida As String = montaCompletoChave(4)

            ' The object returned by _obter replaces the one built above. Nothing means no
            ' matching local row, so no delete is attempted, but the entry still goes to
            ' _excluirSincronizacaoServidor and True is returned.
            CteMDFeBO = _CteMDFeBP._obter(verdoUF, vershCNPJEmitente, verseSerieCteMDFe, verdcNumeroCteMDFeOpe, verdiEmissaoSaida)

            If (Not CteMDFeBO Is Nothing) Then
                ' The returned object is bound to LocalBDados and reloaded with _consultar before
                ' the flag is set and _excluir runs. Every function in this class repeats this
                ' order.
                CteMDFeBO.DefinirBDados(LocalBDados)
                CteMDFeBO._consultar()
                CteMDFeBO.IcSincronizando = True
                CteMDFeBO._excluir()
            End If

            ' This call is reached only when nothing above threw, whether or not a local row was
            ' found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table label in the message tells which function failed. Both counters pass
            ' through unchanged, with the processed count first and the total last.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CteMDFe", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The four-field key is read in the order verbiCTe, verbiEmp, verbFil, verdtrcbi, so "1;2;3;4"
    ''' passes "1" as verbiCTe and "4" as verdtrcbi to _obter.
    ''' </summary>
    Private Function _excluirCTeLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _CTeBP As New CTeBP(LocalBDados, usuarioVO)
            Dim CTeBO As New CTeBO(LocalBDados)

            ' Fewer than four fields makes montaCompletoChave(3) throw, and the method returns
            ' False without calling _excluirSincronizacaoServidor.
            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim verbiCTe As String = montaCompletoChave(0)
            Dim verbiEmp As String = montaCompletoChave(1)
            Dim verbFil As String = montaCompletoChave(2)
            Dim verdtrcbi As String = montaCompletoChave(3)

            CTeBO = _CTeBP._obter(verbiCTe, verbiEmp, verbFil, verdtrcbi)

            ' When _obter finds nothing, the local delete is skipped and the entry is still handed
            ' to the server call below.
            If (Not CTeBO Is Nothing) Then
                CTeBO.DefinirBDados(LocalBDados)
                CTeBO._consultar()
                CTeBO.IcSincronizando = True
                CTeBO._excluir()
            End If

            ' This call runs only after a successful delete or an empty lookup, never after an
            ' exception raised above.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CTe", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The five-field key is read in the order veridEmpresa, veridFilial, veranoMesReferen,
    ''' veritemNotaFiscal, verNota, and all five are passed to _obter in that same order.
    ''' </summary>
    Private Function _excluirCreditoPISLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _CreditoPISBP As New CreditoPISBP(LocalBDados, usuarioVO)
            Dim CreditoPISBO As New CreditoPISBO(LocalBDados)

            ' A key like "1;2;3;4" lacks verNota, so index 4 throws and the Catch returns False.
            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridFilial As String = montaCompletoChave(1)
            Dim veranoMesReferen As String = montaCompletoChave(2)
            Dim veritemNotaFiscal As String = montaCompletoChave(3)
            Dim verNota As String = montaCompletoChave(4)

            CreditoPISBO = _CreditoPISBP._obter(veridEmpresa, veridFilial, veranoMesReferen, veritemNotaFiscal, verNota)

            ' The lookup result decides whether a delete happens, but the sync entry below is
            ' handled either way.
            If (Not CreditoPISBO Is Nothing) Then
                CreditoPISBO.DefinirBDados(LocalBDados)
                CreditoPISBO._consultar()
                CreditoPISBO.IcSincronizando = True
                CreditoPISBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CreditoPIS", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The key uses the same five-field layout as _excluirCreditoPISLocal, read as verlEmpresa,
    ''' veritFilial, veranoMesReferen, veritemNotaFiscal, verNota.
    ''' </summary>
    Private Function _excluirCreditoCofinsLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _CreditoCofinsBP As New CreditoCofinsBP(LocalBDados, usuarioVO)
            Dim CreditoCofinsBO As New CreditoCofinsBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim verlEmpresa As String = montaCompletoChave(0)
            Dim veritFilial As String = montaCompletoChave(1)
            Dim veranoMesReferen As String = montaCompletoChave(2)
            Dim veritemNotaFiscal As String = montaCompletoChave(3)
            Dim verNota As String = montaCompletoChave(4)

            ' Nothing from _obter skips the load and delete but still leads to True.
            CreditoCofinsBO = _CreditoCofinsBP._obter(verlEmpresa, veritFilial, veranoMesReferen, veritemNotaFiscal, verNota)

            If (Not CreditoCofinsBO Is Nothing) Then
                CreditoCofinsBO.DefinirBDados(LocalBDados)
                CreditoCofinsBO._consultar()
                CreditoCofinsBO.IcSincronizando = True
                CreditoCofinsBO._excluir()
            End If

            ' An exception thrown here is caught below too, so the method returns False even
            ' though the local row may already be gone.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CreditoCofins", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then veridCorrecaoNotaFiscal, so "1;2" passes "1"
    ''' and "2" to _obter.
    ''' </summary>
    Private Function _excluirCorrecaoNotaFiscalLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _CorrecaoNotaFiscalBP As New CorrecaoNotaFiscalBP(LocalBDados, usuarioVO)
            Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(LocalBDados)

            ' A key without a semicolon yields a one-element array, so montaCompletoChave(1)
            ' throws and the method returns False.
            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridCorrecaoNotaFiscal As String = montaCompletoChave(1)

            CorrecaoNotaFiscalBO = _CorrecaoNotaFiscalBP._obter(veridEmpresa, veridCorrecaoNotaFiscal)

            ' The load, flag and delete run only for an object _obter actually returned.
            If (Not CorrecaoNotaFiscalBO Is Nothing) Then
                CorrecaoNotaFiscalBO.DefinirBDados(LocalBDados)
                CorrecaoNotaFiscalBO._consultar()
                CorrecaoNotaFiscalBO.IcSincronizando = True
                CorrecaoNotaFiscalBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CorrecaoNotaFiscal", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then veridCorrecaoCte. Note that the BP type is
    ''' spelled CorrecaoCTeBP while the BO is CorrecaoCteBO.
    ''' </summary>
    Private Function _excluirCorrecaoCteLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _CorrecaoCTeBP As New CorrecaoCTeBP(LocalBDados, usuarioVO)
            Dim CorrecaoCteBO As New CorrecaoCteBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridCorrecaoCte As String = montaCompletoChave(1)

            ' An empty lookup skips the delete, and the sync entry is still passed on with True
            ' returned.
            CorrecaoCteBO = _CorrecaoCTeBP._obter(veridEmpresa, veridCorrecaoCte)

            If (Not CorrecaoCteBO Is Nothing) Then
                CorrecaoCteBO.DefinirBDados(LocalBDados)
                CorrecaoCteBO._consultar()
                CorrecaoCteBO.IcSincronizando = True
                CorrecaoCteBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CorrecaoCte", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The three-field key is read as veridEmpresa, veridFilial, veridFilialContrato, so "1;2;3"
    ''' maps to those in order.
    ''' </summary>
    Private Function _excluirContratoEDILocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContratoEDIBP As New ContratoEDIBP(LocalBDados, usuarioVO)
            Dim ContratoEDIBO As New ContratoEDIBO(LocalBDados)

            ' Two fields, such as "1;2", make montaCompletoChave(2) throw, and the Catch returns
            ' False.
            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridFilial As String = montaCompletoChave(1)
            Dim veridFilialContrato As String = montaCompletoChave(2)

            ContratoEDIBO = _ContratoEDIBP._obter(veridEmpresa, veridFilial, veridFilialContrato)

            ' Only a found object is bound to LocalBDados, reloaded, flagged and deleted.
            If (Not ContratoEDIBO Is Nothing) Then
                ContratoEDIBO.DefinirBDados(LocalBDados)
                ContratoEDIBO._consultar()
                ContratoEDIBO.IcSincronizando = True
                ContratoEDIBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContratoEDI", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then veridContratoAdministradoraCartao.
    ''' </summary>
    Private Function _excluirContratoAdministradoraCartaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContratoAdministradoraCartaoBP As New ContratoAdministradoraCartaoBP(LocalBDados, usuarioVO)
            Dim ContratoAdministradoraCartaoBO As New ContratoAdministradoraCartaoBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridContratoAdministradoraCartao As String = montaCompletoChave(1)

            ' _obter receives both fields in key order, and a Nothing result skips the delete.
            ContratoAdministradoraCartaoBO = _ContratoAdministradoraCartaoBP._obter(veridEmpresa, veridContratoAdministradoraCartao)

            If (Not ContratoAdministradoraCartaoBO Is Nothing) Then
                ContratoAdministradoraCartaoBO.DefinirBDados(LocalBDados)
                ContratoAdministradoraCartaoBO._consultar()
                ContratoAdministradoraCartaoBO.IcSincronizando = True
                ContratoAdministradoraCartaoBO._excluir()
            End If

            ' As in the other functions, this runs after an empty lookup as well as after a
            ' completed delete.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContratoAdministradoraCartao", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then veridContagem, and the second field is what
    ''' this table's _obter receives as its second argument.
    ''' </summary>
    Private Function _excluirContaPosicaoLiquidezLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContaPosicaoLiquidezBP As New ContaPosicaoLiquidezBP(LocalBDados, usuarioVO)
            Dim ContaPosicaoLiquidezBO As New ContaPosicaoLiquidezBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridContagem As String = montaCompletoChave(1)

            ' A result of Nothing leaves the local database untouched but still completes the
            ' entry.
            ContaPosicaoLiquidezBO = _ContaPosicaoLiquidezBP._obter(veridEmpresa, veridContagem)

            If (Not ContaPosicaoLiquidezBO Is Nothing) Then
                ContaPosicaoLiquidezBO.DefinirBDados(LocalBDados)
                ContaPosicaoLiquidezBO._consultar()
                ContaPosicaoLiquidezBO.IcSincronizando = True
                ContaPosicaoLiquidezBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaPosicaoLiquidez", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then veridContaGerencial, and any further fields
    ''' are ignored.
    ''' </summary>
    Private Function _excluirContaGerencialLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContaGerencialBP As New ContaGerencialBP(LocalBDados, usuarioVO)
            Dim ContaGerencialBO As New ContaGerencialBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridContaGerencial As String = montaCompletoChave(1)

            ' Nothing from _obter skips the delete, and the method still returns True.
            ContaGerencialBO = _ContaGerencialBP._obter(veridEmpresa, veridContaGerencial)

            If (Not ContaGerencialBO Is Nothing) Then
                ContaGerencialBO.DefinirBDados(LocalBDados)
                ContaGerencialBO._consultar()
                ContaGerencialBO.IcSincronizando = True
                ContaGerencialBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' This is the only function here with a single-field key: a DsChave with no semicolon is
    ''' passed whole as veridContaFidelidade, while "7;8" would pass only "7".
    ''' </summary>
    Private Function _excluirContaFidelidadeLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContaFidelidadeBP As New ContaFidelidadeBP(LocalBDados, usuarioVO)
            Dim ContaFidelidadeBO As New ContaFidelidadeBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridContaFidelidade As String = montaCompletoChave(0)

            ' _obter takes just this one identifier, with no company field.
            ContaFidelidadeBO = _ContaFidelidadeBP._obter(veridContaFidelidade)

            If (Not ContaFidelidadeBO Is Nothing) Then
                ContaFidelidadeBO.DefinirBDados(LocalBDados)
                ContaFidelidadeBO._consultar()
                ContaFidelidadeBO.IcSincronizando = True
                ContaFidelidadeBO._excluir()
            End If

            ' The entry is completed even when no local ContaFidelidade row matched.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then veridContaDRE.
    ''' </summary>
    Private Function _excluirContaDRELocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContaDREBP As New ContaDREBP(LocalBDados, usuarioVO)
            Dim ContaDREBO As New ContaDREBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim veridContaDRE As String = montaCompletoChave(1)

            ' The BO created above is replaced by whatever _obter returns, including Nothing.
            ContaDREBO = _ContaDREBP._obter(veridEmpresa, veridContaDRE)

            If (Not ContaDREBO Is Nothing) Then
                ContaDREBO.DefinirBDados(LocalBDados)
                ContaDREBO._consultar()
                ContaDREBO.IcSincronizando = True
                ContaDREBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaDRE", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The two-field key is read as veridEmpresa then verFilial, and exactly these two values are
    ''' what _obter receives.
    ''' </summary>
    Private Function _excluirContaContabilLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim _ContaContabilBP As New ContaContabilBP(LocalBDados, usuarioVO)
            Dim ContaContabilBO As New ContaContabilBO(LocalBDados)

            Dim montaCompletoChave As String() = SincronizacaoBO.DsChave.Split(";"c)
            Dim veridEmpresa As String = montaCompletoChave(0)
            Dim verFilial As String = montaCompletoChave(1)

            ' When no row matches, the delete is skipped and the method still returns True after
            ' the server call.
            ContaContabilBO = _ContaContabilBP._obter(veridEmpresa, verFilial)

            If (Not ContaContabilBO Is Nothing) Then
                ContaContabilBO.DefinirBDados(LocalBDados)
                ContaContabilBO._consultar()
                ContaContabilBO.IcSincronizando = True
                ContaContabilBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' On failure the message names ContaContabil, and the Return False below signals the
            ' failure to the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaContabil", ex.Message, Enumerador.AndamentoProcessamento.atErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
End Class
