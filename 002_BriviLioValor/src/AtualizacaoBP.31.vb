' Copies single rows of several lookup tables from the server database into the local one, one row
' per pending synchronization entry. Each _receber function reads the row's key parts from the
' semicolon-separated DsChave of a SincronizacaoBO. It loads the row through a BP bound to
' ServidorBDados, points the returned BO at LocalBDados and saves it, then deletes the entry on
' the server with _excluirSincronizacaoServidor. They return True when the entry was handled and
' False after logging an error and raising Andamento. Two connection-loss messages are rethrown
' instead. ServidorBDados, LocalBDados and usuarioVO come from the shared state of the partial
' class.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.BancoDeDados
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
Imports DFe.Classes.Entidades
Imports DFe.Utils
Imports System.ServiceModel.Description
Imports System.IO.Compression
Imports BriviLio.Valor.DFe
Imports System.Drawing.Printing
Imports MDFe.Classes.v300.Consulta
Imports MDFe.Classes.v300.MDFe
Imports BriviLio.Valor.ValorWeb
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports NFe.Classes.Informacoes.Detalhe.Tributacao.Estadual
Imports BriviLio.Valor.Controlador.Enumeradores
Imports BriviLio.Valor.Comum.WebService._8._1.Boleto
Imports BriviLio.Valor.Comum.WebService.v1.Boleto
Imports BriviLio.Valor.Comum.WebService.v1.Boleto.Recebimento
Imports System.Net.Sockets
Imports BriviLio.Valor.ApiConsulta
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

#Region "receberTipoImportacaoVendaECF"
    ''' <summary>
    ''' Copies one TipoImportacaoVendaECF row, keyed by the first part of DsChave, from the server
    ''' to the local database. QtTotalDeRegistro and QtRegistroProcessado are used only in the error
    ''' progress report. Returns True once the server entry is deleted, False on a handled error,
    ''' and rethrows on a lost connection.
    ''' </summary>
    Private Function _receberTipoImportacaoVendaECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO = Nothing
        Try

            ' The BP bound to ServidorBDados is the one that reads the row. The write goes through
            ' the BO itself after it is repointed below.
            Dim tipoImportacaoVendaECFBPServidor As New TipoImportacaoVendaECFBP(ServidorBDados, usuarioVO)
            Dim tipoImportacaoVendaECFBPLocal As New TipoImportacaoVendaECFBP(LocalBDados, usuarioVO)


            tipoImportacaoVendaECFBO = New TipoImportacaoVendaECFBO(LocalBDados)
            Dim CoTipoImportacaoVendaECF As String
            Dim vetChave() As String

            ' DsChave is split on semicolons and only the first part is read here. For example
            ' "12;" gives the key "12", and the extra empty part is ignored. An empty DsChave
            ' gives one empty key. A Nothing DsChave throws, lands in the Catch and returns False.
            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoImportacaoVendaECF = vetChave(0)
            ' The BO created just above is replaced by this result, so the value used from here on
            ' is whatever the server BP returns, possibly Nothing.
            tipoImportacaoVendaECFBO = tipoImportacaoVendaECFBPServidor._obter(CoTipoImportacaoVendaECF)

            ' Nothing means the server returned no row for this key. No save happens, but the
            ' entry is still deleted below and True is returned, so an entry whose row is missing
            ' is not left pending.
            If tipoImportacaoVendaECFBO IsNot Nothing Then

                ' The flag is set on the object before it is saved, so _salvar runs with it on.
                tipoImportacaoVendaECFBO.IcSincronizando = True
                ' Points the object at LocalBDados before _salvar, which is the step here that
                ' sends the save to the local database.
                tipoImportacaoVendaECFBO.DefinirBDados(LocalBDados)
                tipoImportacaoVendaECFBO._salvar()

            End If

            ' The delete comes after the save. If the read or the save throws, this call is
            ' skipped and the entry stays on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            ' Reports the failure with the processed and total counts, using a title that names
            ' the table being received.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoImportacaoVendaECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            ' The error is written to the text log under Sincronizacao, whatever the decision
            ' below.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only two message texts are treated as fatal: one for a closed connection and one for
            ' a connection forcibly cancelled by the remote host. The test is a substring search
            ' on ex.Message, so any other wording falls through to False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Passes a lost connection up to the caller instead of reporting it as one failed
                ' record.
                Throw ex
            Else
                ' Any other error counts as a failed record. The server entry is kept because the
                ' delete above was not reached.
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoImposto"
    ''' <summary>
    ''' Same receive flow for a TipoImposto row keyed by the first DsChave part. The row is read
    ''' from the server, saved locally with IcSincronizando on, and then the server entry is
    ''' deleted.
    ''' </summary>
    Private Function _receberTipoImposto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoImpostoBO As TipoImpostoBO = Nothing
        Try

            Dim tipoImpostoBPServidor As New TipoImpostoBP(ServidorBDados, usuarioVO)
            Dim tipoImpostoBPLocal As New TipoImpostoBP(LocalBDados, usuarioVO)


            tipoImpostoBO = New TipoImpostoBO(LocalBDados)
            Dim CoTipoImposto As String
            Dim vetChave() As String

            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoImposto = vetChave(0)
            ' A key missing on the server gives Nothing, which skips the save but still leads to
            ' the delete and True.
            tipoImpostoBO = tipoImpostoBPServidor._obter(CoTipoImposto)

            If tipoImpostoBO IsNot Nothing Then

                tipoImpostoBO.IcSincronizando = True
                tipoImpostoBO.DefinirBDados(LocalBDados)
                tipoImpostoBO._salvar()

            End If

            ' Reached only after a successful save or a missing row, never after an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoImposto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same two fatal connection messages as the other receivers. Everything else is
            ' logged, reported and returned as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoIntegracao"
    ''' <summary>
    ''' Receives one TipoIntegracao row from the server into the local database, keyed by the first
    ''' DsChave part, with the same return rules: True after the delete, False on a logged error,
    ''' rethrow on a lost connection.
    ''' </summary>
    Private Function _receberTipoIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoIntegracaoBO As TipoIntegracaoBO = Nothing
        Try

            Dim tipoIntegracaoBPServidor As New TipoIntegracaoBP(ServidorBDados, usuarioVO)
            Dim tipoIntegracaoBPLocal As New TipoIntegracaoBP(LocalBDados, usuarioVO)


            tipoIntegracaoBO = New TipoIntegracaoBO(LocalBDados)
            Dim CoTipoIntegracao As String
            Dim vetChave() As String

            ' Only vetChave(0) is used. An entry without any semicolon still works, because Split
            ' then returns the whole string as the single part.
            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoIntegracao = vetChave(0)
            tipoIntegracaoBO = tipoIntegracaoBPServidor._obter(CoTipoIntegracao)

            If tipoIntegracaoBO IsNot Nothing Then

                tipoIntegracaoBO.IcSincronizando = True
                ' Repointing to LocalBDados must come before _salvar so the save targets the local
                ' database.
                tipoIntegracaoBO.DefinirBDados(LocalBDados)
                tipoIntegracaoBO._salvar()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The rethrow branch leaves the server entry in place, as does the False branch.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoKardex"
    ''' <summary>
    ''' Receives one TipoKardex row by its single key from the first DsChave part, saving it locally
    ''' and then clearing the server entry.
    ''' </summary>
    Private Function _receberTipoKardex(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoKardexBO As TipoKardexBO = Nothing
        Try

            Dim tipoKardexBPServidor As New TipoKardexBP(ServidorBDados, usuarioVO)
            Dim tipoKardexBPLocal As New TipoKardexBP(LocalBDados, usuarioVO)


            tipoKardexBO = New TipoKardexBO(LocalBDados)
            Dim CoTipoKardex As String
            Dim vetChave() As String

            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoKardex = vetChave(0)
            ' Lookup is done on the server connection. The local BP above takes no part in this
            ' flow.
            tipoKardexBO = tipoKardexBPServidor._obter(CoTipoKardex)

            If tipoKardexBO IsNot Nothing Then

                tipoKardexBO.IcSincronizando = True
                tipoKardexBO.DefinirBDados(LocalBDados)
                ' The save runs with IcSincronizando set and the local connection assigned, in
                ' that order.
                tipoKardexBO._salvar()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoKardex", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss detection relies on exact message text, as in the other receivers.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoLancamentoFluxoCaixa"
    ''' <summary>
    ''' Receives one TipoLancamentoFluxoCaixa row, whose key has two parts: a CoTipoMovimentoKardex
    ''' and a CoTipoKardex. They are taken in that order from DsChave.
    ''' </summary>
    Private Function _receberTipoLancamentoFluxoCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO = Nothing
        Try

            Dim tipoLancamentoFluxoCaixaBPServidor As New TipoLancamentoFluxoCaixaBP(ServidorBDados, usuarioVO)
            Dim tipoLancamentoFluxoCaixaBPLocal As New TipoLancamentoFluxoCaixaBP(LocalBDados, usuarioVO)


            tipoLancamentoFluxoCaixaBO = New TipoLancamentoFluxoCaixaBO(LocalBDados)
            Dim CoTipoMovimentoKardex As String
            Dim CoTipoKardex As String

            Dim vetChave() As String

            ' The part order matters: for DsChave "3;7", CoTipoMovimentoKardex is "3" and
            ' CoTipoKardex is "7", and _obter receives them in that order. A DsChave with no
            ' semicolon, such as "3", makes vetChave(1) throw IndexOutOfRangeException. That is
            ' caught, logged, and returns False with the entry kept.
            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoMovimentoKardex = vetChave(0)
            CoTipoKardex = vetChave(1)

            ' A Nothing result for this key pair skips the save, but the entry is still deleted.
            tipoLancamentoFluxoCaixaBO = tipoLancamentoFluxoCaixaBPServidor._obter(CoTipoMovimentoKardex, CoTipoKardex)

            If tipoLancamentoFluxoCaixaBO IsNot Nothing Then

                tipoLancamentoFluxoCaixaBO.IcSincronizando = True
                tipoLancamentoFluxoCaixaBO.DefinirBDados(LocalBDados)
                tipoLancamentoFluxoCaixaBO._salvar()

            End If

            ' Deleted only after the local save succeeded or the row was absent on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoLancamentoFluxoCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A failure on a malformed key is not one of the two connection messages, so it
            ' returns False rather than rethrowing.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoLanCCBancaria"
    ''' <summary>
    ''' Receives one TipoLanCCBancaria row keyed by the first DsChave part, with the same
    ''' save-then-delete order and the same return rules.
    ''' </summary>
    Private Function _receberTipoLanCCBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoLanCCBancariaBO As TipoLanCCBancariaBO = Nothing
        Try

            Dim tipoLanCCBancariaBPServidor As New TipoLanCCBancariaBP(ServidorBDados, usuarioVO)
            Dim tipoLanCCBancariaBPLocal As New TipoLanCCBancariaBP(LocalBDados, usuarioVO)


            tipoLanCCBancariaBO = New TipoLanCCBancariaBO(LocalBDados)
            Dim CoTipoLanCCBancaria As String
            Dim vetChave() As String

            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoLanCCBancaria = vetChave(0)
            ' Read from the server connection. The object that comes back is then repointed and
            ' saved locally.
            tipoLanCCBancariaBO = tipoLanCCBancariaBPServidor._obter(CoTipoLanCCBancaria)

            If tipoLanCCBancariaBO IsNot Nothing Then

                tipoLanCCBancariaBO.IcSincronizando = True
                tipoLanCCBancariaBO.DefinirBDados(LocalBDados)
                tipoLanCCBancariaBO._salvar()

            End If

            ' Skipped when anything above throws, so a failed record's entry remains on the
            ' server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoLanCCBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoLogradouro"
    ''' <summary>
    ''' Receives one TipoLogradouro row keyed by the first DsChave part into the local database,
    ''' then clears the server entry.
    ''' </summary>
    Private Function _receberTipoLogradouro(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoLogradouroBO As TipoLogradouroBO = Nothing
        Try

            Dim tipoLogradouroBPServidor As New TipoLogradouroBP(ServidorBDados, usuarioVO)
            Dim tipoLogradouroBPLocal As New TipoLogradouroBP(LocalBDados, usuarioVO)


            tipoLogradouroBO = New TipoLogradouroBO(LocalBDados)
            Dim CoTipoLogradouro As String
            Dim vetChave() As String

            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoLogradouro = vetChave(0)
            ' Parts after the first are ignored, so "4;x" and "4" fetch the same row.
            tipoLogradouroBO = tipoLogradouroBPServidor._obter(CoTipoLogradouro)

            If tipoLogradouroBO IsNot Nothing Then

                ' The flag and the local connection are both set before the save.
                tipoLogradouroBO.IcSincronizando = True
                tipoLogradouroBO.DefinirBDados(LocalBDados)
                tipoLogradouroBO._salvar()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoLogradouro", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection-loss texts propagate. Other errors end as False after
            ' logging and the Andamento report.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoMovimentoKardex"
    ''' <summary>
    ''' Receives one TipoMovimentoKardex row keyed by the first DsChave part, saving it locally
    ''' before the server entry is deleted.
    ''' </summary>
    Private Function _receberTipoMovimentoKardex(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoMovimentoKardexBO As TipoMovimentoKardexBO = Nothing
        Try

            Dim tipoMovimentoKardexBPServidor As New TipoMovimentoKardexBP(ServidorBDados, usuarioVO)
            Dim tipoMovimentoKardexBPLocal As New TipoMovimentoKardexBP(LocalBDados, usuarioVO)


            tipoMovimentoKardexBO = New TipoMovimentoKardexBO(LocalBDados)
            Dim CoTipoMovimentoKardex As String
            Dim vetChave() As String

            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoMovimentoKardex = vetChave(0)
            ' The same single-part key also begins the two- and three-part keys of TipoNF,
            ' TipoRecebimento and TipoRecebimentoAceitoEmTipoVenda in this class.
            tipoMovimentoKardexBO = tipoMovimentoKardexBPServidor._obter(CoTipoMovimentoKardex)

            If tipoMovimentoKardexBO IsNot Nothing Then

                tipoMovimentoKardexBO.IcSincronizando = True
                tipoMovimentoKardexBO.DefinirBDados(LocalBDados)
                tipoMovimentoKardexBO._salvar()

            End If

            ' Deleting only after the save keeps the entry on the server whenever the local write
            ' fails.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoMovimentoKardex", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoNF"
    ''' <summary>
    ''' Receives one TipoNF row, whose key has two parts: CoTipoMovimentoKardex first, then
    ''' CoTipoNF.
    ''' </summary>
    Private Function _receberTipoNF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoNFBO As TipoNFBO = Nothing
        Try

            Dim tipoNFBPServidor As New TipoNFBP(ServidorBDados, usuarioVO)
            Dim tipoNFBPLocal As New TipoNFBP(LocalBDados, usuarioVO)


            tipoNFBO = New TipoNFBO(LocalBDados)
            Dim CoTipoMovimentoKardex As String
            Dim CoTipoNF As String

            Dim vetChave() As String

            ' For DsChave "1;55", CoTipoMovimentoKardex is "1" and CoTipoNF is "55". With fewer
            ' than two parts, vetChave(1) throws, and the Catch returns False.
            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoMovimentoKardex = vetChave(0)
            CoTipoNF = vetChave(1)

            ' The argument order given to _obter follows the order of the parts in DsChave.
            tipoNFBO = tipoNFBPServidor._obter(CoTipoMovimentoKardex, CoTipoNF)

            If tipoNFBO IsNot Nothing Then

                tipoNFBO.IcSincronizando = True
                tipoNFBO.DefinirBDados(LocalBDados)
                tipoNFBO._salvar()

            End If

            ' Runs for both a saved row and a row the server did not return.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoNF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoParametroEmpresaUsuaria"
    ''' <summary>
    ''' Receives one TipoParametroEmpresaUsuaria row keyed by the first DsChave part, with the same
    ''' flow and the same return rules.
    ''' </summary>
    Private Function _receberTipoParametroEmpresaUsuaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO = Nothing
        Try

            Dim tipoParametroEmpresaUsuariaBPServidor As New TipoParametroEmpresaUsuariaBP(ServidorBDados, usuarioVO)
            Dim tipoParametroEmpresaUsuariaBPLocal As New TipoParametroEmpresaUsuariaBP(LocalBDados, usuarioVO)


            tipoParametroEmpresaUsuariaBO = New TipoParametroEmpresaUsuariaBO(LocalBDados)
            Dim CoTipoParametroEmpresaUsuaria As String
            Dim vetChave() As String

            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoParametroEmpresaUsuaria = vetChave(0)
            ' Read from the server. Nothing skips the save, but the entry is still deleted.
            tipoParametroEmpresaUsuariaBO = tipoParametroEmpresaUsuariaBPServidor._obter(CoTipoParametroEmpresaUsuaria)

            If tipoParametroEmpresaUsuariaBO IsNot Nothing Then

                tipoParametroEmpresaUsuariaBO.IcSincronizando = True
                tipoParametroEmpresaUsuariaBO.DefinirBDados(LocalBDados)
                ' Saved locally with IcSincronizando on, after the object is pointed at
                ' LocalBDados.
                tipoParametroEmpresaUsuariaBO._salvar()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoParametroEmpresaUsuaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The two connection-loss texts are rethrown, and any other error returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoRecebimento"
    ''' <summary>
    ''' Receives one TipoRecebimento row, whose two-part key is CoTipoMovimentoKardex followed by
    ''' CoTipoRecebimento.
    ''' </summary>
    Private Function _receberTipoRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoRecebimentoBO As TipoRecebimentoBO = Nothing
        Try

            Dim tipoRecebimentoBPServidor As New TipoRecebimentoBP(ServidorBDados, usuarioVO)
            Dim tipoRecebimentoBPLocal As New TipoRecebimentoBP(LocalBDados, usuarioVO)


            tipoRecebimentoBO = New TipoRecebimentoBO(LocalBDados)
            Dim CoTipoMovimentoKardex As String
            Dim CoTipoRecebimento As String

            Dim vetChave() As String

            ' For DsChave "2;10", the parts are "2" and "10", in that order. A single-part DsChave
            ' throws on vetChave(1) and ends as False, keeping the entry.
            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoMovimentoKardex = vetChave(0)
            CoTipoRecebimento = vetChave(1)

            ' The key pair is passed to the server BP in the same order it was read.
            tipoRecebimentoBO = tipoRecebimentoBPServidor._obter(CoTipoMovimentoKardex, CoTipoRecebimento)

            If tipoRecebimentoBO IsNot Nothing Then

                tipoRecebimentoBO.IcSincronizando = True
                tipoRecebimentoBO.DefinirBDados(LocalBDados)
                tipoRecebimentoBO._salvar()

            End If

            ' Delete follows the save, so a failed save leaves the entry on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoRecebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

#Region "receberTipoRecebimentoAceitoEmTipoVenda"
    ''' <summary>
    ''' Receives one TipoRecebimentoAceitoEmTipoVenda row, whose key has three parts:
    ''' CoTipoMovimentoKardex, CoTipoRecebimento and NuTipoVenda.
    ''' </summary>
    Private Function _receberTipoRecebimentoAceitoEmTipoVenda(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim tipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO = Nothing
        Try

            Dim tipoRecebimentoAceitoEmTipoVendaBPServidor As New TipoRecebimentoAceitoEmTipoVendaBP(ServidorBDados, usuarioVO)
            Dim tipoRecebimentoAceitoEmTipoVendaBPLocal As New TipoRecebimentoAceitoEmTipoVendaBP(LocalBDados, usuarioVO)


            tipoRecebimentoAceitoEmTipoVendaBO = New TipoRecebimentoAceitoEmTipoVendaBO(LocalBDados)
            Dim CoTipoMovimentoKardex As String
            Dim CoTipoRecebimento As String
            Dim NuTipoVenda As String

            Dim vetChave() As String

            ' For DsChave "2;10;5", the three parts are "2", "10" and "5". NuTipoVenda stays a
            ' string, as it was split. With fewer than three parts, vetChave(2) throws, and the
            ' Catch logs it and returns False.
            vetChave = SincronizacaoBO.DsChave.Split(";"c)
            CoTipoMovimentoKardex = vetChave(0)
            CoTipoRecebimento = vetChave(1)
            NuTipoVenda = vetChave(2)

            ' All three parts go to _obter in DsChave order. A Nothing result skips the save but
            ' still deletes the entry.
            tipoRecebimentoAceitoEmTipoVendaBO = tipoRecebimentoAceitoEmTipoVendaBPServidor._obter(CoTipoMovimentoKardex, CoTipoRecebimento, NuTipoVenda)

            If tipoRecebimentoAceitoEmTipoVendaBO IsNot Nothing Then

                tipoRecebimentoAceitoEmTipoVendaBO.IcSincronizando = True
                tipoRecebimentoAceitoEmTipoVendaBO.DefinirBDados(LocalBDados)
                tipoRecebimentoAceitoEmTipoVendaBO._salvar()

            End If

            ' The last receiver here follows the same rule: the delete runs only when nothing
            ' above threw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoRecebimentoAceitoEmTipoVenda", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the closed-connection and remote-cancellation texts are rethrown. Every other
            ' failure returns False with the entry kept.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function
#End Region

End Class
