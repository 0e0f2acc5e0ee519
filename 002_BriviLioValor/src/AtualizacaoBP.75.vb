' Applies deletions received through synchronization to the local database, with one private
' function per table. Each function takes a SincronizacaoBO whose DsChave holds the record's key
' fields joined by semicolons. Every function follows the same path: split the key, look the
' record up with the table's BP _obter, and, if it is found, bind it to LocalBDados, reload it
' with _consultar, set IcSincronizando and call _excluir. After that,
' _excluirSincronizacaoServidor removes the synchronization entry by IdSincronizacao. True means
' the entry was handled; False means an exception was caught, raised through Andamento and written
' by LogErrosEmTxt.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

#Region "Propriedades"
#End Region

#Region "Métodos"

    ''' <summary>
    ''' Deletes the local RecebimentoNotaSaida row named by a four-field key. QtTotalDeRegistro and
    ''' QtRegistroProcessado are read only on the error path, where they feed the Andamento event,
    ''' so callers pass their batch counters here.
    ''' </summary>
    Private Function _excluirRecebimentoNotaSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iRecebimentoNotaSaidaBP As RecebimentoNotaSaidaBP = New RecebimentoNotaSaidaBP(LocalBDados, usuarioVO)
            Dim iRecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO = New RecebimentoNotaSaidaBO(LocalBDados)

            ' Split yields one element per semicolon-separated field. A key with fewer than four
            ' fields makes the indexing below throw IndexOutOfRangeException, which the Catch
            ' turns into a False result. Extra trailing fields are ignored.
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            ' Example: DsChave "1;345;2;987" gives iCdEmpresa "1", iCdNota "345", iCdSerie "2" and
            ' iCdCOO "987", passed to _obter in that order.
            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdNota As String = iArrChave(1)
            Dim iCdSerie As String = iArrChave(2)
            Dim iCdCOO As String = iArrChave(3)

            ' _obter returns Nothing when no local row matches. That case skips the deletion but
            ' still reaches _excluirSincronizacaoServidor, so an entry for a row that is already
            ' absent is cleared and counted as success.
            iRecebimentoNotaSaidaBO = iRecebimentoNotaSaidaBP._obter(iCdEmpresa, iCdNota, iCdSerie, iCdCOO)
            If iRecebimentoNotaSaidaBO IsNot Nothing Then
                ' The order matters. The object is bound to LocalBDados first so that _consultar
                ' reloads it from the local database, and IcSincronizando is set before _excluir
                ' so the flag is already on the object when the deletion runs.
                iRecebimentoNotaSaidaBO.DefinirBDados(LocalBDados)
                iRecebimentoNotaSaidaBO._consultar()
                iRecebimentoNotaSaidaBO.IcSincronizando = True
                iRecebimentoNotaSaidaBO._excluir()
            End If

            ' Runs only after the local deletion returned without throwing. If this call throws,
            ' the local row is already gone but the function returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' QtRegistroProcessado and QtTotalDeRegistro are passed unchanged so the listener can
            ' place the failure within the batch; ex.Message goes both to the event and to the log
            ' file.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as _excluirRecebimentoNotaSaidaLocal, applied to RecebimentoFiscalNotaSaida
    ''' with the same four-field key order: empresa, nota, serie, COO.
    ''' </summary>
    Private Function _excluirRecebimentoFiscalNotaSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iRecebimentoFiscalNotaSaidaBP As RecebimentoFiscalNotaSaidaBP = New RecebimentoFiscalNotaSaidaBP(LocalBDados, usuarioVO)
            Dim iRecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO = New RecebimentoFiscalNotaSaidaBO(LocalBDados)

            ' A key such as "1;345;2" lacks the fourth field, so iArrChave(3) throws. The method
            ' then reports and returns False without reaching the server entry.
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdNota As String = iArrChave(1)
            Dim iCdSerie As String = iArrChave(2)
            Dim iCdCOO As String = iArrChave(3)

            iRecebimentoFiscalNotaSaidaBO = iRecebimentoFiscalNotaSaidaBP._obter(iCdEmpresa, iCdNota, iCdSerie, iCdCOO)
            If iRecebimentoFiscalNotaSaidaBO IsNot Nothing Then
                iRecebimentoFiscalNotaSaidaBO.DefinirBDados(LocalBDados)
                iRecebimentoFiscalNotaSaidaBO._consultar()
                iRecebimentoFiscalNotaSaidaBO.IcSincronizando = True
                iRecebimentoFiscalNotaSaidaBO._excluir()
            End If

            ' Reached whether or not _obter found a row.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoFiscalNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the local RecebimentoFiscal row; its key has two fields, empresa and then the
    ''' recebimento fiscal code.
    ''' </summary>
    Private Function _excluirRecebimentoFiscalLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iRecebimentoFiscalBP As RecebimentoFiscalBP = New RecebimentoFiscalBP(LocalBDados, usuarioVO)
            Dim iRecebimentoFiscalBO As RecebimentoFiscalBO = New RecebimentoFiscalBO(LocalBDados)

            ' Example: "3;1200" gives iCdEmpresa "3" and iCdRecebimentoFiscal "1200"; a third
            ' field, if present, is ignored.
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdRecebimentoFiscal As String = iArrChave(1)

            iRecebimentoFiscalBO = iRecebimentoFiscalBP._obter(iCdEmpresa, iCdRecebimentoFiscal)
            If iRecebimentoFiscalBO IsNot Nothing Then
                iRecebimentoFiscalBO.DefinirBDados(LocalBDados)
                iRecebimentoFiscalBO._consultar()
                iRecebimentoFiscalBO.IcSincronizando = True
                iRecebimentoFiscalBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table name in the event text is the only thing that tells this failure apart
            ' from those of the sibling functions, since the log category is the same
            ' "Sincronizacao" for all.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Three-field key: empresa, recebimento de receita code, then sessao, all passed to _obter in
    ''' that order.
    ''' </summary>
    Private Function _excluirRecebimentoDeReceitaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iRecebimentoDeReceitaBP As RecebimentoDeReceitaBP = New RecebimentoDeReceitaBP(LocalBDados, usuarioVO)
            Dim iRecebimentoDeReceitaBO As RecebimentoDeReceitaBO = New RecebimentoDeReceitaBO(LocalBDados)

            ' Example: "1;50;7" gives iCdEmpresa "1", iCdRecebimentoDeReceita "50" and iCdSessao
            ' "7".
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdRecebimentoDeReceita As String = iArrChave(1)
            Dim iCdSessao As String = iArrChave(2)

            iRecebimentoDeReceitaBO = iRecebimentoDeReceitaBP._obter(iCdEmpresa, iCdRecebimentoDeReceita, iCdSessao)
            If iRecebimentoDeReceitaBO IsNot Nothing Then
                iRecebimentoDeReceitaBO.DefinirBDados(LocalBDados)
                iRecebimentoDeReceitaBO._consultar()
                iRecebimentoDeReceitaBO.IcSincronizando = True
                iRecebimentoDeReceitaBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoDeReceita", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the longest key in this group, five fields, in the order _obter expects: empresa, data
    ''' de movimento, caixa number, terminal, cupom number.
    ''' </summary>
    Private Function _excluirRecebimentoCupomLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iRecebimentoCupomBP As RecebimentoCupomBP = New RecebimentoCupomBP(LocalBDados, usuarioVO)
            Dim iRecebimentoCupomBO As RecebimentoCupomBO = New RecebimentoCupomBO(LocalBDados)

            ' Every field stays a String, so iDataMovimento is passed to _obter exactly as it
            ' appears in DsChave, with no date parsing here. A semicolon inside any field would
            ' shift all later fields one position.
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iDataMovimento As String = iArrChave(1)
            Dim iNumeroCaixa As String = iArrChave(2)
            Dim iTriTerminal As String = iArrChave(3)
            Dim iNumeroCupom As String = iArrChave(4)

            iRecebimentoCupomBO = iRecebimentoCupomBP._obter(iCdEmpresa, iDataMovimento, iNumeroCaixa, iTriTerminal, iNumeroCupom)
            If iRecebimentoCupomBO IsNot Nothing Then
                iRecebimentoCupomBO.DefinirBDados(LocalBDados)
                iRecebimentoCupomBO._consultar()
                iRecebimentoCupomBO.IcSincronizando = True
                iRecebimentoCupomBO._excluir()
            End If

            ' Removing the server entry after a missing cupom keeps the same entry from coming
            ' back on the next run.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoCupom", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-field key: empresa and recebimento code.
    ''' </summary>
    Private Function _excluirRecebimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iRecebimentoBP As RecebimentoBP = New RecebimentoBP(LocalBDados, usuarioVO)
            Dim iRecebimentoBO As RecebimentoBO = New RecebimentoBO(LocalBDados)

            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdRecebimento As String = iArrChave(1)

            ' A Nothing result skips straight to the server removal below.
            iRecebimentoBO = iRecebimentoBP._obter(iCdEmpresa, iCdRecebimento)
            If iRecebimentoBO IsNot Nothing Then
                iRecebimentoBO.DefinirBDados(LocalBDados)
                iRecebimentoBO._consultar()
                iRecebimentoBO.IcSincronizando = True
                iRecebimentoBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Recebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local Promocao by empresa and promocao code, following the same bind, reload, flag
    ''' and delete steps as the other functions.
    ''' </summary>
    Private Function _excluirPromocaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iPromocaoBP As PromocaoBP = New PromocaoBP(LocalBDados, usuarioVO)
            Dim iPromocaoBO As PromocaoBO = New PromocaoBO(LocalBDados)

            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdPromocao As String = iArrChave(1)

            ' When the promotion is missing locally, the server entry is still removed and True is
            ' returned.
            iPromocaoBO = iPromocaoBP._obter(iCdEmpresa, iCdPromocao)
            If iPromocaoBO IsNot Nothing Then
                iPromocaoBO.DefinirBDados(LocalBDados)
                iPromocaoBO._consultar()
                iPromocaoBO.IcSincronizando = True
                iPromocaoBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Promocao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-field key; the second field is passed to _obter as iProgramaFidelidadeAdministradora,
    ''' the code of the program row.
    ''' </summary>
    Private Function _excluirProgramaFidelidadeAdministradoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iProgramaFidelidadeAdministradoraBP As ProgramaFidelidadeAdministradoraBP = New ProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            Dim iProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO = New ProgramaFidelidadeAdministradoraBO(LocalBDados)

            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iProgramaFidelidadeAdministradora As String = iArrChave(1)

            iProgramaFidelidadeAdministradoraBO = iProgramaFidelidadeAdministradoraBP._obter(iCdEmpresa, iProgramaFidelidadeAdministradora)
            If iProgramaFidelidadeAdministradoraBO IsNot Nothing Then
                iProgramaFidelidadeAdministradoraBO.DefinirBDados(LocalBDados)
                iProgramaFidelidadeAdministradoraBO._consultar()
                iProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                iProgramaFidelidadeAdministradoraBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The only function here whose key has no empresa field; DsChave holds just the product code.
    ''' </summary>
    Private Function _excluirProdutoTransportadorLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iProdutoTransportadorBP As ProdutoTransportadorBP = New ProdutoTransportadorBP(LocalBDados, usuarioVO)
            Dim iProdutoTransportadorBO As ProdutoTransportadorBO = New ProdutoTransportadorBO(LocalBDados)

            ' Example: "789" splits into a one-element array, so iCdProduto is "789"; a key with
            ' more fields still uses only the first.
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdProduto As String = iArrChave(0)

            iProdutoTransportadorBO = iProdutoTransportadorBP._obter(iCdProduto)
            If iProdutoTransportadorBO IsNot Nothing Then
                iProdutoTransportadorBO.DefinirBDados(LocalBDados)
                iProdutoTransportadorBO._consultar()
                iProdutoTransportadorBO.IcSincronizando = True
                iProdutoTransportadorBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoTransportador", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Three-field key: empresa, produto, then the local de transferencia code.
    ''' </summary>
    Private Function _excluirProdutoTransferenciaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iProdutoTransferenciaBP As ProdutoTransferenciaBP = New ProdutoTransferenciaBP(LocalBDados, usuarioVO)
            Dim iProdutoTransferenciaBO As ProdutoTransferenciaBO = New ProdutoTransferenciaBO(LocalBDados)

            ' Example: "1;789;4" gives iCdEmpresa "1", iCdProduto "789" and iCdLocalTransferencia
            ' "4".
            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdProduto As String = iArrChave(1)
            Dim iCdLocalTransferencia As String = iArrChave(2)

            iProdutoTransferenciaBO = iProdutoTransferenciaBP._obter(iCdEmpresa, iCdProduto, iCdLocalTransferencia)
            If iProdutoTransferenciaBO IsNot Nothing Then
                iProdutoTransferenciaBO.DefinirBDados(LocalBDados)
                iProdutoTransferenciaBO._consultar()
                iProdutoTransferenciaBO.IcSincronizando = True
                iProdutoTransferenciaBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoTransferencia", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-field key of empresa and produto, unlike _excluirProdutoTransportadorLocal, which uses
    ''' the product alone.
    ''' </summary>
    Private Function _excluirProdutoTerminalLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iProdutoTerminalBP As ProdutoTerminalBP = New ProdutoTerminalBP(LocalBDados, usuarioVO)
            Dim iProdutoTerminalBO As ProdutoTerminalBO = New ProdutoTerminalBO(LocalBDados)

            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdProduto As String = iArrChave(1)

            ' The same product code may exist under several empresas, so both fields are needed to
            ' pick one local row.
            iProdutoTerminalBO = iProdutoTerminalBP._obter(iCdEmpresa, iCdProduto)
            If iProdutoTerminalBO IsNot Nothing Then
                iProdutoTerminalBO.DefinirBDados(LocalBDados)
                iProdutoTerminalBO._consultar()
                iProdutoTerminalBO.IcSincronizando = True
                iProdutoTerminalBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoTerminal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Three-field key: empresa, produto, then the program code.
    ''' </summary>
    Private Function _excluirProdutoProgramaFidelidadeAdministradoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim iProdutoProgramaFidelidadeAdministradoraBP As ProdutoProgramaFidelidadeAdministradoraBP = New ProdutoProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            Dim iProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO = New ProdutoProgramaFidelidadeAdministradoraBO(LocalBDados)

            Dim iArrChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim iCdEmpresa As String = iArrChave(0)
            Dim iCdProduto As String = iArrChave(1)
            Dim iProgramaFidelidadeAdministradora As String = iArrChave(2)

            ' The argument order must match the split order. Swapping iCdProduto and
            ' iProgramaFidelidadeAdministradora would look up a different row or none, and a
            ' missing row still leads to the server entry being removed.
            iProdutoProgramaFidelidadeAdministradoraBO = iProdutoProgramaFidelidadeAdministradoraBP._obter(iCdEmpresa, iCdProduto, iProgramaFidelidadeAdministradora)
            If iProdutoProgramaFidelidadeAdministradoraBO IsNot Nothing Then
                iProdutoProgramaFidelidadeAdministradoraBO.DefinirBDados(LocalBDados)
                iProdutoProgramaFidelidadeAdministradoraBO._consultar()
                iProdutoProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                iProdutoProgramaFidelidadeAdministradoraBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' When the deletion throws, _excluirSincronizacaoServidor is not called, because it
            ' sits after _excluir inside the same Try.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ProdutoProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

End Class
