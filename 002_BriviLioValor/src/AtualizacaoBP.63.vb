' Pushes single rows of several reference tables from the local database to the server database,
' one pending synchronization entry per call. Each method splits the entry's semicolon-separated
' key and loads the matching row through a business object bound to the local database. It then
' rebinds that object to the server database, saves it there, and finally deletes the local
' synchronization entry. Errors are reported through the Andamento event and the text log.
' Connection-loss errors are rethrown to the caller, while any other error makes the method return
' False.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Imports BriviLio.Valor.DFe
Imports BriviLio.ValorNFe
Imports BriviLio.Valor.OFX
Imports BoletoNet
Imports System.Data.Common

Partial Public Class AtualizacaoBP

#Region "Events"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Sends the TipoImportacaoVendaECF row named by the sync entry to the server. Returns True
    ''' when the row was saved, or was not found locally, and the entry was deleted. Returns False
    ''' on any other error, and the entry is then kept. The two counters are only passed to the
    ''' progress event on error.
    ''' </summary>
    Private Function _enviarTipoImportacaoVendaECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoImportacaoVendaECFLocal As TipoImportacaoVendaECFBO = Nothing
        Try
            ' Both business-process objects share the same user. The local one performs the
            ' lookup, and the server one is used only for its BDados, which becomes the save
            ' target.
            Dim TipoImportacaoVendaECFBpLocal As New TipoImportacaoVendaECFBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoImportacaoVendaECFBpServidor As New TipoImportacaoVendaECFBP(Me.ServidorBDados, Me.usuarioVO)

            TipoImportacaoVendaECFLocal = New TipoImportacaoVendaECFBO(TipoImportacaoVendaECFBpServidor.BDados)

            ' DsChave holds the key parts joined by ";", and only the first part is used here. For
            ' example, "7" and "7;x" both look up key "7".
            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' The lookup reads the local database. Nothing means the row is no longer there. In
            ' that case nothing is sent, but the entry is still deleted below.
            TipoImportacaoVendaECFLocal = TipoImportacaoVendaECFBpLocal._obter(valor)
            If TipoImportacaoVendaECFLocal IsNot Nothing Then
                ' The flag is set before the connection is swapped, so the object that gets saved
                ' carries it. Because DefinirBDados replaces the object's connection with the
                ' server's, _salvar writes the locally read values to the server instead of back
                ' to the local database.
                TipoImportacaoVendaECFLocal.IcSincronizando = True
                TipoImportacaoVendaECFLocal.DefinirBDados(TipoImportacaoVendaECFBpServidor.BDados)
                TipoImportacaoVendaECFLocal._salvar()
            End If



            ' Deletion runs only after the save returns. A failing save throws past this line, so
            ' the entry survives. Reaching this line means the row was either sent or absent
            ' locally.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' The error path reports the processed count, the total, status Erro and the exception
            ' text to listeners. It then appends the exception to the "Sincronizacao" text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoImportacaoVendaECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only two message texts are treated as fatal: a closed-connection message and a TCP
            ' provider message about a connection forcibly cancelled by the remote host. These
            ' leave the method as exceptions. Every other error, such as a failed save, is
            ' absorbed and reported as False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' Same single-key flow as the other senders, applied to TipoImposto.
    ''' </summary>
    Private Function _enviarTipoImposto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoImpostoLocal As TipoImpostoBO = Nothing
        Try
            Dim TipoImpostoBpLocal As New TipoImpostoBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoImpostoBpServidor As New TipoImpostoBP(Me.ServidorBDados, Me.usuarioVO)

            TipoImpostoLocal = New TipoImpostoBO(TipoImpostoBpServidor.BDados)

            ' Only the first key part matters. An entry "3" loads local TipoImposto key "3", and
            ' any extra parts are ignored.
            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            TipoImpostoLocal = TipoImpostoBpLocal._obter(valor)
            If TipoImpostoLocal IsNot Nothing Then
                TipoImpostoLocal.IcSincronizando = True
                TipoImpostoLocal.DefinirBDados(TipoImpostoBpServidor.BDados)
                ' The save uses the server connection set just above. If the local row was
                ' missing, this block is skipped and the method still succeeds.
                TipoImpostoLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' The event title names TipoImposto, so listeners can tell which table failed when
            ' several senders run.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoImposto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoIntegracao sender with a one-part key. It succeeds when the row is saved on the server
    ''' or missing locally.
    ''' </summary>
    Private Function _enviarTipoIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoIntegracaoLocal As TipoIntegracaoBO = Nothing
        Try
            Dim TipoIntegracaoBpLocal As New TipoIntegracaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoIntegracaoBpServidor As New TipoIntegracaoBP(Me.ServidorBDados, Me.usuarioVO)

            TipoIntegracaoLocal = New TipoIntegracaoBO(TipoIntegracaoBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' A local lookup that returns Nothing is not an error. The entry is deleted anyway and
            ' the method returns True.
            TipoIntegracaoLocal = TipoIntegracaoBpLocal._obter(valor)
            If TipoIntegracaoLocal IsNot Nothing Then
                TipoIntegracaoLocal.IcSincronizando = True
                TipoIntegracaoLocal.DefinirBDados(TipoIntegracaoBpServidor.BDados)
                TipoIntegracaoLocal._salvar()
            End If



            ' If _excluirSincronizacaoLocal itself throws after a successful save, the row is
            ' already on the server but the method returns False. That entry would then be
            ' processed again.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The match is a plain substring search on the message, so a connection error worded
            ' differently falls through and returns False instead of propagating.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoKardex sender with a one-part key. It reads from the local database and writes to the
    ''' server database.
    ''' </summary>
    Private Function _enviarTipoKardex(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoKardexLocal As TipoKardexBO = Nothing
        Try
            Dim TipoKardexBpLocal As New TipoKardexBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoKardexBpServidor As New TipoKardexBP(Me.ServidorBDados, Me.usuarioVO)

            TipoKardexLocal = New TipoKardexBO(TipoKardexBpServidor.BDados)

            ' For example, DsChave "12" gives chave = {"12"} and valor "12", which is the only key
            ' the local lookup receives.
            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            TipoKardexLocal = TipoKardexBpLocal._obter(valor)
            If TipoKardexLocal IsNot Nothing Then
                TipoKardexLocal.IcSincronizando = True
                ' The object is switched to the server database only after it has been loaded
                ' locally. The lookup therefore always sees local data, and the save always
                ' targets the server.
                TipoKardexLocal.DefinirBDados(TipoKardexBpServidor.BDados)
                TipoKardexLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' The error is reported first and logged second, and both happen before the decision
            ' to rethrow. Fatal connection errors are therefore also visible in the event and the
            ' log.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoKardex", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoLancamentoFluxoCaixa is identified by two key parts, which are passed to the local
    ''' lookup in the order they appear in DsChave.
    ''' </summary>
    Private Function _enviarTipoLancamentoFluxoCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim valor2 As String
        Dim TipoLancamentoFluxoCaixaLocal As TipoLancamentoFluxoCaixaBO = Nothing
        Try
            Dim TipoLancamentoFluxoCaixaBpLocal As New TipoLancamentoFluxoCaixaBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoLancamentoFluxoCaixaBpServidor As New TipoLancamentoFluxoCaixaBP(Me.ServidorBDados, Me.usuarioVO)

            TipoLancamentoFluxoCaixaLocal = New TipoLancamentoFluxoCaixaBO(TipoLancamentoFluxoCaixaBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' The entry must contain at least two parts. "10;2" gives valor "10" and valor2 "2".
            ' An entry "10" makes chave(1) throw IndexOutOfRangeException, which the catch reports
            ' and turns into False, leaving the entry in place.
            valor2 = chave(1)
            ' The order of the two arguments follows the order of the parts in DsChave, so
            ' swapping them in the key would look up a different row.
            TipoLancamentoFluxoCaixaLocal = TipoLancamentoFluxoCaixaBpLocal._obter(valor, valor2)
            If TipoLancamentoFluxoCaixaLocal IsNot Nothing Then
                TipoLancamentoFluxoCaixaLocal.IcSincronizando = True
                TipoLancamentoFluxoCaixaLocal.DefinirBDados(TipoLancamentoFluxoCaixaBpServidor.BDados)
                TipoLancamentoFluxoCaixaLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' A malformed key reaches this catch like any other error. Its message matches neither
            ' fatal text, so it does not stop the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoLancamentoFluxoCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoLanCCBancaria sender with a one-part key, following the same load-locally,
    ''' save-remotely, delete-entry order.
    ''' </summary>
    Private Function _enviarTipoLanCCBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoLanCCBancariaLocal As TipoLanCCBancariaBO = Nothing
        Try
            Dim TipoLanCCBancariaBpLocal As New TipoLanCCBancariaBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoLanCCBancariaBpServidor As New TipoLanCCBancariaBP(Me.ServidorBDados, Me.usuarioVO)

            TipoLanCCBancariaLocal = New TipoLanCCBancariaBO(TipoLanCCBancariaBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' Any parts after the first are ignored. "4;1" and "4" both send local key "4".
            TipoLanCCBancariaLocal = TipoLanCCBancariaBpLocal._obter(valor)
            If TipoLanCCBancariaLocal IsNot Nothing Then
                TipoLanCCBancariaLocal.IcSincronizando = True
                TipoLanCCBancariaLocal.DefinirBDados(TipoLanCCBancariaBpServidor.BDados)
                TipoLanCCBancariaLocal._salvar()
            End If



            ' Because the entry is removed only after a successful save or a missing row, a False
            ' return always leaves the entry for a later call.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoLanCCBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoLogradouro sender with a one-part key. It returns True only if both the optional save
    ''' and the entry deletion complete.
    ''' </summary>
    Private Function _enviarTipoLogradouro(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoLogradouroLocal As TipoLogradouroBO = Nothing
        Try
            Dim TipoLogradouroBpLocal As New TipoLogradouroBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoLogradouroBpServidor As New TipoLogradouroBP(Me.ServidorBDados, Me.usuarioVO)

            TipoLogradouroLocal = New TipoLogradouroBO(TipoLogradouroBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' The key is passed as the raw string from DsChave, with no trimming or conversion. A
            ' part such as " 5" reaches the lookup unchanged.
            TipoLogradouroLocal = TipoLogradouroBpLocal._obter(valor)
            If TipoLogradouroLocal IsNot Nothing Then
                TipoLogradouroLocal.IcSincronizando = True
                TipoLogradouroLocal.DefinirBDados(TipoLogradouroBpServidor.BDados)
                TipoLogradouroLocal._salvar()
            End If



            ' This deletion uses IdSincronizacao, not the table key. Two entries for the same row
            ' are therefore deleted separately, one per call.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoLogradouro", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoMovimentoKardex sender with a one-part key. It follows the same order as the other
    ''' senders.
    ''' </summary>
    Private Function _enviarTipoMovimentoKardex(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoMovimentoKardexLocal As TipoMovimentoKardexBO = Nothing
        Try
            Dim TipoMovimentoKardexBpLocal As New TipoMovimentoKardexBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoMovimentoKardexBpServidor As New TipoMovimentoKardexBP(Me.ServidorBDados, Me.usuarioVO)

            TipoMovimentoKardexLocal = New TipoMovimentoKardexBO(TipoMovimentoKardexBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' The local business process does the reading. The server-side business process
            ' created above contributes only its connection.
            TipoMovimentoKardexLocal = TipoMovimentoKardexBpLocal._obter(valor)
            If TipoMovimentoKardexLocal IsNot Nothing Then
                TipoMovimentoKardexLocal.IcSincronizando = True
                TipoMovimentoKardexLocal.DefinirBDados(TipoMovimentoKardexBpServidor.BDados)
                ' The save happens on the object fetched from the local database, after its
                ' connection has been replaced. Values are not copied into a separate server
                ' object.
                TipoMovimentoKardexLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' The progress event carries QtRegistroProcessado and QtTotalDeRegistro unchanged, so
            ' listeners see the position of the failing record, for example 37 of 120.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoMovimentoKardex", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoNF is identified by two key parts, so the entry must contain at least one ";".
    ''' </summary>
    Private Function _enviarTipoNF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim valor2 As String
        Dim TipoNFLocal As TipoNFBO = Nothing
        Try
            Dim TipoNFBpLocal As New TipoNFBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoNFBpServidor As New TipoNFBP(Me.ServidorBDados, Me.usuarioVO)

            TipoNFLocal = New TipoNFBO(TipoNFBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' "5;1" gives valor "5" and valor2 "1". With "5" alone, chave(1) is out of range, and
            ' the catch returns False without sending anything.
            valor2 = chave(1)
            ' Both parts go to the local lookup in DsChave order. A Nothing result skips the save
            ' and still counts as success.
            TipoNFLocal = TipoNFBpLocal._obter(valor, valor2)
            If TipoNFLocal IsNot Nothing Then
                TipoNFLocal.IcSincronizando = True
                TipoNFLocal.DefinirBDados(TipoNFBpServidor.BDados)
                TipoNFLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' Like the other senders, this only signals the failure. The caller decides what to do
            ' with the False result.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoNF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoParametroEmpresaUsuaria sender with a one-part key, using the same local read and server
    ''' write as the other single-key senders.
    ''' </summary>
    Private Function _enviarTipoParametroEmpresaUsuaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim TipoParametroEmpresaUsuariaLocal As TipoParametroEmpresaUsuariaBO = Nothing
        Try
            Dim TipoParametroEmpresaUsuariaBpLocal As New TipoParametroEmpresaUsuariaBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoParametroEmpresaUsuariaBpServidor As New TipoParametroEmpresaUsuariaBP(Me.ServidorBDados, Me.usuarioVO)

            TipoParametroEmpresaUsuariaLocal = New TipoParametroEmpresaUsuariaBO(TipoParametroEmpresaUsuariaBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' Only chave(0) is read, so the key string needs no ";". Split on a string without
            ' separators returns it whole as the first element.
            TipoParametroEmpresaUsuariaLocal = TipoParametroEmpresaUsuariaBpLocal._obter(valor)
            If TipoParametroEmpresaUsuariaLocal IsNot Nothing Then
                TipoParametroEmpresaUsuariaLocal.IcSincronizando = True
                TipoParametroEmpresaUsuariaLocal.DefinirBDados(TipoParametroEmpresaUsuariaBpServidor.BDados)
                ' After DefinirBDados this save affects only the server database. The local row is
                ' read, not changed.
                TipoParametroEmpresaUsuariaLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' The title identifies TipoParametroEmpresaUsuaria, and the exception itself goes to
            ' the shared "Sincronizacao" log.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoParametroEmpresaUsuaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoRecebimento is identified by two key parts taken from DsChave in order.
    ''' </summary>
    Private Function _enviarTipoRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim valor2 As String
        Dim TipoRecebimentoLocal As TipoRecebimentoBO = Nothing
        Try
            Dim TipoRecebimentoBpLocal As New TipoRecebimentoBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoRecebimentoBpServidor As New TipoRecebimentoBP(Me.ServidorBDados, Me.usuarioVO)

            TipoRecebimentoLocal = New TipoRecebimentoBO(TipoRecebimentoBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            ' Example: "8;3" gives valor "8" and valor2 "3". A one-part entry fails on chave(1)
            ' and ends as False.
            valor2 = chave(1)
            TipoRecebimentoLocal = TipoRecebimentoBpLocal._obter(valor, valor2)
            If TipoRecebimentoLocal IsNot Nothing Then
                TipoRecebimentoLocal.IcSincronizando = True
                TipoRecebimentoLocal.DefinirBDados(TipoRecebimentoBpServidor.BDados)
                ' The same object is saved to the server after the flag is set and the connection
                ' is swapped. The order of these three steps matters, because swapping the
                ' connection before the lookup would read the server instead.
                TipoRecebimentoLocal._salvar()
            End If



            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            ' Non-connection errors are absorbed here, so one bad TipoRecebimento entry does not
            ' prevent the caller from continuing with others.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoRecebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
    ''' <summary>
    ''' TipoRecebimentoAceitoEmTipoVenda needs three key parts, the most of any sender here.
    ''' </summary>
    Private Function _enviarTipoRecebimentoAceitoEmTipoVenda(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RetornoDeEnvio As Boolean
        Dim chave() As String
        Dim valor As String
        Dim valor2 As String
        Dim valor3 As String
        Dim TipoRecebimentoAceitoEmTipoVendaLocal As TipoRecebimentoAceitoEmTipoVendaBO = Nothing
        Try
            Dim TipoRecebimentoAceitoEmTipoVendaBpLocal As New TipoRecebimentoAceitoEmTipoVendaBP(Me.LocalBDados, Me.usuarioVO)
            Dim TipoRecebimentoAceitoEmTipoVendaBpServidor As New TipoRecebimentoAceitoEmTipoVendaBP(Me.ServidorBDados, Me.usuarioVO)

            TipoRecebimentoAceitoEmTipoVendaLocal = New TipoRecebimentoAceitoEmTipoVendaBO(TipoRecebimentoAceitoEmTipoVendaBpServidor.BDados)

            chave = SincronizacaoBO.DsChave.Split(";")
            valor = chave(0)
            valor2 = chave(1)
            ' "1;4;9" gives valor "1", valor2 "4" and valor3 "9". An entry with two parts fails on
            ' chave(2) and returns False, and extra parts beyond the third are ignored.
            valor3 = chave(2)
            ' The three parts are passed positionally, so their order in DsChave must match the
            ' lookup's parameter order.
            TipoRecebimentoAceitoEmTipoVendaLocal = TipoRecebimentoAceitoEmTipoVendaBpLocal._obter(valor, valor2, valor3)
            If TipoRecebimentoAceitoEmTipoVendaLocal IsNot Nothing Then
                TipoRecebimentoAceitoEmTipoVendaLocal.IcSincronizando = True
                TipoRecebimentoAceitoEmTipoVendaLocal.DefinirBDados(TipoRecebimentoAceitoEmTipoVendaBpServidor.BDados)
                TipoRecebimentoAceitoEmTipoVendaLocal._salvar()
            End If



            ' Reached only after the lookup and any save completed without throwing, so the
            ' deleted entry corresponds to a row now on the server or absent locally.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            RetornoDeEnvio = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoRecebimentoAceitoEmTipoVenda", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection messages escape this method. Every other failure ends with
            ' the entry kept and False returned.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If
            RetornoDeEnvio = False
        End Try
        Return RetornoDeEnvio
    End Function
#End Region

End Class
