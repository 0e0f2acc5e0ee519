' Business-layer gateway for product-permission rows keyed by cost-center client, client, user
' person and product. Each instance holds one BancoDeDados, either built for a system module or
' handed in by another business class, plus the caller's UsuarioVO. Every operation runs
' _acessoPermitido first and then either reads rows through the DAL from FabricaDeDados into
' ProdutoPermitidoCentroDeCustoClienteBO objects, or binds a BO to this BancoDeDados and lets it
' write itself. Public methods open and close the connection themselves. Friend _consultar and
' _obter expect the caller to have already opened the shared connection. Batch writes and deletes
' run inside a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class ProdutoPermitidoCentroDeCustoClienteBP

#Region " Construtores "

    ''' <summary>
    ''' Always throws, so an instance can only be made through a constructor that supplies a module
    ''' or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoPermitidoCentroDeCustoClienteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. A module outside
    ''' the ten listed cases leaves _BDados as Nothing, and the first AbrirConexao call in any
    ''' method will then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.CIAP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CIAP, "")
            Case Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTe, "")
            Case Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe, "")
            Case Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFe, "")
            Case Enumerador.ModuloSistema.ValorNFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFSe, "")
            Case Enumerador.ModuloSistema.ValorSEF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorSEF, "")
            Case Enumerador.ModuloSistema.ValorBancario
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBancario, "")
            Case Enumerador.ModuloSistema.ConnectFaturaServicoECommerce
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ConnectFaturaServicoECommerce, "")
            Case Enumerador.ModuloSistema.TIIntegraCTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TIIntegraCTE, "")
            Case Enumerador.ModuloSistema.TIIntegraNFSE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TIIntegraNFSE, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by another business class, so this instance shares that
    ''' connection and its open or closed state. The Friend _consultar and _obter methods are meant
    ''' for this path, because they never open or close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' This single BancoDeDados is shared with every BO this class creates or binds through
    ''' DefinirBDados, so those BOs act on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Passed with BDados to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Andamento "
    Public Event AndamentoProdutoPermitidoCentroDeCustoCliente(ByVal DsAndamento As String)
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Returns an empty list rather than Nothing when no row matches. Each filter defaults to 0,
    ''' the same value Obter treats as not informed. The connection is opened before the permission
    ''' check because _acessoPermitido reads the user through BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCentroDeCustoCliente As Integer = 0, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As System.Collections.Generic.List(Of ProdutoPermitidoCentroDeCustoClienteBO)
        Dim ProdutoPermitidoCentroDeCustoClienteDAL As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL
        Dim Dr As DbDataReader = Nothing
        Dim ProdutoPermitidoCentroDeCustoClienteBOLista As New Generic.List(Of ProdutoPermitidoCentroDeCustoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ProdutoPermitidoCentroDeCustoClienteDAL._consultar(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)
            ' Builds one BO per row, bound to the same BDados. A NULL column becomes 0, False or
            ' 0.0. For example, a row with Qt_Unidade NULL and Cd_Produto 7 yields QtUnidade = 0.0
            ' and CdProduto = 7.
            Do While Dr.Read
                Dim ProdutoPermitidoCentroDeCustoClienteBO As New ProdutoPermitidoCentroDeCustoClienteBO(BDados)
                With ProdutoPermitidoCentroDeCustoClienteBO
                    If Not Dr.Item("Cd_CentroDeCustoCliente") Is DBNull.Value Then .CdCentroDeCustoCliente = Dr.Item("Cd_CentroDeCustoCliente") Else .CdCentroDeCustoCliente = 0
                    If Not Dr.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = Dr.Item("Cd_Cliente") Else .CdCliente = 0
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr.Item("Cd_Produto") Is DBNull.Value Then .CdProduto = Dr.Item("Cd_Produto") Else .CdProduto = 0
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr.Item("Qt_Unidade") Is DBNull.Value Then .QtUnidade = Dr.Item("Qt_Unidade") Else .QtUnidade = 0.0
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ProdutoPermitidoCentroDeCustoClienteBOLista.Add(ProdutoPermitidoCentroDeCustoClienteBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is closed even when the permission
            ' check or the read throws. The reader is closed only if the DAL returned one.
            BDados.FecharConexao()
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return ProdutoPermitidoCentroDeCustoClienteBOLista
    End Function

    ''' <summary>
    ''' At least one of the four codes must be non-zero, and that check runs before any connection
    ''' is opened. Only the first row is read. When nothing matches, the result is Nothing rather
    ''' than an empty BO.
    ''' </summary>
    Public Function Obter(ByRef CdCentroDeCustoCliente As Int32, ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ProdutoPermitidoCentroDeCustoClienteBO
        If CdCentroDeCustoCliente = 0 And CdCliente = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ProdutoPermitidoCentroDeCustoCliente, não foi informado o código para pesquisa")
        End If
        Dim ProdutoPermitidoCentroDeCustoClienteDAL As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL
        Dim Dr As DbDataReader
        Dim ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ProdutoPermitidoCentroDeCustoClienteDAL._obter(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)
            ' Any further rows returned for the same keys are ignored.
            If Dr.Read Then
                ProdutoPermitidoCentroDeCustoClienteBO = New ProdutoPermitidoCentroDeCustoClienteBO(BDados)
                With ProdutoPermitidoCentroDeCustoClienteBO
                    If Not Dr.Item("Cd_CentroDeCustoCliente") Is DBNull.Value Then .CdCentroDeCustoCliente = Dr.Item("Cd_CentroDeCustoCliente") Else .CdCentroDeCustoCliente = 0
                    If Not Dr.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = Dr.Item("Cd_Cliente") Else .CdCliente = 0
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr.Item("Cd_Produto") Is DBNull.Value Then .CdProduto = Dr.Item("Cd_Produto") Else .CdProduto = 0
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr.Item("Qt_Unidade") Is DBNull.Value Then .QtUnidade = Dr.Item("Qt_Unidade") Else .QtUnidade = 0.0
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return ProdutoPermitidoCentroDeCustoClienteBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection, so BDados must
    ''' already be open. It is meant for callers that share this BancoDeDados through the Friend
    ''' constructor and control the connection themselves.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCentroDeCustoCliente As Integer = 0, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As System.Collections.Generic.List(Of ProdutoPermitidoCentroDeCustoClienteBO)
        Dim ProdutoPermitidoCentroDeCustoClienteDAL As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL
        Dim Dr As DbDataReader = Nothing
        Dim ProdutoPermitidoCentroDeCustoClienteBOLista As New Generic.List(Of ProdutoPermitidoCentroDeCustoClienteBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ProdutoPermitidoCentroDeCustoClienteDAL._consultar(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)
            Do While Dr.Read
                Dim ProdutoPermitidoCentroDeCustoClienteBO As New ProdutoPermitidoCentroDeCustoClienteBO(BDados)
                With ProdutoPermitidoCentroDeCustoClienteBO
                    If Not Dr.Item("Cd_CentroDeCustoCliente") Is DBNull.Value Then .CdCentroDeCustoCliente = Dr.Item("Cd_CentroDeCustoCliente") Else .CdCentroDeCustoCliente = 0
                    If Not Dr.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = Dr.Item("Cd_Cliente") Else .CdCliente = 0
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr.Item("Cd_Produto") Is DBNull.Value Then .CdProduto = Dr.Item("Cd_Produto") Else .CdProduto = 0
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr.Item("Qt_Unidade") Is DBNull.Value Then .QtUnidade = Dr.Item("Qt_Unidade") Else .QtUnidade = 0.0
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ProdutoPermitidoCentroDeCustoClienteBOLista.Add(ProdutoPermitidoCentroDeCustoClienteBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The shared connection stays in whatever state the
            ' caller left it.
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return ProdutoPermitidoCentroDeCustoClienteBOLista
    End Function

    ''' <summary>
    ''' Connection-neutral form of Obter. It keeps the same all-zero rejection and first-row-only
    ''' rule, and expects BDados to be open already.
    ''' </summary>
    Friend Function _obter(ByRef CdCentroDeCustoCliente As Int32, ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ProdutoPermitidoCentroDeCustoClienteBO
        If CdCentroDeCustoCliente = 0 And CdCliente = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ProdutoPermitidoCentroDeCustoCliente, não foi informado o código para pesquisa")
        End If
        Dim ProdutoPermitidoCentroDeCustoClienteDAL As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL
        Dim Dr As DbDataReader
        Dim ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ProdutoPermitidoCentroDeCustoClienteDAL._obter(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)
            If Dr.Read Then
                ProdutoPermitidoCentroDeCustoClienteBO = New ProdutoPermitidoCentroDeCustoClienteBO(BDados)
                With ProdutoPermitidoCentroDeCustoClienteBO
                    If Not Dr.Item("Cd_CentroDeCustoCliente") Is DBNull.Value Then .CdCentroDeCustoCliente = Dr.Item("Cd_CentroDeCustoCliente") Else .CdCentroDeCustoCliente = 0
                    If Not Dr.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = Dr.Item("Cd_Cliente") Else .CdCliente = 0
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr.Item("Cd_Produto") Is DBNull.Value Then .CdProduto = Dr.Item("Cd_Produto") Else .CdProduto = 0
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr.Item("Qt_Unidade") Is DBNull.Value Then .QtUnidade = Dr.Item("Qt_Unidade") Else .QtUnidade = 0.0
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return ProdutoPermitidoCentroDeCustoClienteBO
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. Only items whose FoiAtualizado is True are written, so an empty
    ''' list or a list with no changed items commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoPermitidoCentroDeCustoClienteBO As Generic.List(Of ProdutoPermitidoCentroDeCustoClienteBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check runs on a plain connection, which is closed before the scope
            ' starts. The connection is then reopened inside the scope, where a newly opened
            ' connection can take part in the ambient transaction.
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each changed item is rebound to this BDados before _salvar, so it writes through
                ' the connection opened inside the scope.
                For Each ProdutoPermitidoCentroDeCustoClienteBOItem As ProdutoPermitidoCentroDeCustoClienteBO In ProdutoPermitidoCentroDeCustoClienteBO
                    If ProdutoPermitidoCentroDeCustoClienteBOItem.FoiAtualizado Then
                        ProdutoPermitidoCentroDeCustoClienteBOItem.DefinirBDados(BDados)
                        ProdutoPermitidoCentroDeCustoClienteBOItem._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. If any item throws, the
                ' Using block disposes the scope without Complete and none of the batch is
                ' committed.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the batch Salvar. It has the same permission check, the same
    ''' close-then-reopen inside a RequiresNew scope, and commits only when _salvar returns
    ''' normally. The item is saved whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoPermitidoCentroDeCustoClienteBO.DefinirBDados(BDados)
                ProdutoPermitidoCentroDeCustoClienteBO._salvar()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only to run the permission check, which uses the Alterar rule rather
    ''' than Incluir. The new BO is bound to this BDados but is not saved, and the connection is
    ''' closed again before the caller uses it.
    ''' </summary>
    Public Function Novo() As ProdutoPermitidoCentroDeCustoClienteBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ProdutoPermitidoCentroDeCustoClienteBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Unlike Salvar and Excluir, no TransactionScope is used here. The integer returned is
    ''' whatever the BO's _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoPermitidoCentroDeCustoCliente As ProdutoPermitidoCentroDeCustoClienteBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ProdutoPermitidoCentroDeCustoCliente.DefinirBDados(BDados)
            Return ProdutoPermitidoCentroDeCustoCliente._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Binds the BO to this BDados and runs its _alterar on the connection opened here, without a
    ''' TransactionScope. The connection is closed afterwards even if _alterar throws.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoPermitidoCentroDeCustoCliente As ProdutoPermitidoCentroDeCustoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ProdutoPermitidoCentroDeCustoCliente.DefinirBDados(BDados)
            ProdutoPermitidoCentroDeCustoCliente._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list; unlike Salvar, nothing is filtered by FoiAtualizado. All
    ''' deletions share one RequiresNew scope, so if one fails, none of them are committed. An empty
    ''' list completes the scope without deleting anything.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoPermitidoCentroDeCustoClienteBO As Generic.List(Of ProdutoPermitidoCentroDeCustoClienteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ProdutoPermitidoCentroDeCustoClienteBOItem As ProdutoPermitidoCentroDeCustoClienteBO In ProdutoPermitidoCentroDeCustoClienteBO
                    ProdutoPermitidoCentroDeCustoClienteBOItem.DefinirBDados(BDados)
                    ProdutoPermitidoCentroDeCustoClienteBOItem._excluir()
                Next
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete, using the same permission check and close-then-reopen transaction
    ''' pattern as the batch overload.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoPermitidoCentroDeCustoClienteBO.DefinirBDados(BDados)
                ProdutoPermitidoCentroDeCustoClienteBO._excluir()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Needs BDados to be usable because it loads the user through Contexto._obterUsuario before
    ''' deciding. Consultar, Incluir, Alterar, Excluir and Imprimir all return True. Any other name
    ''' throws instead of returning False. This means the "no permission" exceptions in the callers
    ''' are reached only if this method returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Imprimir"
                Permitido = True
            ' An unknown method name, such as a misspelled "Salva", ends here and raises an
            ' exception with the name and a support message, rather than denying access quietly.
            Case Else
                'logica para todos os outros metodos
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitido
    End Function

#End Region

End Class
