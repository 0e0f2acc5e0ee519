' Sends locally recorded changes to the server, one pending synchronization entry at a time, for
' eleven record kinds that all follow the same pattern. Each method splits the entry's DsChave on
' ";" into the record's key parts and reads the record through a BP bound to LocalBDados. It then
' switches the loaded object to the server BP's BDados and saves it there, and only afterwards
' deletes the local synchronization entry. A failure raises the Andamento progress event and is
' logged. Two connection-loss messages are rethrown, while any other error makes the method return
' False.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

#Region "SINCRONIA"

#Region "Enviar"

    ''' <summary>
    ''' Pushes one ContaContabil entry whose DsChave holds "id;year". For example, "120;2021" gives
    ''' lcIdContaContabil "120" and lcAnoCalendario "2021". Returns True once the record is saved on
    ''' the server and the entry is removed, or when no local record exists. Returns False on any
    ''' error that is not a recognised connection loss. The two counters are only passed on to the
    ''' Andamento event.
    ''' </summary>
    Private Function _enviarContaContabil(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContaContabil As String
        Dim lcAnoCalendario As String
        Dim lcContaContabilBOLocal As ContaContabilBO = Nothing

        Try
            Dim lcContaContabilBPLocal As ContaContabilBP
            Dim lcContaContabilBPServidor As ContaContabilBP

            ' Both BPs share the same usuarioVO and differ only in connection: the local one is
            ' used to read and the server one supplies the BDados that the save will use.
            lcContaContabilBPLocal = New ContaContabilBP(LocalBDados, usuarioVO)
            lcContaContabilBPServidor = New ContaContabilBP(ServidorBDados, usuarioVO)

            lcContaContabilBOLocal = New ContaContabilBO(lcContaContabilBPServidor.BDados)

            ' The key parts are positional. A DsChave with fewer than two parts throws
            ' IndexOutOfRangeException on the next lines, which the Catch turns into a False
            ' result while the local entry is kept.
            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContaContabil = lcDsChave(0)
            lcAnoCalendario = lcDsChave(1)

            ' The record is read from the local database, so what reaches the server is the local
            ' state at sync time, not the state when the entry was created.
            lcContaContabilBOLocal = lcContaContabilBPLocal._obter(lcIdContaContabil, lcAnoCalendario)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContaContabilBOLocal Is Nothing) Then
                ' The flag is set before the connection switch and the save, so it is already on
                ' the object when _salvar runs.
                lcContaContabilBOLocal.IcSincronizando = True

                ' Rebinding the object read locally to the server's BDados is what makes the
                ' following _salvar write to the server rather than back to the local base.
                lcContaContabilBOLocal.DefinirBDados(lcContaContabilBPServidor.BDados)
                lcContaContabilBOLocal._salvar()
            End If

            ' Runs only when the save did not throw, so a failed save leaves the entry in place
            ' for a later pass. When _obter returned Nothing, the entry is still deleted and
            ' nothing is sent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            ' Reports the failure at the current position (QtRegistroProcessado of
            ' QtTotalDeRegistro), with the table name as title and the exception text as detail.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaContabil", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Matching is by substring of the exception message, so only these exact Portuguese
            ' texts count as a lost connection. Those are rethrown to the caller, and any other
            ' text, such as a constraint error from the server, yields False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for ContaDRE, keyed "idContaDRE;idContaAnalitica". For example, "9;41" gives
    ''' lcIdContaDRE "9" and lcIdContaAnalitica "41". A key without the second part fails at the
    ''' index and returns False.
    ''' </summary>
    Private Function _enviarContaDRE(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContaDRE As String
        Dim lcIdContaAnalitica As String
        Dim lcContaDREBOLocal As ContaDREBO = Nothing

        Try
            Dim lcContaDREBPLocal As ContaDREBP
            Dim lcContaDREBPServidor As ContaDREBP

            lcContaDREBPLocal = New ContaDREBP(LocalBDados, usuarioVO)
            lcContaDREBPServidor = New ContaDREBP(ServidorBDados, usuarioVO)

            lcContaDREBOLocal = New ContaDREBO(lcContaDREBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContaDRE = lcDsChave(0)
            lcIdContaAnalitica = lcDsChave(1)

            ' Both key parts are passed as the raw strings from the split, in the same order as
            ' they appear in DsChave.
            lcContaDREBOLocal = lcContaDREBPLocal._obter(lcIdContaDRE, lcIdContaAnalitica)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContaDREBOLocal Is Nothing) Then
                lcContaDREBOLocal.IcSincronizando = True

                lcContaDREBOLocal.DefinirBDados(lcContaDREBPServidor.BDados)
                ' The save goes through the server BP's BDados set just above. An exception here
                ' skips the deletion below, so the entry stays pending.
                lcContaDREBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaDRE", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A closed connection or a connection reset by the remote host propagates out of this
            ' method. Every other failure is absorbed into the False return.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for ContaFidelidade, whose key has a single part. Only element 0 is read, so "77"
    ''' and "77;x" both give lcIdContaFidelidade "77", and extra parts are ignored rather than
    ''' rejected.
    ''' </summary>
    Private Function _enviarContaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContaFidelidade As String
        Dim lcContaFidelidadeBOLocal As ContaFidelidadeBO = Nothing

        Try
            Dim lcContaFidelidadeBPLocal As ContaFidelidadeBP
            Dim lcContaFidelidadeBPServidor As ContaFidelidadeBP

            lcContaFidelidadeBPLocal = New ContaFidelidadeBP(LocalBDados, usuarioVO)
            lcContaFidelidadeBPServidor = New ContaFidelidadeBP(ServidorBDados, usuarioVO)

            lcContaFidelidadeBOLocal = New ContaFidelidadeBO(lcContaFidelidadeBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContaFidelidade = lcDsChave(0)

            ' Lookup by the single id on the local database. A Nothing result skips the save but
            ' not the deletion of the entry.
            lcContaFidelidadeBOLocal = lcContaFidelidadeBPLocal._obter(lcIdContaFidelidade)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContaFidelidadeBOLocal Is Nothing) Then
                lcContaFidelidadeBOLocal.IcSincronizando = True

                lcContaFidelidadeBOLocal.DefinirBDados(lcContaFidelidadeBPServidor.BDados)
                lcContaFidelidadeBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            ' True means the entry was consumed: either the record was written to the server or it
            ' no longer existed locally.
            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for ContaGerencial, keyed "idContaGerencial;idContaAnalitica". For example,
    ''' "15;203" gives "15" and "203".
    ''' </summary>
    Private Function _enviarContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContaGerencial As String
        Dim lcIdContaAnalitica As String
        Dim lcContaGerencialBOLocal As ContaGerencialBO = Nothing

        Try
            Dim lcContaGerencialBPLocal As ContaGerencialBP
            Dim lcContaGerencialBPServidor As ContaGerencialBP

            lcContaGerencialBPLocal = New ContaGerencialBP(LocalBDados, usuarioVO)
            lcContaGerencialBPServidor = New ContaGerencialBP(ServidorBDados, usuarioVO)

            lcContaGerencialBOLocal = New ContaGerencialBO(lcContaGerencialBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContaGerencial = lcDsChave(0)
            lcIdContaAnalitica = lcDsChave(1)

            lcContaGerencialBOLocal = lcContaGerencialBPLocal._obter(lcIdContaGerencial, lcIdContaAnalitica)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContaGerencialBOLocal Is Nothing) Then
                lcContaGerencialBOLocal.IcSincronizando = True

                lcContaGerencialBOLocal.DefinirBDados(lcContaGerencialBPServidor.BDados)
                ' Saves on the server connection. Because the deletion comes after this call, a
                ' record is never marked as sent unless this line completed.
                lcContaGerencialBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same connection-loss test as the other methods. Any message text outside these two
            ' substrings keeps the loop-level result at False instead of propagating.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for ContaPosicaoLiquidez, keyed "id;year" like ContaContabil. For example,
    ''' "3;2020" gives lcIdContaPosicaoLiquidez "3" and lcAnoCalendario "2020".
    ''' </summary>
    Private Function _enviarContaPosicaoLiquidez(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContaPosicaoLiquidez As String
        Dim lcAnoCalendario As String
        Dim lcContaPosicaoLiquidezBOLocal As ContaPosicaoLiquidezBO = Nothing

        Try
            Dim lcContaPosicaoLiquidezBPLocal As ContaPosicaoLiquidezBP
            Dim lcContaPosicaoLiquidezBPServidor As ContaPosicaoLiquidezBP

            lcContaPosicaoLiquidezBPLocal = New ContaPosicaoLiquidezBP(LocalBDados, usuarioVO)
            lcContaPosicaoLiquidezBPServidor = New ContaPosicaoLiquidezBP(ServidorBDados, usuarioVO)

            lcContaPosicaoLiquidezBOLocal = New ContaPosicaoLiquidezBO(lcContaPosicaoLiquidezBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContaPosicaoLiquidez = lcDsChave(0)
            lcAnoCalendario = lcDsChave(1)

            ' The year is passed as text, exactly as stored in DsChave. No conversion or
            ' validation happens here.
            lcContaPosicaoLiquidezBOLocal = lcContaPosicaoLiquidezBPLocal._obter(lcIdContaPosicaoLiquidez, lcAnoCalendario)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContaPosicaoLiquidezBOLocal Is Nothing) Then
                lcContaPosicaoLiquidezBOLocal.IcSincronizando = True

                lcContaPosicaoLiquidezBOLocal.DefinirBDados(lcContaPosicaoLiquidezBPServidor.BDados)
                lcContaPosicaoLiquidezBOLocal._salvar()
            End If

            ' Removes the pending entry by IdSincronizacao, not by the record key, so only this
            ' one entry is consumed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaPosicaoLiquidez", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for ContratoAdministradoraCartao, keyed "idContrato;idEstabelecimento". For
    ''' example, "8;2" gives contract "8" and establishment "2".
    ''' </summary>
    Private Function _enviarContratoAdministradoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContratoAdministradoraCartao As String
        Dim lcIdEstabelecimento As String
        Dim lcContratoAdministradoraCartaoBOLocal As ContratoAdministradoraCartaoBO = Nothing

        Try
            Dim lcContratoAdministradoraCartaoBPLocal As ContratoAdministradoraCartaoBP
            Dim lcContratoAdministradoraCartaoBPServidor As ContratoAdministradoraCartaoBP

            lcContratoAdministradoraCartaoBPLocal = New ContratoAdministradoraCartaoBP(LocalBDados, usuarioVO)
            lcContratoAdministradoraCartaoBPServidor = New ContratoAdministradoraCartaoBP(ServidorBDados, usuarioVO)

            lcContratoAdministradoraCartaoBOLocal = New ContratoAdministradoraCartaoBO(lcContratoAdministradoraCartaoBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContratoAdministradoraCartao = lcDsChave(0)
            lcIdEstabelecimento = lcDsChave(1)

            lcContratoAdministradoraCartaoBOLocal = lcContratoAdministradoraCartaoBPLocal._obter(lcIdContratoAdministradoraCartao, lcIdEstabelecimento)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContratoAdministradoraCartaoBOLocal Is Nothing) Then
                lcContratoAdministradoraCartaoBOLocal.IcSincronizando = True

                ' The object read locally keeps its field values and only changes the BDados it
                ' will save through.
                lcContratoAdministradoraCartaoBOLocal.DefinirBDados(lcContratoAdministradoraCartaoBPServidor.BDados)
                lcContratoAdministradoraCartaoBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            ' The event is raised before logging and before deciding whether to rethrow, so the
            ' progress listener sees connection-loss failures too.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContratoAdministradoraCartao", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for ContratoEDI, whose key has three parts. For example, "4;1;6" gives
    ''' lcIdContratoEDI "4", lcIdEmpresa "1" and lcIdEstabelecimento "6". A two-part key such as
    ''' "4;1" fails when reading element 2 and returns False.
    ''' </summary>
    Private Function _enviarContratoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdContratoEDI As String
        Dim lcIdEmpresa As String
        Dim lcIdEstabelecimento As String
        Dim lcContratoEDIBOLocal As ContratoEDIBO = Nothing

        Try
            Dim lcContratoEDIBPLocal As ContratoEDIBP
            Dim lcContratoEDIBPServidor As ContratoEDIBP

            lcContratoEDIBPLocal = New ContratoEDIBP(LocalBDados, usuarioVO)
            lcContratoEDIBPServidor = New ContratoEDIBP(ServidorBDados, usuarioVO)

            lcContratoEDIBOLocal = New ContratoEDIBO(lcContratoEDIBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdContratoEDI = lcDsChave(0)
            lcIdEmpresa = lcDsChave(1)
            lcIdEstabelecimento = lcDsChave(2)

            ' The three parts go to _obter in key order: contract, company, establishment.
            lcContratoEDIBOLocal = lcContratoEDIBPLocal._obter(lcIdContratoEDI, lcIdEmpresa, lcIdEstabelecimento)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcContratoEDIBOLocal Is Nothing) Then
                lcContratoEDIBOLocal.IcSincronizando = True

                lcContratoEDIBOLocal.DefinirBDados(lcContratoEDIBPServidor.BDados)
                lcContratoEDIBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContratoEDI", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            ' Writes the full exception, not just its message, under the "Sincronizacao" label
            ' shared by all these methods.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for CorrecaoCte, keyed "idCorrecaoCte;idCorrecao". For example, "11;2" gives "11"
    ''' and "2". Visual Basic identifiers are case-insensitive, so CorrecaoCTeBP and CorrecaoCteBP
    ''' name the same type.
    ''' </summary>
    Private Function _enviarCorrecaoCte(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdCorrecaoCte As String
        Dim lcIdCorrecao As String
        Dim lcCorrecaoCteBOLocal As CorrecaoCteBO = Nothing

        Try
            Dim lcCorrecaoCTeBPLocal As CorrecaoCTeBP
            Dim lcCorrecaoCTeBPServidor As CorrecaoCTeBP

            lcCorrecaoCTeBPLocal = New CorrecaoCTeBP(LocalBDados, usuarioVO)
            lcCorrecaoCTeBPServidor = New CorrecaoCTeBP(ServidorBDados, usuarioVO)

            lcCorrecaoCteBOLocal = New CorrecaoCteBO(lcCorrecaoCTeBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdCorrecaoCte = lcDsChave(0)
            lcIdCorrecao = lcDsChave(1)

            lcCorrecaoCteBOLocal = lcCorrecaoCTeBPLocal._obter(lcIdCorrecaoCte, lcIdCorrecao)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcCorrecaoCteBOLocal Is Nothing) Then
                ' Set on the locally loaded object just before it is pointed at the server and
                ' saved.
                lcCorrecaoCteBOLocal.IcSincronizando = True

                lcCorrecaoCteBOLocal.DefinirBDados(lcCorrecaoCTeBPServidor.BDados)
                lcCorrecaoCteBOLocal._salvar()
            End If

            ' Reached only after a successful save or a Nothing lookup. An exception from _obter
            ' or _salvar jumps past it.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CorrecaoCte", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for CorrecaoNotaFiscal, keyed "idCorrecaoNotaFiscal;idCorrecao". For example,
    ''' "30;1" gives "30" and "1".
    ''' </summary>
    Private Function _enviarCorrecaoNotaFiscal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdCorrecaoNotaFiscal As String
        Dim lcIdCorrecao As String
        Dim lcCorrecaoNotaFiscalBOLocal As CorrecaoNotaFiscalBO = Nothing

        Try
            Dim lcCorrecaoNotaFiscalBPLocal As CorrecaoNotaFiscalBP
            Dim lcCorrecaoNotaFiscalBPServidor As CorrecaoNotaFiscalBP

            lcCorrecaoNotaFiscalBPLocal = New CorrecaoNotaFiscalBP(LocalBDados, usuarioVO)
            lcCorrecaoNotaFiscalBPServidor = New CorrecaoNotaFiscalBP(ServidorBDados, usuarioVO)

            lcCorrecaoNotaFiscalBOLocal = New CorrecaoNotaFiscalBO(lcCorrecaoNotaFiscalBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdCorrecaoNotaFiscal = lcDsChave(0)
            lcIdCorrecao = lcDsChave(1)

            ' Local lookup by both parts. If the local row was removed after the entry was
            ' recorded, the result is Nothing and the entry is simply discarded.
            lcCorrecaoNotaFiscalBOLocal = lcCorrecaoNotaFiscalBPLocal._obter(lcIdCorrecaoNotaFiscal, lcIdCorrecao)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcCorrecaoNotaFiscalBOLocal Is Nothing) Then
                lcCorrecaoNotaFiscalBOLocal.IcSincronizando = True

                lcCorrecaoNotaFiscalBOLocal.DefinirBDados(lcCorrecaoNotaFiscalBPServidor.BDados)
                lcCorrecaoNotaFiscalBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CorrecaoNotaFiscal", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss texts are rethrown. Any other error, including a malformed key,
            ' becomes False with the entry left in the local table.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for CreditoCofins, whose key has five parts, starting with the company rather than
    ''' a record id. For example, "1;2;2021;3;10" gives empresa "1", estabelecimento "2", ano
    ''' "2021", mes "3" and movimento "10". Fewer than five parts fails at the first missing index.
    ''' </summary>
    Private Function _enviarCreditoCofins(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdEmpresa As String
        Dim lcIdEstabelecimento As String
        Dim lcAnoCalendario As String
        Dim lcMes As String
        Dim lcMovimentoCofins As String
        Dim lcCreditoCofinsBOLocal As CreditoCofinsBO = Nothing

        Try
            Dim lcCreditoCofinsBPLocal As CreditoCofinsBP
            Dim lcCreditoCofinsBPServidor As CreditoCofinsBP

            lcCreditoCofinsBPLocal = New CreditoCofinsBP(LocalBDados, usuarioVO)
            lcCreditoCofinsBPServidor = New CreditoCofinsBP(ServidorBDados, usuarioVO)

            lcCreditoCofinsBOLocal = New CreditoCofinsBO(lcCreditoCofinsBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdEmpresa = lcDsChave(0)
            lcIdEstabelecimento = lcDsChave(1)
            lcAnoCalendario = lcDsChave(2)
            lcMes = lcDsChave(3)
            lcMovimentoCofins = lcDsChave(4)

            ' All five parts are passed as strings in DsChave order. Any reordering of the key
            ' when entries are written would change which row is read here.
            lcCreditoCofinsBOLocal = lcCreditoCofinsBPLocal._obter(lcIdEmpresa, lcIdEstabelecimento, lcAnoCalendario, lcMes, lcMovimentoCofins)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcCreditoCofinsBOLocal Is Nothing) Then
                lcCreditoCofinsBOLocal.IcSincronizando = True

                lcCreditoCofinsBOLocal.DefinirBDados(lcCreditoCofinsBPServidor.BDados)
                ' The save runs on the server connection set on the previous line. Failure leaves
                ' the entry pending and, unless it is a connection loss, returns False.
                lcCreditoCofinsBOLocal._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CreditoCofins", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function
    ''' <summary>
    ''' Same flow for CreditoPIS, with the same five-part order as CreditoCofins. For example,
    ''' "1;2;2021;3;10" splits into company, establishment, year, month and movement exactly as
    ''' there.
    ''' </summary>
    Private Function _enviarCreditoPIS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim lcStatus As Boolean
        Dim lcDsChave As String()
        Dim lcIdEmpresa As String
        Dim lcIdEstabelecimento As String
        Dim lcAnoCalendario As String
        Dim lcMes As String
        Dim lcMovimentoPIS As String
        Dim lcCreditoPISBOLocal As CreditoPISBO = Nothing

        Try
            Dim lcCreditoPISBPLocal As CreditoPISBP
            Dim lcCreditoPISBPServidor As CreditoPISBP

            lcCreditoPISBPLocal = New CreditoPISBP(LocalBDados, usuarioVO)
            lcCreditoPISBPServidor = New CreditoPISBP(ServidorBDados, usuarioVO)

            lcCreditoPISBOLocal = New CreditoPISBO(lcCreditoPISBPServidor.BDados)

            lcDsChave = SincronizacaoBO.DsChave.Split(";")
            lcIdEmpresa = lcDsChave(0)
            lcIdEstabelecimento = lcDsChave(1)
            lcAnoCalendario = lcDsChave(2)
            lcMes = lcDsChave(3)
            lcMovimentoPIS = lcDsChave(4)

            ' Local lookup with all five key parts. A Nothing result still leads to the entry
            ' being deleted below.
            lcCreditoPISBOLocal = lcCreditoPISBPLocal._obter(lcIdEmpresa, lcIdEstabelecimento, lcAnoCalendario, lcMes, lcMovimentoPIS)

            'ATUALIZAR O OBJETO APÓS COMMIT LOCAL (SE A CHAVE NÃO EXISTE, IRÁ INCLUIR OU ATUALIZAR)

            If (Not lcCreditoPISBOLocal Is Nothing) Then
                lcCreditoPISBOLocal.IcSincronizando = True

                lcCreditoPISBOLocal.DefinirBDados(lcCreditoPISBPServidor.BDados)
                lcCreditoPISBOLocal._salvar()
            End If

            ' Deletion of the local entry is the last step before success, so True is only
            ' returned after the entry is gone.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            lcStatus = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CreditoPIS", ex.Message, Enumerador.AndamentoProcessamento.ArquivoAviso, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same two connection-loss substrings as every other method here. A change to one list
            ' of texts has to be repeated in all eleven methods to keep their behaviour aligned.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                lcStatus = False
            End If

        End Try

        Return lcStatus

    End Function

#End Region

#End Region
End Class
