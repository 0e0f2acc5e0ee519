' Copies single records from the server database into the local database, with one method per
' table, each driven by a pending synchronization entry in SincronizacaoBO. Every method splits
' the entry's semicolon-separated DsChave into key parts in a fixed order and reads the matching
' object from the server through its BP class. It then rebinds that object to Me.LocalBDados,
' saves it, and removes the server-side entry with _excluirSincronizacaoServidor. Any failure
' raises Andamento with AndamentoProcessamento.Erro, is logged with LogErrosEmTxt and returns
' False, except that messages reporting a closed or remotely cancelled connection are rethrown.
' The receipt method adds a recovery path when the failure mentions the ChequeTroco table.
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Receives one ProdutoIntegracao row, keyed by product and integration code. Returns True once
    ''' the entry is handled, including when the server no longer has the row. Returns False when a
    ''' non-connection error was caught.
    ''' </summary>
    Private Function _receberProdutoIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProduto As String
            Dim CdIntegracao As String
            Dim ProdutoIntegracaoBPServidor As ProdutoIntegracaoBP = New ProdutoIntegracaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProdutoIntegracaoBPLocal As ProdutoIntegracaoBP = New ProdutoIntegracaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProdutoIntegracaoBOLocal As ProdutoIntegracaoBO = Nothing
            ProdutoIntegracaoBOLocal = New ProdutoIntegracaoBO(Me.LocalBDados)

            ' DsChave holds the key parts in a fixed order separated by ';'. Example: "P10;INT3"
            ' yields CdProduto "P10" and CdIntegracao "INT3", and extra parts are ignored. A key
            ' with no ';' makes DsChave(1) throw IndexOutOfRangeException, which the Catch turns
            ' into False, leaving the entry on the server.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProduto = DsChave(0)
            CdIntegracao = DsChave(1)

            ' _obter may return Nothing when the server has no matching row. That case skips the
            ' save but still falls through to deleting the entry and returning True.
            Dim ProdutoIntegracaoBO As ProdutoIntegracaoBO = ProdutoIntegracaoBPServidor._obter(CdProduto, CdIntegracao)

            If ProdutoIntegracaoBO IsNot Nothing Then
                ' The flag is set before rebinding and saving, so the object carries
                ' IcSincronizando = True when _salvar runs.
                ProdutoIntegracaoBO.IcSincronizando = True
                ' The object was read through the server BP; DefinirBDados hands it Me.LocalBDados
                ' before _salvar is called on it.
                ProdutoIntegracaoBO.DefinirBDados(Me.LocalBDados)
                ProdutoIntegracaoBO._salvar()
            End If

            ' Deletion comes only after the save. If _obter or _salvar throws, control jumps to
            ' the Catch, this line is skipped and the entry stays on the server for a later run.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' QtRegistroProcessado and QtTotalDeRegistro are used nowhere else in the method; they
            ' only feed this progress event so listeners can place the error within the overall
            ' count.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection loss is recognized only by substring search in the message text, so a
            ' differently worded message falls to the Return False branch. Rethrowing lets a lost
            ' connection reach the caller instead of being reported as one failed record.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                ' Other errors are absorbed: the record is reported and logged, and False tells
                ' the caller this entry was not applied.
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive sequence as the other methods, for ProdutoPermitidoCentroDeCustoCliente, whose
    ''' key has four parts.
    ''' </summary>
    Private Function _receberProdutoPermitidoCentroDeCustoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProduto As String
            Dim CdCentroCustoCliente As String
            Dim CdClientePagador As String
            Dim NoPosicao As String
            Dim ProdutoPermitidoCentroDeCustoClienteBPServidor As ProdutoPermitidoCentroDeCustoClienteBP = New ProdutoPermitidoCentroDeCustoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProdutoPermitidoCentroDeCustoClienteBPLocal As ProdutoPermitidoCentroDeCustoClienteBP = New ProdutoPermitidoCentroDeCustoClienteBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProdutoPermitidoCentroDeCustoClienteBOLocal As ProdutoPermitidoCentroDeCustoClienteBO = Nothing
            ProdutoPermitidoCentroDeCustoClienteBOLocal = New ProdutoPermitidoCentroDeCustoClienteBO(Me.LocalBDados)

            ' Expected order is product;cost center;paying client;position. Example: "7;CC2;900;1"
            ' gives CdProduto "7", CdCentroCustoCliente "CC2", CdClientePagador "900" and
            ' NoPosicao "1". Fewer than four parts throws, so the entry is kept and False is
            ' returned.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProduto = DsChave(0)
            CdCentroCustoCliente = DsChave(1)
            CdClientePagador = DsChave(2)
            NoPosicao = DsChave(3)

            ' All four parts are passed to _obter as strings, in the same order they were split.
            Dim ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO = ProdutoPermitidoCentroDeCustoClienteBPServidor._obter(CdProduto, CdCentroCustoCliente, CdClientePagador, NoPosicao)

            If ProdutoPermitidoCentroDeCustoClienteBO IsNot Nothing Then
                ProdutoPermitidoCentroDeCustoClienteBO.IcSincronizando = True
                ProdutoPermitidoCentroDeCustoClienteBO.DefinirBDados(Me.LocalBDados)
                ProdutoPermitidoCentroDeCustoClienteBO._salvar()
            End If

            ' This point is reached only after a successful save or a Nothing result from the
            ' server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoPermitidoCentroDeCustoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one ProdutoProgramaFidelidadeAdministradora row, keyed by product, incentive
    ''' program and card administrator.
    ''' </summary>
    Private Function _receberProdutoProgramaFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProduto As String
            Dim CdProgramaIncentivo As String
            Dim CdAdministradoraCartao As String
            Dim ProdutoProgramaFidelidadeAdministradoraBPServidor As ProdutoProgramaFidelidadeAdministradoraBP = New ProdutoProgramaFidelidadeAdministradoraBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProdutoProgramaFidelidadeAdministradoraBPLocal As ProdutoProgramaFidelidadeAdministradoraBP = New ProdutoProgramaFidelidadeAdministradoraBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProdutoProgramaFidelidadeAdministradoraBOLocal As ProdutoProgramaFidelidadeAdministradoraBO = Nothing
            ProdutoProgramaFidelidadeAdministradoraBOLocal = New ProdutoProgramaFidelidadeAdministradoraBO(Me.LocalBDados)

            ' Example: "5;PG1;AD9" gives CdProduto "5", CdProgramaIncentivo "PG1" and
            ' CdAdministradoraCartao "AD9". A key with only two parts fails at DsChave(2).
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProduto = DsChave(0)
            CdProgramaIncentivo = DsChave(1)
            CdAdministradoraCartao = DsChave(2)

            Dim ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO = ProdutoProgramaFidelidadeAdministradoraBPServidor._obter(CdProduto, CdProgramaIncentivo, CdAdministradoraCartao)

            If ProdutoProgramaFidelidadeAdministradoraBO IsNot Nothing Then
                ProdutoProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                ProdutoProgramaFidelidadeAdministradoraBO.DefinirBDados(Me.LocalBDados)
                ProdutoProgramaFidelidadeAdministradoraBO._salvar()
            End If

            ' Same ordering rule: the server entry is removed only when nothing above threw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one ProdutoTerminal row, keyed by product and financial terminal.
    ''' </summary>
    Private Function _receberProdutoTerminal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProduto As String
            Dim CdTerminalFinanceiro As String
            Dim ProdutoTerminalBPServidor As ProdutoTerminalBP = New ProdutoTerminalBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProdutoTerminalBPLocal As ProdutoTerminalBP = New ProdutoTerminalBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProdutoTerminalBOLocal As ProdutoTerminalBO = Nothing
            ProdutoTerminalBOLocal = New ProdutoTerminalBO(Me.LocalBDados)

            ' Example: "12;T04" gives CdProduto "12" and CdTerminalFinanceiro "T04".
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProduto = DsChave(0)
            CdTerminalFinanceiro = DsChave(1)

            ' A Nothing result means nothing is written locally, yet the entry is still cleared
            ' below.
            Dim ProdutoTerminalBO As ProdutoTerminalBO = ProdutoTerminalBPServidor._obter(CdProduto, CdTerminalFinanceiro)

            If ProdutoTerminalBO IsNot Nothing Then
                ProdutoTerminalBO.IcSincronizando = True
                ProdutoTerminalBO.DefinirBDados(Me.LocalBDados)
                ProdutoTerminalBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoTerminal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one ProdutoTransferencia row, keyed by product, supplier and card operator.
    ''' </summary>
    Private Function _receberProdutoTransferencia(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProduto As String
            Dim CdFornecedor As String
            Dim CdOperadoraCartao As String
            Dim ProdutoTransferenciaBPServidor As ProdutoTransferenciaBP = New ProdutoTransferenciaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProdutoTransferenciaBPLocal As ProdutoTransferenciaBP = New ProdutoTransferenciaBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProdutoTransferenciaBOLocal As ProdutoTransferenciaBO = Nothing
            ProdutoTransferenciaBOLocal = New ProdutoTransferenciaBO(Me.LocalBDados)

            ' Example: "3;F20;OP1" gives CdProduto "3", CdFornecedor "F20" and CdOperadoraCartao
            ' "OP1". Missing parts throw inside the Try and yield False.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProduto = DsChave(0)
            CdFornecedor = DsChave(1)
            CdOperadoraCartao = DsChave(2)

            Dim ProdutoTransferenciaBO As ProdutoTransferenciaBO = ProdutoTransferenciaBPServidor._obter(CdProduto, CdFornecedor, CdOperadoraCartao)

            If ProdutoTransferenciaBO IsNot Nothing Then
                ProdutoTransferenciaBO.IcSincronizando = True
                ProdutoTransferenciaBO.DefinirBDados(Me.LocalBDados)
                ProdutoTransferenciaBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoTransferencia", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one ProdutoTransportador row, identified by the product code alone.
    ''' </summary>
    Private Function _receberProdutoTransportador(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProduto As String
            Dim ProdutoTransportadorBPServidor As ProdutoTransportadorBP = New ProdutoTransportadorBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProdutoTransportadorBPLocal As ProdutoTransportadorBP = New ProdutoTransportadorBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProdutoTransportadorBOLocal As ProdutoTransportadorBO = Nothing
            ProdutoTransportadorBOLocal = New ProdutoTransportadorBO(Me.LocalBDados)

            ' Only DsChave(0) is read, so a key without ';' works here and any further parts are
            ' ignored.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProduto = DsChave(0)

            Dim ProdutoTransportadorBO As ProdutoTransportadorBO = ProdutoTransportadorBPServidor._obter(CdProduto)

            If ProdutoTransportadorBO IsNot Nothing Then
                ProdutoTransportadorBO.IcSincronizando = True
                ProdutoTransportadorBO.DefinirBDados(Me.LocalBDados)
                ProdutoTransportadorBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProdutoTransportador", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one ProgramaFidelidadeAdministradora row. Unlike the product tables above, its key
    ''' starts with the incentive program rather than a product.
    ''' </summary>
    Private Function _receberProgramaFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdProgramaIncentivo As String
            Dim CdAdministradoraCartao As String
            Dim ProgramaFidelidadeAdministradoraBPServidor As ProgramaFidelidadeAdministradoraBP = New ProgramaFidelidadeAdministradoraBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ProgramaFidelidadeAdministradoraBPLocal As ProgramaFidelidadeAdministradoraBP = New ProgramaFidelidadeAdministradoraBP(Me.LocalBDados, Me.usuarioVO)
            Dim ProgramaFidelidadeAdministradoraBOLocal As ProgramaFidelidadeAdministradoraBO = Nothing
            ProgramaFidelidadeAdministradoraBOLocal = New ProgramaFidelidadeAdministradoraBO(Me.LocalBDados)

            ' Example: "PG1;AD9" gives CdProgramaIncentivo "PG1" and CdAdministradoraCartao "AD9".
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdProgramaIncentivo = DsChave(0)
            CdAdministradoraCartao = DsChave(1)

            Dim ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO = ProgramaFidelidadeAdministradoraBPServidor._obter(CdProgramaIncentivo, CdAdministradoraCartao)

            If ProgramaFidelidadeAdministradoraBO IsNot Nothing Then
                ProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                ProgramaFidelidadeAdministradoraBO.DefinirBDados(Me.LocalBDados)
                ProgramaFidelidadeAdministradoraBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one Promocao row, keyed by promotion and media code.
    ''' </summary>
    Private Function _receberPromocao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdPromocao As String
            Dim CdMidia As String
            Dim PromocaoBPServidor As PromocaoBP = New PromocaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PromocaoBPLocal As PromocaoBP = New PromocaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim PromocaoBOLocal As PromocaoBO = Nothing
            PromocaoBOLocal = New PromocaoBO(Me.LocalBDados)

            ' Example: "PR8;M2" gives CdPromocao "PR8" and CdMidia "M2".
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdPromocao = DsChave(0)
            CdMidia = DsChave(1)

            Dim PromocaoBO As PromocaoBO = PromocaoBPServidor._obter(CdPromocao, CdMidia)

            If PromocaoBO IsNot Nothing Then
                PromocaoBO.IcSincronizando = True
                PromocaoBO.DefinirBDados(Me.LocalBDados)
                PromocaoBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Promocao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one Recebimento row, keyed by receipt code and cost center number. Its Catch can
    ''' also copy the related ChequeTroco row from the server when the failure message names that
    ''' table.
    ''' </summary>
    Private Function _receberRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Declared before the Try so the Catch can still reach the receipt object and its code
        ' during the ChequeTroco recovery.
        Dim RecebimentoBO As RecebimentoBO = Nothing
        Dim CdRecebimento As String
        Try
            Dim DsChave() As String
            Dim NoCentroCusto As String
            Dim RecebimentoBPServidor As RecebimentoBP = New RecebimentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim RecebimentoBPLocal As RecebimentoBP = New RecebimentoBP(Me.LocalBDados, Me.usuarioVO)
            ' This fresh local object is replaced by the server result a few steps later. If Split
            ' or _obter throws first, the Catch sees this object instead.
            RecebimentoBO = New RecebimentoBO(Me.LocalBDados)

            ' Example: "R100;2" gives CdRecebimento "R100" and NoCentroCusto "2".
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdRecebimento = DsChave(0)
            NoCentroCusto = DsChave(1)

            RecebimentoBO = RecebimentoBPServidor._obter(CdRecebimento, NoCentroCusto)

            If RecebimentoBO IsNot Nothing Then
                RecebimentoBO.IcSincronizando = True
                RecebimentoBO.DefinirBDados(Me.LocalBDados)
                RecebimentoBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Recebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Recovery runs only when the error text contains dbo.ChequeTroco and a receipt object
            ' exists. It redoes the local copy as three separate saves: receipt, then cheque, then
            ' receipt again.
            If ex.Message.IndexOf("dbo.ChequeTroco") > 0 Then
                If RecebimentoBO IsNot Nothing Then
                    Dim NoLanCcBancaria As Integer
                    ' The original bank entry number is kept so it can fetch the cheque and be
                    ' restored afterwards. Example: with NoLanCcBancaria 15, the receipt is saved
                    ' locally with 0, ChequeTroco (CdRecebimento, 15) is copied from the server,
                    ' and the receipt is then set back to 15 and updated.
                    NoLanCcBancaria = RecebimentoBO.NoLanCcBancaria
                    ' Zero replaces the bank entry number for the first local save only.
                    RecebimentoBO.NoLanCcBancaria = 0
                    RecebimentoBO.IcSincronizando = True
                    RecebimentoBO.DefinirBDados(Me.LocalBDados)
                    ' This first save puts the receipt locally; the final step then calls _alterar
                    ' on the same object rather than _salvar.
                    RecebimentoBO._salvar()

                    Dim ChequeTrocoBPServidor As ChequeTrocoBP = New ChequeTrocoBP(Me.ServidorBDados, Me.usuarioVO)
                    ' The cheque is looked up with the saved number, not the zeroed one, using the
                    ' receipt code split from DsChave.
                    Dim ChequeTrocoBO As ChequeTrocoBO = ChequeTrocoBPServidor._obter(CdRecebimento, NoLanCcBancaria)
                    ' If the server has no such cheque, the receipt is still restored to its
                    ' original number below.
                    If ChequeTrocoBO IsNot Nothing Then
                        ChequeTrocoBO.IcSincronizando = True
                        ChequeTrocoBO.DefinirBDados(Me.LocalBDados)
                        ChequeTrocoBO._salvar()
                    End If

                    RecebimentoBO.NoLanCcBancaria = NoLanCcBancaria
                    ' Restores the bank entry number on the local receipt after the cheque has
                    ' been written.
                    RecebimentoBO._alterar()
                End If
            End If
            ' Even after a successful recovery the method returns False (or rethrows), and the
            ' sync entry is not deleted in this pass. An exception thrown inside the recovery
            ' itself leaves the Catch and reaches the caller.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one RecebimentoCupom row, keyed by five parts: company, movement date, station,
    ''' fiscal coupon number and coupon movement sequence.
    ''' </summary>
    Private Function _receberRecebimentoCupom(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdEmpresa As String
            Dim DtMovimento As String
            Dim CdESTACAO As String
            Dim NuCUPOMFISCAL As String
            Dim CdSEQMOVIMENTOCUPOM As String
            Dim RecebimentoCupomBPServidor As RecebimentoCupomBP = New RecebimentoCupomBP(Me.ServidorBDados, Me.usuarioVO)
            Dim RecebimentoCupomBPLocal As RecebimentoCupomBP = New RecebimentoCupomBP(Me.LocalBDados, Me.usuarioVO)
            Dim RecebimentoCupomBOLocal As RecebimentoCupomBO = Nothing
            RecebimentoCupomBOLocal = New RecebimentoCupomBO(Me.LocalBDados)

            ' All five parts stay strings; DtMovimento is passed to _obter exactly as written in
            ' the key, without parsing. A key with fewer than five parts fails at the first
            ' missing index.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = DsChave(0)
            DtMovimento = DsChave(1)
            CdESTACAO = DsChave(2)
            NuCUPOMFISCAL = DsChave(3)
            CdSEQMOVIMENTOCUPOM = DsChave(4)

            Dim RecebimentoCupomBO As RecebimentoCupomBO = RecebimentoCupomBPServidor._obter(CdEmpresa, DtMovimento, CdESTACAO, NuCUPOMFISCAL, CdSEQMOVIMENTOCUPOM)

            If RecebimentoCupomBO IsNot Nothing Then
                RecebimentoCupomBO.IcSincronizando = True
                RecebimentoCupomBO.DefinirBDados(Me.LocalBDados)
                ' This is the one save in this document called with an argument, False; the other
                ' methods call _salvar with none.
                RecebimentoCupomBO._salvar(False)
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoCupom", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one RecebimentoDeReceita row, keyed by receipt code, installment type and
    ''' installment number.
    ''' </summary>
    Private Function _receberRecebimentoDeReceita(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim DsChave() As String
            Dim CdRecebimento As String
            Dim NoTipoParcela As String
            Dim NoParcela As String
            Dim RecebimentoDeReceitaBPServidor As RecebimentoDeReceitaBP = New RecebimentoDeReceitaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim RecebimentoDeReceitaBPLocal As RecebimentoDeReceitaBP = New RecebimentoDeReceitaBP(Me.LocalBDados, Me.usuarioVO)
            Dim RecebimentoDeReceitaBOLocal As RecebimentoDeReceitaBO = Nothing
            RecebimentoDeReceitaBOLocal = New RecebimentoDeReceitaBO(Me.LocalBDados)

            ' Example: "R100;1;3" gives CdRecebimento "R100", NoTipoParcela "1" and NoParcela "3".
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CdRecebimento = DsChave(0)
            NoTipoParcela = DsChave(1)
            NoParcela = DsChave(2)

            Dim RecebimentoDeReceitaBO As RecebimentoDeReceitaBO = RecebimentoDeReceitaBPServidor._obter(CdRecebimento, NoTipoParcela, NoParcela)

            If RecebimentoDeReceitaBO IsNot Nothing Then
                RecebimentoDeReceitaBO.IcSincronizando = True
                RecebimentoDeReceitaBO.DefinirBDados(Me.LocalBDados)
                RecebimentoDeReceitaBO._salvar()
            End If

            ' As in every method here, the entry is cleared only after the local save succeeded or
            ' the server had no row.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoDeReceita", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else
                Return False
            End If
        End Try
    End Function

End Class
