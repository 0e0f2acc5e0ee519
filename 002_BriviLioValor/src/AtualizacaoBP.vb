' Runs one synchronization pass between a local database and a server database on behalf of a
' user. The constructors decide which BancoDeDados instances exist. Atualizar opens both
' connections and confirms that the CdPessoaUsuaria record yields the same document value in each
' database. It then runs the receive, send and integration steps in a fixed order and closes both
' connections. Exceptions from individual steps are logged and collected so that later steps still
' run, and the collected text is rethrown at the end.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

    Private ControleDeSincronizacaoLocalBO As ControleDeSincronizacaoBO
    Private ControleDeSincronizacaoServidorBO As ControleDeSincronizacaoBO
    ''' <summary>
    ''' Caches a successful identity match. Once it is True it stays True for the life of the
    ''' object, so later Atualizar calls skip both lookups. A mismatch is not remembered and is
    ''' looked up again on the next call.
    ''' </summary>
    Private IcCnpjEmpresaUsuariaBancoLocalConfereComBancoServidor As Boolean

    Private _idConexaoCarregada As Int32
    Private _idConexaoCarregadaServidor As Int32
    Private _servidorBDados As BancoDeDados
    Private _localBDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    Private _controleDeSincronizacaoLocalBP As ControleDeSincronizacaoBP
    Private _controleDeSincronizacaoServidorBP As ControleDeSincronizacaoBP

    Public ReadOnly Property ServidorBDados() As BancoDeDados
        Get
            Return _servidorBDados
        End Get
    End Property

    Public ReadOnly Property LocalBDados() As BancoDeDados
        Get
            Return _localBDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Each call builds a fresh instance bound to the local database and the current user; nothing
    ''' is cached.
    ''' </summary>
    Private Function _ParametroIntegracaoBP() As ParametroIntegracaoBP
        Return New ParametroIntegracaoBP(LocalBDados, usuarioVO)
    End Function
    Private Function _KardexBP() As KardexBP
        Return New KardexBP(LocalBDados, usuarioVO)
    End Function


    Public ReadOnly Property ControleDeSincronizacaoLocalBP() As ControleDeSincronizacaoBP
        Get

            ' Rebuilt when Contexto.IdConexao differs from the id recorded at the last build.
            ' ControleDeSincronizacaoServidorBP records its own id in _idConexaoCarregadaServidor,
            ' so each property detects a connection change on its own.
            If (_controleDeSincronizacaoLocalBP Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao) Then
                ' The module and the user are passed, but not _localBDados, so this object does
                ' not share this class's connection instance.
                _controleDeSincronizacaoLocalBP = New ControleDeSincronizacaoBP(ModuloSistema.Principal, usuarioVO)
                _idConexaoCarregada = Contexto.IdConexao
            End If

            Return _controleDeSincronizacaoLocalBP
        End Get
    End Property

    Public ReadOnly Property ControleDeSincronizacaoServidorBP() As ControleDeSincronizacaoBP
        Get

            If (_controleDeSincronizacaoServidorBP Is Nothing) Or (Not _idConexaoCarregadaServidor = Contexto.IdConexao) Then
                _controleDeSincronizacaoServidorBP = New ControleDeSincronizacaoBP(ModuloSistema.Servidor, usuarioVO)
                _idConexaoCarregadaServidor = Contexto.IdConexao
            End If

            Return _controleDeSincronizacaoServidorBP
        End Get
    End Property

    Public Sub New()
        ' Always throws, so every instance must be created with a module and a user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AtualizacaoBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Principal creates both databases. Servidor creates only ServidorBDados, leaving
        ' LocalBDados as Nothing. Any other value leaves both as Nothing.
        Select Case NoModuloSistema
            Case ModuloSistema.Principal
                _localBDados = New BancoDeDados(ModuloSistema.Principal, "")
                _servidorBDados = New BancoDeDados(ModuloSistema.Servidor, "")
            Case ModuloSistema.Servidor
                _servidorBDados = New BancoDeDados(ModuloSistema.Servidor, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Only the local database is assigned here; ServidorBDados stays Nothing.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _localBDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public Event Andamento As AndamentoEventHandler
    Public Event AndamentoRegistro As AndamentoRegistroEventHandler
    Public Event AndamentoRegistroEnviar As AndamentoRegistroEnviarEventHandler
    Public Event AndamentoRegistroReceber As AndamentoRegistroReceberEventHandler
    Public Event AndamentoRegistroExcluirLocal As AndamentoRegistroExcluirLocalEventHandler
    Public Event AndamentoRegistroExcluirServidor As AndamentoRegistroExcluirServidorEventHandler

    Public Function Atualizar(ByRef DsAndamento As String, ByRef CdPessoaUsuaria As Integer) As Boolean
        Dim Retorno As Boolean = True
        Dim DsErro As String = String.Empty

        Try

            ' Both connections must be open before the identity check, because it reads from each
            ' database. The Finally block closes them whatever happens in between.
            ServidorBDados.AbrirConexao()
            LocalBDados.AbrirConexao()

            ' On a mismatch the outer Catch turns this into an "Erro ao atualizar" message, so
            ' none of the five steps run.
            If Not _confereCnpjEmpresaUsuariaBancoLocalComBancoServidor(CdPessoaUsuaria) Then Throw New Exception("A empresa usuaria esta diferente do arquivo de configuracao ")

            ' Each step has its own Try so that an exception is logged and appended while the
            ' remaining steps continue. A step that returns False without throwing only clears
            ' Retorno. For example, if receiving throws "a" and sending throws "b", DsErro becomes
            ' "Erro ao Receber, mensagem:a, Erro ao Enviar, mensagem:b".
            Try
                If Not _receberOuExcluir() Then
                    Retorno = False
                End If
            Catch ex As Exception
                ' Adds a ", " separator only when an earlier message exists, so the first entry
                ' has no leading separator.
                If DsErro <> String.Empty Then DsErro += ", "
                DsErro += "Erro ao Receber, mensagem:" + ex.Message
                Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            End Try

            Try
                If Not _enviarOuExcluir() Then
                    Retorno = False
                End If
            Catch ex As Exception
                If DsErro <> String.Empty Then DsErro += ", "
                DsErro += "Erro ao Enviar, mensagem:" + ex.Message
                Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            End Try

            Try
                If Not _enviarIntegracaoSISCOM() Then
                    Retorno = False
                End If
            Catch ex As Exception
                If DsErro <> String.Empty Then DsErro += ", "
                DsErro += "Erro ao Enviar, mensagem:" + ex.Message
                Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            End Try

            Try
                If Not _receberIntegracaoProdutoPostoAki() Then
                    Retorno = False
                End If
            Catch ex As Exception
                If DsErro <> String.Empty Then DsErro += ", "
                DsErro += "Erro ao Enviar, mensagem:" + ex.Message
                Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            End Try

            Try
                If Not _enviarIntegracaoProdutoPostoAki() Then
                    Retorno = False
                End If
            Catch ex As Exception
                If DsErro <> String.Empty Then DsErro += ", "
                DsErro += "Erro ao Enviar, mensagem:" + ex.Message
                Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            End Try

        Catch ex As Exception
            ' This catches failures in opening connections or in the identity check. The message
            ' is appended to DsErro but is not written to LogErrosEmTxt.
            If DsErro <> String.Empty Then DsErro += ", "
            DsErro += "Erro ao atualizar :" + ex.Message
        Finally

            ServidorBDados.FecharConexao()
            LocalBDados.FecharConexao()

        End Try

        ' Runs after both connections are closed. If any exception occurred, the caller receives a
        ' single exception and never sees Retorno. A False return with no exception means a step
        ' reported failure without throwing.
        If DsErro <> String.Empty Then
            Throw New Exception(DsErro)
        End If

        Return Retorno

    End Function

    Private Function _confereCnpjEmpresaUsuariaBancoLocalComBancoServidor(CdPessoa As Int32) As Boolean

        ' Early exit once a previous call has matched. From then on, a different CdPessoa is not
        ' checked.
        If IcCnpjEmpresaUsuariaBancoLocalConfereComBancoServidor = True Then
            Return True
        End If

        ' Reads the same CdPessoa through PessoaBP in each database. The two results must be equal
        ' for the sync to proceed.
        Dim cnpjLocal = New PessoaBP(LocalBDados, usuarioVO)._obterCnpjOuCPF(CdPessoa)
        Dim cnpjNuvem = New PessoaBP(ServidorBDados, usuarioVO)._obterCnpjOuCPF(CdPessoa)

        If cnpjLocal = cnpjNuvem Then
            IcCnpjEmpresaUsuariaBancoLocalConfereComBancoServidor = True
        Else
            IcCnpjEmpresaUsuariaBancoLocalConfereComBancoServidor = False
        End If

        Return IcCnpjEmpresaUsuariaBancoLocalConfereComBancoServidor

    End Function

End Class
