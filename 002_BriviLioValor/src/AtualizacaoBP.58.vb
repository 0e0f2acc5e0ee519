' Copies single records from the local database to the server database, with one method per table,
' each driven by one SincronizacaoBO queue entry. Each method splits the entry's DsChave on ';'
' into key fields and reads the record through a BP built on LocalBDados. It then sets
' IcSincronizando, rebinds the object to the server BP's BDados, saves it there, and calls
' _excluirSincronizacaoLocal with the entry's IdSincronizacao. The methods share LocalBDados,
' ServidorBDados and usuarioVO from the rest of the partial class, and they report failures
' through the Andamento event and a text log. Each returns True when the save and the queue
' removal both finish, returns False for other failures, and rethrows only when the message
' matches one of two connection-loss texts.
Imports System.Data.Common
Imports System.Math
Imports Npgsql

Imports BriviLio.Global

Imports BriviLio.Valor.Comum.Dados.BD
Imports BriviLio.Valor.Comum.Rede.Serial
Imports BriviLio.Valor.Comum.Rede.Serial.Arquivo
Imports BriviLio.Valor.Comum.Enumerador

Imports System.Windows.Forms

Partial Public Class AtualizacaoBP

#Region "declarações, propriedades e métodos estaticos(shared)"

#End Region

#Region "Sincronizar DataBase"


#Region "sincronizacaoBO"

#Region "RecebimentoFiscal"

    ''' <summary>
    ''' Sends one RecebimentoFiscal record, keyed by company and baixa code. QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only in the Andamento event raised on failure, so they never
    ''' change what is read or saved.
    ''' </summary>
    Private Function _enviarRecebimentoFiscal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoFiscalBPLocal As New RecebimentoFiscalBP(LocalBDados, usuarioVO)
            Dim RecebimentoFiscalBPServidor As New RecebimentoFiscalBP(ServidorBDados, usuarioVO)
            Dim RecebimentoFiscalBOServidor As New RecebimentoFiscalBO(RecebimentoFiscalBPServidor.BDados)

            Dim objRetorno As RecebimentoFiscalBO = Nothing
            ' DsChave holds the key fields joined by ';' in the order read below. For "1;25" this
            ' gives CdEmpresa "1" and CdBaixa "25". Extra segments such as a third one in "1;25;9"
            ' are ignored. A key with no ';' throws IndexOutOfRangeException at array(1), which
            ' the Catch turns into False.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdBaixa As String = array(1)

            ' The lookup runs against LocalBDados. The key parts stay strings here, so any
            ' conversion to column types happens inside _obter.
            objRetorno = RecebimentoFiscalBPLocal._obter(varCdEmpresa, varCdBaixa)

            ' The server-side variable now refers to the object loaded locally, so the object that
            ' gets saved on the server is the one read from the local database.
            RecebimentoFiscalBOServidor = objRetorno

            ' When the local lookup returns Nothing, nothing is sent. Execution still reaches the
            ' queue removal below, so an entry whose record no longer exists locally is discarded
            ' rather than kept.
            If Not RecebimentoFiscalBOServidor Is Nothing Then
                RecebimentoFiscalBOServidor.IcSincronizando = True
                ' DefinirBDados runs before _salvar so the save goes through the server BP's
                ' BDados and not the LocalBDados the record was read with.
                RecebimentoFiscalBOServidor.DefinirBDados(RecebimentoFiscalBPServidor.BDados)
                RecebimentoFiscalBOServidor._salvar()

            End If

            ' The queue entry is removed only after _salvar returned without throwing; a failed
            ' save jumps to the Catch and leaves the entry in place. If this removal itself
            ' throws, the method returns False even though the server already has the record.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The failure is reported with the current counters, the table name and the exception
            ' message, tagged AndamentoProcessamento.Excecao, and then written to the
            ' "Sincronizacao" text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoFiscal", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only two messages escape as exceptions: a closed connection state and the TCP
            ' provider's forced cancellation by the remote host. The check is a plain substring
            ' search on ex.Message, so the same condition reported with different wording falls
            ' into the False branch.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                ' Every other failure, including a malformed DsChave or a rejected save, becomes
                ' False instead of propagating.
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebimentoFiscalNotaSaida"

    ''' <summary>
    ''' Sends one RecebimentoFiscalNotaSaida record, identified by a four-part key of company,
    ''' model, series and note number.
    ''' </summary>
    Private Function _enviarRecebimentoFiscalNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoFiscalNotaSaidaBPLocal As New RecebimentoFiscalNotaSaidaBP(LocalBDados, usuarioVO)
            Dim RecebimentoFiscalNotaSaidaBPServidor As New RecebimentoFiscalNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim RecebimentoFiscalNotaSaidaBOServidor As New RecebimentoFiscalNotaSaidaBO(RecebimentoFiscalNotaSaidaBPServidor.BDados)

            Dim objRetorno As RecebimentoFiscalNotaSaidaBO = Nothing
            ' For "1;55;1;1234" the parts map to CdEmpresa "1", CdModelo "55", CdSerieNF "1" and
            ' NrNotaFiscal "1234". A key with only three parts fails at array(3) and ends as False
            ' through the Catch.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdModelo As String = array(1)
            Dim varCdSerieNF As String = array(2)
            Dim varNrNotaFiscal As String = array(3)

            ' All four parts go to _obter in the same order they were split, so the key's field
            ' order must match the parameter order here.
            objRetorno = RecebimentoFiscalNotaSaidaBPLocal._obter(varCdEmpresa, varCdModelo, varCdSerieNF, varNrNotaFiscal)

            RecebimentoFiscalNotaSaidaBOServidor = objRetorno

            If Not RecebimentoFiscalNotaSaidaBOServidor Is Nothing Then
                RecebimentoFiscalNotaSaidaBOServidor.IcSincronizando = True
                RecebimentoFiscalNotaSaidaBOServidor.DefinirBDados(RecebimentoFiscalNotaSaidaBPServidor.BDados)
                ' _salvar is called with no arguments here, writing through the server BDados set
                ' on the line above.
                RecebimentoFiscalNotaSaidaBOServidor._salvar()

            End If

            ' This runs whether or not a record was found, and only when nothing above threw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoFiscalNotaSaida", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A connection-loss message is rethrown; any other message falls through to False
            ' after being logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebimentoNotaSaida"

    ''' <summary>
    ''' Sends one RecebimentoNotaSaida record. The key layout matches the note-based one above, with
    ''' company, model, series and number, but it is read and saved through the RecebimentoNotaSaida
    ''' BP and BO.
    ''' </summary>
    Private Function _enviarRecebimentoNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoNotaSaidaBPLocal As New RecebimentoNotaSaidaBP(LocalBDados, usuarioVO)
            Dim RecebimentoNotaSaidaBPServidor As New RecebimentoNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim RecebimentoNotaSaidaBOServidor As New RecebimentoNotaSaidaBO(RecebimentoNotaSaidaBPServidor.BDados)

            Dim objRetorno As RecebimentoNotaSaidaBO = Nothing
            ' A key like "2;65;3;88" gives CdEmpresa "2", CdModelo "65", CdSerieNF "3" and
            ' NrNotaFiscal "88". An empty segment, as in "2;;3;88", passes an empty string for the
            ' model instead of failing here.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdModelo As String = array(1)
            Dim varCdSerieNF As String = array(2)
            Dim varNrNotaFiscal As String = array(3)

            objRetorno = RecebimentoNotaSaidaBPLocal._obter(varCdEmpresa, varCdModelo, varCdSerieNF, varNrNotaFiscal)

            RecebimentoNotaSaidaBOServidor = objRetorno

            If Not RecebimentoNotaSaidaBOServidor Is Nothing Then
                ' The flag is set on the locally loaded object before it is rebound and saved on
                ' the server.
                RecebimentoNotaSaidaBOServidor.IcSincronizando = True
                RecebimentoNotaSaidaBOServidor.DefinirBDados(RecebimentoNotaSaidaBPServidor.BDados)
                RecebimentoNotaSaidaBOServidor._salvar()

            End If

            ' Removing the queue entry is the last step before returning True, so a True result
            ' means both the server save and the removal completed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoNotaSaida", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same two connection-loss texts as the other methods. Keep all copies in step if the
            ' wording changes.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebimentoPeloECF"

    ''' <summary>
    ''' Sends one RecebimentoPeloECF record, whose five-part key mixes a date with store, ECF and
    ''' series codes.
    ''' </summary>
    Private Function _enviarRecebimentoPeloECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoPeloECFBPLocal As New RecebimentoPeloECFBP(LocalBDados, usuarioVO)
            Dim RecebimentoPeloECFBPServidor As New RecebimentoPeloECFBP(ServidorBDados, usuarioVO)
            Dim RecebimentoPeloECFBOServidor As New RecebimentoPeloECFBO(RecebimentoPeloECFBPServidor.BDados)

            Dim objRetorno As RecebimentoPeloECFBO = Nothing
            ' The order is company, baixa date, ECF store, ECF code and ECF series. For example,
            ' "1;2020-01-31;4;2;X" fills the five variables in that order. The date stays text
            ' exactly as written into DsChave, so its format must be one _obter accepts.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varDtBaixa As String = array(1)
            Dim varCdLojaECF As String = array(2)
            Dim varCdEcf As String = array(3)
            Dim varCdSerieEcf As String = array(4)

            ' Fewer than five parts throws before this call, so the local database is not queried
            ' at all for a short key.
            objRetorno = RecebimentoPeloECFBPLocal._obter(varCdEmpresa, varDtBaixa, varCdLojaECF, varCdEcf, varCdSerieEcf)

            RecebimentoPeloECFBOServidor = objRetorno

            If Not RecebimentoPeloECFBOServidor Is Nothing Then
                RecebimentoPeloECFBOServidor.IcSincronizando = True
                RecebimentoPeloECFBOServidor.DefinirBDados(RecebimentoPeloECFBPServidor.BDados)
                ' The save goes through the server BP's BDados set just above.
                RecebimentoPeloECFBOServidor._salvar()

            End If

            ' The queue entry is dropped even when the local record was not found, since that case
            ' skips only the save.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoPeloECF", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Any message other than the two matched texts reaches Return False below.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebimentoPorCaixa"

    ''' <summary>
    ''' Sends one RecebimentoPorCaixa record, keyed by company, baixa code and the cash-register
    ''' baixa code.
    ''' </summary>
    Private Function _enviarRecebimentoPorCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoPorCaixaBPLocal As New RecebimentoPorCaixaBP(LocalBDados, usuarioVO)
            Dim RecebimentoPorCaixaBPServidor As New RecebimentoPorCaixaBP(ServidorBDados, usuarioVO)
            Dim RecebimentoPorCaixaBOServidor As New RecebimentoPorCaixaBO(RecebimentoPorCaixaBPServidor.BDados)

            Dim objRetorno As RecebimentoPorCaixaBO = Nothing
            ' "1;25;3" yields CdEmpresa "1", CdBaixa "25" and CdBaixaCaixa "3". This is the same
            ' first two fields as RecebimentoFiscal plus a third.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdBaixa As String = array(1)
            Dim varCdBaixaCaixa As String = array(2)

            ' A two-part key such as "1;25" fails at array(2) before this lookup runs.
            objRetorno = RecebimentoPorCaixaBPLocal._obter(varCdEmpresa, varCdBaixa, varCdBaixaCaixa)

            RecebimentoPorCaixaBOServidor = objRetorno

            If Not RecebimentoPorCaixaBOServidor Is Nothing Then
                RecebimentoPorCaixaBOServidor.IcSincronizando = True
                RecebimentoPorCaixaBOServidor.DefinirBDados(RecebimentoPorCaixaBPServidor.BDados)
                RecebimentoPorCaixaBOServidor._salvar()

            End If

            ' Reached only after a successful save or a missing local record.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoPorCaixa", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A rethrow here ends this method without removing the queue entry.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebimentoPorLanCcBancaria"

    ''' <summary>
    ''' Sends one RecebimentoPorLanCcBancaria record, keyed by company, baixa code and bank-account
    ''' baixa code.
    ''' </summary>
    Private Function _enviarRecebimentoPorLanCcBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoPorLanCcBancariaBPLocal As New RecebimentoPorLanCcBancariaBP(LocalBDados, usuarioVO)
            Dim RecebimentoPorLanCcBancariaBPServidor As New RecebimentoPorLanCcBancariaBP(ServidorBDados, usuarioVO)
            Dim RecebimentoPorLanCcBancariaBOServidor As New RecebimentoPorLanCcBancariaBO(RecebimentoPorLanCcBancariaBPServidor.BDados)

            Dim objRetorno As RecebimentoPorLanCcBancariaBO = Nothing
            ' The third segment is CdBaixaCcBancaria; a key of "1;25;7" passes "1", "25" and "7"
            ' to _obter.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdBaixa As String = array(1)
            Dim varCdBaixaCcBancaria As String = array(2)

            objRetorno = RecebimentoPorLanCcBancariaBPLocal._obter(varCdEmpresa, varCdBaixa, varCdBaixaCcBancaria)

            RecebimentoPorLanCcBancariaBOServidor = objRetorno

            If Not RecebimentoPorLanCcBancariaBOServidor Is Nothing Then
                RecebimentoPorLanCcBancariaBOServidor.IcSincronizando = True
                RecebimentoPorLanCcBancariaBOServidor.DefinirBDados(RecebimentoPorLanCcBancariaBPServidor.BDados)
                ' IcSincronizando and DefinirBDados are set first, matching the order used for
                ' every table in this region.
                RecebimentoPorLanCcBancariaBOServidor._salvar()

            End If

            ' The queue entry is removed by its IdSincronizacao, not by the split key.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoPorLanCcBancaria", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The table name in the Andamento text above identifies which method failed; the
            ' rethrow decision is the same for every table.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebimentoPorLanCcPessoa"

    ''' <summary>
    ''' Sends one RecebimentoPorLanCcPessoa record, whose five-part key holds company, person,
    ''' posting date, company bank and posting number.
    ''' </summary>
    Private Function _enviarRecebimentoPorLanCcPessoa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebimentoPorLanCcPessoaBPLocal As New RecebimentoPorLanCcPessoaBP(LocalBDados, usuarioVO)
            Dim RecebimentoPorLanCcPessoaBPServidor As New RecebimentoPorLanCcPessoaBP(ServidorBDados, usuarioVO)
            Dim RecebimentoPorLanCcPessoaBOServidor As New RecebimentoPorLanCcPessoaBO(RecebimentoPorLanCcPessoaBPServidor.BDados)

            Dim objRetorno As RecebimentoPorLanCcPessoaBO = Nothing
            ' For "1;300;2021-05-10;2;17" the variables get "1", "300", "2021-05-10", "2" and "17"
            ' in declaration order. The date is passed as text, like DtBaixa in
            ' RecebimentoPeloECF.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdPessoa As String = array(1)
            Dim varDtLanCcPessoa As String = array(2)
            Dim varCdBancoEmpresa As String = array(3)
            Dim varNrLanCcPessoa As String = array(4)

            ' The five arguments follow the split order; swapping segments in DsChave would query
            ' a different record rather than fail.
            objRetorno = RecebimentoPorLanCcPessoaBPLocal._obter(varCdEmpresa, varCdPessoa, varDtLanCcPessoa, varCdBancoEmpresa, varNrLanCcPessoa)

            RecebimentoPorLanCcPessoaBOServidor = objRetorno

            If Not RecebimentoPorLanCcPessoaBOServidor Is Nothing Then
                RecebimentoPorLanCcPessoaBOServidor.IcSincronizando = True
                RecebimentoPorLanCcPessoaBOServidor.DefinirBDados(RecebimentoPorLanCcPessoaBPServidor.BDados)
                RecebimentoPorLanCcPessoaBOServidor._salvar()

            End If

            ' No check is made that the save changed anything on the server; absence of an
            ' exception is enough to remove the entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoPorLanCcPessoa", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A matched connection message propagates to the caller of this method.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "RecebivelCartao"

    ''' <summary>
    ''' Sends one RecebivelCartao record, keyed by company and card receivable code.
    ''' </summary>
    Private Function _enviarRecebivelCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RecebivelCartaoBPLocal As New RecebivelCartaoBP(LocalBDados, usuarioVO)
            Dim RecebivelCartaoBPServidor As New RecebivelCartaoBP(ServidorBDados, usuarioVO)
            Dim RecebivelCartaoBOServidor As New RecebivelCartaoBO(RecebivelCartaoBPServidor.BDados)

            Dim objRetorno As RecebivelCartaoBO = Nothing
            ' "1;900" yields CdEmpresa "1" and CdRecebivelCartao "900"; only two segments are
            ' read.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdRecebivelCartao As String = array(1)

            objRetorno = RecebivelCartaoBPLocal._obter(varCdEmpresa, varCdRecebivelCartao)

            RecebivelCartaoBOServidor = objRetorno

            If Not RecebivelCartaoBOServidor Is Nothing Then
                RecebivelCartaoBOServidor.IcSincronizando = True
                RecebivelCartaoBOServidor.DefinirBDados(RecebivelCartaoBPServidor.BDados)
                ' The save uses the server BDados set just before it.
                RecebivelCartaoBOServidor._salvar()

            End If

            ' Runs for both a saved record and a record missing locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebivelCartao", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "Receita"

    ''' <summary>
    ''' Sends one Receita record, keyed by company and receita code, with the same two-part layout
    ''' as RecebivelCartao.
    ''' </summary>
    Private Function _enviarReceita(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ReceitaBPLocal As New ReceitaBP(LocalBDados, usuarioVO)
            Dim ReceitaBPServidor As New ReceitaBP(ServidorBDados, usuarioVO)
            Dim ReceitaBOServidor As New ReceitaBO(ReceitaBPServidor.BDados)

            Dim objRetorno As ReceitaBO = Nothing
            ' "4;12" gives CdEmpresa "4" and CdReceita "12". A key of just "4" throws at array(1)
            ' and the method returns False.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varCdReceita As String = array(1)

            objRetorno = ReceitaBPLocal._obter(varCdEmpresa, varCdReceita)

            ReceitaBOServidor = objRetorno

            If Not ReceitaBOServidor Is Nothing Then
                ReceitaBOServidor.IcSincronizando = True
                ReceitaBOServidor.DefinirBDados(ReceitaBPServidor.BDados)
                ' The record goes out through the server BP's BDados set above.
                ReceitaBOServidor._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Receita", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection-loss texts are rethrown; everything else is logged and
            ' returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ReducaoZ"

    ''' <summary>
    ''' Sends one ReducaoZ record, keyed by company, movement date and ECF store.
    ''' </summary>
    Private Function _enviarReducaoZ(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ReducaoZBPLocal As New ReducaoZBP(LocalBDados, usuarioVO)
            Dim ReducaoZBPServidor As New ReducaoZBP(ServidorBDados, usuarioVO)
            Dim ReducaoZBOServidor As New ReducaoZBO(ReducaoZBPServidor.BDados)

            Dim objRetorno As ReducaoZBO = Nothing
            ' "1;2022-03-01;5" gives CdEmpresa "1", DtMovimento "2022-03-01" and CdLojaEcf "5",
            ' with the date kept as text for _obter.
            Dim array As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim varCdEmpresa As String = array(0)
            Dim varDtMovimento As String = array(1)
            Dim varCdLojaEcf As String = array(2)

            objRetorno = ReducaoZBPLocal._obter(varCdEmpresa, varDtMovimento, varCdLojaEcf)

            ReducaoZBOServidor = objRetorno

            If Not ReducaoZBOServidor Is Nothing Then
                ReducaoZBOServidor.IcSincronizando = True
                ReducaoZBOServidor.DefinirBDados(ReducaoZBPServidor.BDados)
                ' Unlike the other tables in this region, _salvar here is called with the argument
                ' False.
                ReducaoZBOServidor._salvar(False)

            End If

            ' As elsewhere, the queue entry is removed only after the save returned without
            ' throwing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ReducaoZ", ex.Message, AndamentoProcessamento.Excecao, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The same connection-loss check ends the ReducaoZ method; a match is rethrown and
            ' anything else returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region


#End Region


#End Region

End Class
