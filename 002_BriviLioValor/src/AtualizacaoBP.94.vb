' Removes from the local database rows that the server has recorded as deleted, with one method
' per table, and then clears the matching synchronization entry on the server. Each method reads a
' positional key packed in SincronizacaoBO.DsChave and asks the table's BP class for the local
' row. It reloads that row through its BO against LocalBDados, flags it as synchronizing, deletes
' it, and only then calls _excluirSincronizacaoServidor. The methods share LocalBDados, usuarioVO,
' the Andamento event and the text error log with the rest of AtualizacaoBP, and each returns True
' on success or False after reporting an exception.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' The key layout is company;year;month, so DsChave "4;17;9" yields ID_EMPRESA "4", NU_ANO "17"
    ''' and NU_MES "9". The parts stay strings and are passed to _obter unchanged. The two counters
    ''' are used only by the progress event raised on failure.
    ''' </summary>
    Private Function _excluirApuracaoCofinsLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New ApuracaoCofinsBP(LocalBDados, usuarioVO)
            Dim BOLocal As New ApuracaoCofinsBO(LocalBDados)
            ' Split ignores extra parts, but a key with fewer than three parts makes chave(2)
            ' throw. A Nothing DsChave also throws here. Either way control lands in the Catch, so
            ' nothing is deleted and False is returned.
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim strID_EMPRESA As String = chave(0)
            Dim strNU_ANO As String = chave(1)
            Dim strNU_MES As String = chave(2)

            Dim ApuracaoCofins As ApuracaoCofinsBO = BPLocal._obter(strID_EMPRESA, strNU_ANO, strNU_MES)

            ' The object used from here on is the one _obter returned. Nothing means the row is
            ' not present in the local database.
            BOLocal = ApuracaoCofins
            If Not BOLocal Is Nothing Then
                ' The object is pointed at the local database before it is reloaded with
                ' _consultar and deleted, so the load and the delete both target LocalBDados.
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                ' IcSincronizando is set immediately before _excluir, so the delete is issued with
                ' the object marked as part of synchronization.
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            ' This runs whether or not a local row existed, so a deletion that is already absent
            ' locally still clears its server entry. It is reached only if every local step
            ' succeeded, so a failed local delete leaves the server entry in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' On failure, the event reports the current position (QtRegistroProcessado of
            ' QtTotalDeRegistro) with state Erro and the table name, then the full exception is
            ' logged under Sincronizacao. If the server cleanup itself threw, the local row is
            ' already gone but False is still returned.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ApuracaoCofins", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the ApuracaoCofins deletion, with a two-part key of company;date. DsChave "8;X"
    ''' gives ID_EMPRESA "8" and DT_ANDAMENTO "X", and the date part reaches _obter as text without
    ''' being parsed.
    ''' </summary>
    Private Function _excluirAndamentoFechamentoDiarioLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AndamentoFechamentoDiarioBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AndamentoFechamentoDiarioBO(LocalBDados)
            ' A key without a semicolon fails at chave(1) and is reported as an error for this
            ' table.
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_EMPRESA As String = chave(0)
            Dim dT_ANDAMENTO As String = chave(1)

            Dim AndamentoFechamentoDiario As AndamentoFechamentoDiarioBO = BPLocal._obter(iD_EMPRESA, dT_ANDAMENTO)

            BOLocal = AndamentoFechamentoDiario
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AndamentoFechamentoDiario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Almoxarifado rows are keyed by stock movement type, then movement id, in that order.
    ''' Swapping the two parts in DsChave would look up a different row or none.
    ''' </summary>
    Private Function _excluirAlmoxarifadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AlmoxarifadoBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim nU_TIPO_MOVTO_ESTQ As String = chave(0)
            Dim iD_MOVTO_ESTQ As String = chave(1)

            Dim Almoxarifado As AlmoxarifadoBO = BPLocal._obter(nU_TIPO_MOVTO_ESTQ, iD_MOVTO_ESTQ)

            BOLocal = Almoxarifado
            ' A missing local row is not treated as an error: the delete is skipped and the server
            ' entry is still removed.
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Almoxarifado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' AjusteEDI needs three parts: EDI code, adjustment type and adjustment code. For "2;1;15",
    ''' _obter receives ("2", "1", "15").
    ''' </summary>
    Private Function _excluirAjusteEDILocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AjusteEDIBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AjusteEDIBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cD_EDI As String = chave(0)
            Dim tP_AJUSTE_EDI As String = chave(1)
            Dim cD_AJUSTE_EDI As String = chave(2)

            Dim AjusteEDI As AjusteEDIBO = BPLocal._obter(cD_EDI, tP_AJUSTE_EDI, cD_AJUSTE_EDI)

            BOLocal = AjusteEDI
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            ' The server entry is removed only after _excluir returns, which keeps the local
            ' delete ahead of the server cleanup.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AjusteEDI", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-part key of card administrator id and terminal id, passed to _obter in that order.
    ''' </summary>
    Private Function _excluirAdministradoraTerminalLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AdministradoraTerminalBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AdministradoraTerminalBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_ADMINISTRADORA_CARTAO As String = chave(0)
            Dim iD_TERMINAL As String = chave(1)

            Dim AdministradoraTerminal As AdministradoraTerminalBO = BPLocal._obter(iD_ADMINISTRADORA_CARTAO, iD_TERMINAL)

            BOLocal = AdministradoraTerminal
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            ' The server entry is identified by IdSincronizacao rather than by the key parts, so
            ' it is cleared even when the key matched no local row.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AdministradoraTerminal", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Single-part key holding only the card administrator id. Anything after the first semicolon
    ''' is ignored, so "5;9" looks up id "5".
    ''' </summary>
    Private Function _excluirAdministradoraFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AdministradoraFidelidadeBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AdministradoraFidelidadeBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_ADMINISTRADORA_CARTAO As String = chave(0)

            Dim AdministradoraFidelidade As AdministradoraFidelidadeBO = BPLocal._obter(iD_ADMINISTRADORA_CARTAO)

            BOLocal = AdministradoraFidelidade
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AdministradoraFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Single-part key holding the EDI administrator code. Because Split returns at least one
    ''' element for a non-Nothing string, this method cannot fail on indexing.
    ''' </summary>
    Private Function _excluirAdministradoraCartaoEDILocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AdministradoraCartaoEDIBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AdministradoraCartaoEDIBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cD_ADMINISTRADORA_CARTAO_EDI As String = chave(0)

            Dim AdministradoraCartaoEDI As AdministradoraCartaoEDIBO = BPLocal._obter(cD_ADMINISTRADORA_CARTAO_EDI)

            BOLocal = AdministradoraCartaoEDI
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AdministradoraCartaoEDI", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same one-part key as AdministradoraFidelidade, the card administrator id, but
    ''' against the AdministradoraCartao table. The same DsChave value therefore removes a row from
    ''' a different table depending on which method handles it.
    ''' </summary>
    Private Function _excluirAdministradoraCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AdministradoraCartaoBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AdministradoraCartaoBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_ADMINISTRADORA_CARTAO As String = chave(0)

            Dim AdministradoraCartao As AdministradoraCartaoBO = BPLocal._obter(iD_ADMINISTRADORA_CARTAO)

            BOLocal = AdministradoraCartao
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AdministradoraCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-part key of client id, then advance number. "30;2" deletes advance 2 of client 30 if it
    ''' is present locally.
    ''' </summary>
    Private Function _excluirAdiantamentoClienteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AdiantamentoClienteBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AdiantamentoClienteBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_CLIENTE As String = chave(0)
            Dim AD_NU_ADIANTAMENTO As String = chave(1)

            Dim AdiantamentoCliente As AdiantamentoClienteBO = BPLocal._obter(iD_CLIENTE, AD_NU_ADIANTAMENTO)

            BOLocal = AdiantamentoCliente
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AdiantamentoCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Four-part key: client, company, purpose type and master invoice id, in that order. A
    ''' three-part key throws at chave(3) and is reported with this table's name.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraNotaSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AcumuloFidelidadeAdministradoraNotaSaidaBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AcumuloFidelidadeAdministradoraNotaSaidaBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_CLIENTE As String = chave(0)
            Dim iD_EMPRESA As String = chave(1)
            Dim tP_FINALIDADE As String = chave(2)
            Dim rA_ID_NOTA_FISCAL_MESTRE As String = chave(3)

            Dim AcumuloFidelidadeAdministradoraNotaSaida As AcumuloFidelidadeAdministradoraNotaSaidaBO = BPLocal._obter(iD_CLIENTE, iD_EMPRESA, tP_FINALIDADE, rA_ID_NOTA_FISCAL_MESTRE)

            BOLocal = AcumuloFidelidadeAdministradoraNotaSaida
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AcumuloFidelidadeAdministradoraNotaSaida", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Five-part key, the longest in this class: client, company, competence date, origin sequence
    ''' and origin type. The date stays text and is handed to _obter as received.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraCupomFiscalLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AcumuloFidelidadeAdministradoraCupomFiscalBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AcumuloFidelidadeAdministradoraCupomFiscalBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_CLIENTE As String = chave(0)
            Dim iD_EMPRESA As String = chave(1)
            Dim dT_COMPETENCIA As String = chave(2)
            Dim cO_SEQUENCIAL_ORIGEM As String = chave(3)
            Dim tP_ORIGEM As String = chave(4)

            Dim AcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO = BPLocal._obter(iD_CLIENTE, iD_EMPRESA, dT_COMPETENCIA, cO_SEQUENCIAL_ORIGEM, tP_ORIGEM)

            ' As in the other methods, a Nothing result skips the local delete but still falls
            ' through to the server cleanup below.
            BOLocal = AcumuloFidelidadeAdministradoraCupomFiscal
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AcumuloFidelidadeAdministradoraCupomFiscal", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Three-part key: client, company and NU_SEQUENCIAL_WEB_ABASTE. For "3;1;44", _obter receives
    ''' ("3", "1", "44").
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraAbastecimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AcumuloFidelidadeAdministradoraAbastecimentoBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AcumuloFidelidadeAdministradoraAbastecimentoBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_CLIENTE As String = chave(0)
            Dim iD_EMPRESA As String = chave(1)
            Dim nU_SEQUENCIAL_WEB_ABASTE As String = chave(2)

            Dim AcumuloFidelidadeAdministradoraAbastecimento As AcumuloFidelidadeAdministradoraAbastecimentoBO = BPLocal._obter(iD_CLIENTE, iD_EMPRESA, nU_SEQUENCIAL_WEB_ABASTE)

            BOLocal = AcumuloFidelidadeAdministradoraAbastecimento
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AcumuloFidelidadeAdministradoraAbastecimento", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-part key of client and company, so DsChave "6;1" reaches _obter as ("6", "1"). Failure
    ''' handling matches the other methods, and the table name in the event message identifies which
    ''' deletion failed.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BPLocal As New AcumuloFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            Dim BOLocal As New AcumuloFidelidadeAdministradoraBO(LocalBDados)
            Dim chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iD_CLIENTE As String = chave(0)
            Dim iD_EMPRESA As String = chave(1)

            Dim AcumuloFidelidadeAdministradora As AcumuloFidelidadeAdministradoraBO = BPLocal._obter(iD_CLIENTE, iD_EMPRESA)

            BOLocal = AcumuloFidelidadeAdministradora
            If Not BOLocal Is Nothing Then
                BOLocal.DefinirBDados(LocalBDados)
                BOLocal._consultar()
                BOLocal.IcSincronizando = True
                BOLocal._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The message text is the only thing that distinguishes this table's errors in the
            ' progress event; the log entry itself uses the shared Sincronizacao category.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AcumuloFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
