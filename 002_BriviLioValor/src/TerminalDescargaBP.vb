' Business layer for terminal records: it holds a BancoDeDados chosen by system module plus the
' caller's UsuarioVO, runs a permission check, then sends reads to an ITerminalDescargaDAL from
' FabricaDeDados and writes to the TerminalDescargaBO objects themselves. Public methods open
' BDados first and close it in Finally, while the Friend _consultar and _obter neither open nor
' close it and rely on the caller's open connection. List saves and all deletes check permission
' on a short connection, close it, then reopen it inside a new TransactionScope so the writes
' commit or roll back together. Reads map each row into a new BO, turning nulls into 0, False or
' an empty string.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Public Class TerminalDescargaBP

#Region "Variaveis globais da Classe"
    ''' <summary>
    ''' Database access object used by every method and handed to each BO, either through the BO
    ''' constructor or DefinirBDados, so all BOs produced here share this one instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario together with BDados on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Contrutores"

    ''' <summary>
    ''' Always throws, so no instance can be created without a system module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TerminalDescargaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' A module value not listed here leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.WindowsCliente
                _BDados = New BancoDeDados(ModuloSistema.WindowsCliente, "")
            Case ModuloSistema.WebCliente
                _BDados = New BancoDeDados(ModuloSistema.WebCliente, "")
            Case ModuloSistema.WindowsServico
                _BDados = New BancoDeDados(ModuloSistema.WindowsServico, "")
            Case ModuloSistema.WindowsEmissaoFatura
                _BDados = New BancoDeDados(ModuloSistema.WindowsEmissaoFatura, "")
            Case ModuloSistema.WindowsLimitesCliente
                _BDados = New BancoDeDados(ModuloSistema.WindowsLimitesCliente, "")
            Case ModuloSistema.Sincronizado
                _BDados = New BancoDeDados(ModuloSistema.Sincronizado, "")
            Case ModuloSistema.ServicoSincronizacao
                _BDados = New BancoDeDados(ModuloSistema.ServicoSincronizacao, "")
            Case ModuloSistema.ControladorCliente
                _BDados = New BancoDeDados(ModuloSistema.ControladorCliente, "")
            Case ModuloSistema.ControladorServidor
                _BDados = New BancoDeDados(ModuloSistema.ControladorServidor, "")
            Case ModuloSistema.ValorFacil
                _BDados = New BancoDeDados(ModuloSistema.ValorFacil, "")
            Case ModuloSistema.ValorImportador
                _BDados = New BancoDeDados(ModuloSistema.ValorImportador, "")
        End Select

        ' Keeps a reference to the caller's object; the ByRef parameter is not reassigned, so only
        ' the reference is stored.
        _usuarioVO = UsuarioVO

	End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of building one, so another class in the
    ''' assembly can run this class's Friend methods on its own open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region "Propriedades da Classe"

    ''' <summary>
    ''' Every method goes through this property rather than the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region


#Region "Eventos da Classe"

    Public Delegate Sub AndamentoTerminalDescargaEventHandler(DsAndamento As String)
    Public Event AndamentoTerminalDescarga As AndamentoTerminalDescargaEventHandler

#End Region

#Region "Metodos Auxiliares da Classe"

#Region "Consultar"
    ''' <summary>
    ''' Filter values, including the 0 and empty-string defaults, go to the DAL unchanged. When no
    ''' row matches, an empty list is returned, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdTerminalDescarga As Integer = 0, Optional NmTerminal As String = "") As Generic.List(Of TerminalDescargaBO)
        Dim cDAL As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
        Dim Reader As DbDataReader = Nothing
        Dim TerminalDescargaLista As New Generic.List(Of TerminalDescargaBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            Reader = cDAL._consultar(BDados, CdPessoaUsuaria, CdTerminalDescarga, NmTerminal)

            Do While Reader.Read

                ' Each BO is built with this class's BDados, so later writes through it use the
                ' same connection object.
                Dim TerminalDescargaBO As New TerminalDescargaBO(BDados)
                With TerminalDescargaBO
                    ' CType(Nothing, Integer) yields 0 and CType(Nothing, Boolean) yields False.
                    ' For example, a row with a null Cd_ProdutoTerminal gives CdProdutoTerminal =
                    ' 0, which looks the same as a stored 0.
                    .CdAdministradoraTerminal = If(Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_AdministradoraTerminal"), Integer), CType(Nothing, Integer))
                    .CdPessoaUsuaria = If(Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value, CType(Reader.Item("Cd_PessoaUsuaria"), Integer), CType(Nothing, Integer))
                    .CdProdutoTerminal = If(Reader.Item("Cd_ProdutoTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_ProdutoTerminal"), Integer), CType(Nothing, Integer))
                    .CdTerminalDescarga = If(Reader.Item("Cd_TerminalDescarga") IsNot DBNull.Value, CType(Reader.Item("Cd_TerminalDescarga"), Integer), CType(Nothing, Integer))
                    .IcSincronizado = If(Reader.Item("Ic_Sincronizado") IsNot DBNull.Value, CType(Reader.Item("Ic_Sincronizado"), Boolean), CType(Nothing, Boolean))
                    .NmTerminal = If(Reader.Item("Nm_Terminal") IsNot DBNull.Value, CType(Reader.Item("Nm_Terminal"), String), String.Empty)
                    .NoProximaChamadaFila = If(Reader.Item("No_ProximaChamadaFila") IsNot DBNull.Value, CType(Reader.Item("No_ProximaChamadaFila"), Integer), CType(Nothing, Integer))
                    .NoCheckSum = If(Reader.Item("No_CheckSum") IsNot DBNull.Value, CType(Reader.Item("No_CheckSum"), Integer), CType(Nothing, Integer))
                End With
                TerminalDescargaLista.Add(TerminalDescargaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on success and on failure, so the connection is closed even when the
            ' permission check or the DAL call throws.
            BDados.FecharConexao()
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return TerminalDescargaLista

	End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Rejects the call only when both codes are 0. With CdPessoaUsuaria = 5 and CdTerminalDescarga
    ''' = 0 the lookup still runs. Returns Nothing when no row is found.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As TerminalDescargaBO
        If CdPessoaUsuaria = 0 And CdTerminalDescarga = 0 Then Throw New Exception("Erro na consulta da TerminalDescarga, não foi informado o código para pesquisa")
        Dim cDAL As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
        ' Not assigned before Try. If the check or the DAL call throws, it is still Nothing, so
        ' the Finally test skips Close.
        Dim Reader As DbDataReader
        Dim TerminalDescargaBO As TerminalDescargaBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            Reader = cDAL._obter(BDados, CdPessoaUsuaria, CdTerminalDescarga)

            ' Only the first row is read, and any further rows are ignored.
            If Reader.Read Then

                TerminalDescargaBO = New TerminalDescargaBO(BDados)

                With TerminalDescargaBO
                    .CdAdministradoraTerminal = If(Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_AdministradoraTerminal"), Integer), CType(Nothing, Integer))
                    .CdPessoaUsuaria = If(Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value, CType(Reader.Item("Cd_PessoaUsuaria"), Integer), CType(Nothing, Integer))
                    .CdProdutoTerminal = If(Reader.Item("Cd_ProdutoTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_ProdutoTerminal"), Integer), CType(Nothing, Integer))
                    .CdTerminalDescarga = If(Reader.Item("Cd_TerminalDescarga") IsNot DBNull.Value, CType(Reader.Item("Cd_TerminalDescarga"), Integer), CType(Nothing, Integer))
                    .IcSincronizado = If(Reader.Item("Ic_Sincronizado") IsNot DBNull.Value, CType(Reader.Item("Ic_Sincronizado"), Boolean), CType(Nothing, Boolean))
                    .NmTerminal = If(Reader.Item("Nm_Terminal") IsNot DBNull.Value, CType(Reader.Item("Nm_Terminal"), String), String.Empty)
                    .NoProximaChamadaFila = If(Reader.Item("No_ProximaChamadaFila") IsNot DBNull.Value, CType(Reader.Item("No_ProximaChamadaFila"), Integer), CType(Nothing, Integer))
                    .NoCheckSum = If(Reader.Item("No_CheckSum") IsNot DBNull.Value, CType(Reader.Item("No_CheckSum"), Integer), CType(Nothing, Integer))
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return TerminalDescargaBO
	End Function

#End Region

#End Region

#Region "Metodos Uteis entre Classes"

#Region "Consultar"

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must already have
    ''' the connection open, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdTerminalDescarga As Integer = 0, Optional NmTerminal As String = "") As Generic.List(Of TerminalDescargaBO)
        Dim cDAL As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
        Dim Reader As DbDataReader = Nothing
        Dim TerminalDescargaLista As New Generic.List(Of TerminalDescargaBO)
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            Reader = cDAL._consultar(BDados, CdPessoaUsuaria, CdTerminalDescarga, NmTerminal)

            Do While Reader.Read

                Dim TerminalDescargaBO As New TerminalDescargaBO(BDados)
                With TerminalDescargaBO
                    .CdAdministradoraTerminal = If(Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_AdministradoraTerminal"), Integer), CType(Nothing, Integer))
                    .CdPessoaUsuaria = If(Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value, CType(Reader.Item("Cd_PessoaUsuaria"), Integer), CType(Nothing, Integer))
                    .CdProdutoTerminal = If(Reader.Item("Cd_ProdutoTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_ProdutoTerminal"), Integer), CType(Nothing, Integer))
                    .CdTerminalDescarga = If(Reader.Item("Cd_TerminalDescarga") IsNot DBNull.Value, CType(Reader.Item("Cd_TerminalDescarga"), Integer), CType(Nothing, Integer))
                    .IcSincronizado = If(Reader.Item("Ic_Sincronizado") IsNot DBNull.Value, CType(Reader.Item("Ic_Sincronizado"), Boolean), CType(Nothing, Boolean))
                    .NmTerminal = If(Reader.Item("Nm_Terminal") IsNot DBNull.Value, CType(Reader.Item("Nm_Terminal"), String), String.Empty)
                    .NoProximaChamadaFila = If(Reader.Item("No_ProximaChamadaFila") IsNot DBNull.Value, CType(Reader.Item("No_ProximaChamadaFila"), Integer), CType(Nothing, Integer))
                    .NoCheckSum = If(Reader.Item("No_CheckSum") IsNot DBNull.Value, CType(Reader.Item("No_CheckSum"), Integer), CType(Nothing, Integer))
                End With
                TerminalDescargaLista.Add(TerminalDescargaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return TerminalDescargaLista

	End Function

#End Region
#Region "Obter"

    ''' <summary>
    ''' Same zero-code rule and mapping as Obter, but it runs on whatever connection state the
    ''' caller set up and leaves that state unchanged.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As TerminalDescargaBO
        If CdPessoaUsuaria = 0 And CdTerminalDescarga = 0 Then Throw New Exception("Erro na consulta da TerminalDescarga, não foi informado o código para pesquisa")
        Dim cDAL As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
        Dim Reader As DbDataReader
        Dim TerminalDescargaBO As TerminalDescargaBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            Reader = cDAL._obter(BDados, CdPessoaUsuaria, CdTerminalDescarga)

            If Reader.Read Then

                TerminalDescargaBO = New TerminalDescargaBO(BDados)

                With TerminalDescargaBO
                    .CdAdministradoraTerminal = If(Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_AdministradoraTerminal"), Integer), CType(Nothing, Integer))
                    .CdPessoaUsuaria = If(Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value, CType(Reader.Item("Cd_PessoaUsuaria"), Integer), CType(Nothing, Integer))
                    .CdProdutoTerminal = If(Reader.Item("Cd_ProdutoTerminal") IsNot DBNull.Value, CType(Reader.Item("Cd_ProdutoTerminal"), Integer), CType(Nothing, Integer))
                    .CdTerminalDescarga = If(Reader.Item("Cd_TerminalDescarga") IsNot DBNull.Value, CType(Reader.Item("Cd_TerminalDescarga"), Integer), CType(Nothing, Integer))
                    .IcSincronizado = If(Reader.Item("Ic_Sincronizado") IsNot DBNull.Value, CType(Reader.Item("Ic_Sincronizado"), Boolean), CType(Nothing, Boolean))
                    .NmTerminal = If(Reader.Item("Nm_Terminal") IsNot DBNull.Value, CType(Reader.Item("Nm_Terminal"), String), String.Empty)
                    .NoProximaChamadaFila = If(Reader.Item("No_ProximaChamadaFila") IsNot DBNull.Value, CType(Reader.Item("No_ProximaChamadaFila"), Integer), CType(Nothing, Integer))
                    .NoCheckSum = If(Reader.Item("No_CheckSum") IsNot DBNull.Value, CType(Reader.Item("No_CheckSum"), Integer), CType(Nothing, Integer))
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return TerminalDescargaBO
	End Function

#End Region

#End Region

#Region "Metodos Padrao Banco de Dados"

#Region "Salvar"

    ''' <summary>
    ''' Saves only items whose FoiAtualizado is True, and unchanged items are skipped. If any
    ''' _salvar throws, Complete is never reached and disposing the scope rolls back every item
    ''' already written in it. RequiresNew makes this transaction separate from any ambient one the
    ''' caller has open.
    ''' </summary>
    Public Sub Salvar(ByRef TerminalDescargaBO As Generic.List(Of TerminalDescargaBO))

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed after the check so that the connection used for the writes is opened again
            ' inside the scope, where an ADO.NET connection joins the ambient transaction.
            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _TerminalDescargaBO As TerminalDescargaBO In TerminalDescargaBO
                    If _TerminalDescargaBO.FoiAtualizado Then
                        ' Rebinds each BO to this instance's BDados, so BOs read through another
                        ' instance still write on the connection opened inside this scope.
                        _TerminalDescargaBO.DefinirBDados(BDados)
                        _TerminalDescargaBO._salvar()
                    End If
                Next
                ' Must stay the last step inside Using, because leaving the block without Complete
                ' rolls the transaction back.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, whether it committed or rolled
            ' back.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this does not test FoiAtualizado and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef TerminalDescargaBO As TerminalDescargaBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TerminalDescargaBO.DefinirBDados(BDados)
                TerminalDescargaBO._salvar()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Novo"

    ''' <summary>
    ''' Only creates an unsaved BO bound to BDados. The connection is closed before the caller gets
    ''' it, and a later Incluir or Salvar opens it again to persist the BO.
    ''' </summary>
    Public Function Novo() As TerminalDescargaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Return value is kept while Finally still runs, so the connection is closed after
            ' the BO is built.
            Return New TerminalDescargaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Runs without a TransactionScope, so _incluir works on the plain connection, and its Integer
    ''' result is passed back to the caller unchanged.
    ''' </summary>
    Public Function Incluir(ByRef TerminalDescarga As TerminalDescargaBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Must come before _incluir so the BO writes on the connection opened just above.
            TerminalDescarga.DefinirBDados(BDados)
            Return TerminalDescarga._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Like Incluir, runs on the plain connection with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef TerminalDescarga As TerminalDescargaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TerminalDescarga.DefinirBDados(BDados)
            Call TerminalDescarga._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, all inside one RequiresNew
    ''' scope. Either every deletion commits or none does.
    ''' </summary>
    Public Sub Excluir(ByRef TerminalDescargaBO As Generic.List(Of TerminalDescargaBO), Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' Same close-and-reopen as in Salvar, so the deletions run on a connection opened
            ' inside the scope.
            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _TerminalDescargaBO As TerminalDescargaBO In TerminalDescargaBO
                    _TerminalDescargaBO.DefinirBDados(BDados)
                    _TerminalDescargaBO._excluir()
                Next
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item form of the list overload, with the same permission check, scope and commit
    ''' order.
    ''' </summary>
    Public Sub Excluir(ByRef TerminalDescargaBO As TerminalDescargaBO, Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TerminalDescargaBO.DefinirBDados(BDados)
                TerminalDescargaBO._excluir()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#Region "Metodos Privados"

#Region "Verificar Seguranca"
    ''' <summary>
    ''' Each of the five names used by this class returns True. Any other name throws instead of
    ''' returning False, so a misspelled name in a caller surfaces as an error and is not treated as
    ''' a denial.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False
        ' Runs before the name is examined, so every permission check needs BDados to be usable,
        ' and a failure in this lookup surfaces from every public method.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                Return True
            Case "Incluir"
                Return True
            Case "Alterar"
                Return True
            Case "Excluir"
                Return True
            Case "Imprimir"
                Return True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitido
    End Function
#End Region

#End Region

End Class
