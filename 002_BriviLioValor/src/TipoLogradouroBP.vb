' Gateway for TipoLogradouro records. Before doing any work it opens the shared BancoDeDados and
' checks a permission name through _acessoPermitido. Reads ask the DAL built by FabricaDeDados for
' a DbDataReader and copy each row into a TipoLogradouroBO, turning DBNull into 0, String.Empty or
' False. Writes go the other way: the business object receives this class's BancoDeDados through
' DefinirBDados and runs its own _salvar, _incluir, _alterar or _excluir. Salvar and Excluir also
' wrap that work in a new TransactionScope so a batch commits or rolls back as a whole. The Friend
' _consultar and _obter leave opening and closing the connection to the caller.
Imports System.Data.Common
Imports System.Transactions

Public Class TipoLogradouroBP
    ''' <summary>
    ''' The single BancoDeDados that every method opens and closes. It is handed to each
    ''' TipoLogradouroBO created or saved here, so the objects and the queries work through the same
    ''' connection wrapper.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user given at construction. _acessoPermitido resolves it through Contexto._obterUsuario
    ''' on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or, inside the
    ''' assembly, with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoLogradouroBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados with an empty second argument. A module
        ' value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Cadastro_Editora : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cadastro_Editora, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Cadastro_Empresa : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cadastro_Empresa, "")
            Case Comum.Enumerador.ModuloSistema.Vendas : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendas, "")
            Case Comum.Enumerador.ModuloSistema.Cadastro_de_Produtos : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cadastro_de_Produtos, "")
            Case Comum.Enumerador.ModuloSistema.Tabelas : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tabelas, "")
            Case Comum.Enumerador.ModuloSistema.Seguranca_Sistema : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Seguranca_Sistema, "")
            Case Comum.Enumerador.ModuloSistema.Registro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Registro, "")
            Case Comum.Enumerador.ModuloSistema.Armazenagem : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Armazenagem, "")
            Case Comum.Enumerador.ModuloSistema.Exportador : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Exportador, "")
            Case Comum.Enumerador.ModuloSistema.Locacao : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Locacao, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one. This lets the Friend _consultar and
    ''' _obter run on a connection, and any transaction, that the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
      Get
        Return _BDados
      End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
      Get
        Return _usuarioVO
      End Get
    End Property

#Region "EVENTOS"
    Public Event AndamentoTipoLogradouro(ByVal DsAndamento As String)
#End Region

    ''' <summary>
    ''' Opens the connection and checks the "Consultar" permission. It then passes both filters
    ''' unchanged to the DAL's _consultar and builds one TipoLogradouroBO per row read. The defaults
    ''' 0 and "" are forwarded as they are. An empty result set yields an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoLogradouro As Integer = 0, Optional ByVal NmTipoLogradouro As String = "") As List(Of TipoLogradouroBO)
        Dim _iTipoLogradouroDAL As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL()
        Dim DR As DbDataReader = Nothing
        Dim TipoLogradouroBO As New List(Of TipoLogradouroBO)
        Try
            ' Opened before the permission check, so the connection is already open when
            ' _acessoPermitido reads the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = _iTipoLogradouroDAL._consultar(BDados, CdTipoLogradouro, NmTipoLogradouro)

            Do While DR.Read
                ' Each object is bound to BDados so it can later persist itself through the same
                ' connection wrapper.
                Dim oTipoLogradouroBO As New TipoLogradouroBO(BDados)

                With oTipoLogradouroBO
                    ' DBNull columns are replaced by neutral defaults so callers never see DBNull.
                    ' For example, a row whose Ds_AbreviadoTipoLogradouro is NULL produces
                    ' DsAbreviadoTipoLogradouro = "" and one whose No_CheckSum is NULL produces
                    ' NoCheckSum = 0.
                    If DR("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = DR("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If DR("Ds_AbreviadoTipoLogradouro") IsNot DBNull.Value Then
                        .DsAbreviadoTipoLogradouro = DR("Ds_AbreviadoTipoLogradouro")
                    Else
                        .DsAbreviadoTipoLogradouro = String.Empty
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = DR("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                TipoLogradouroBO.Add(oTipoLogradouroBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on every exception, including a failed permission check, so the
            ' connection is released on each path. The reader is closed too when one was obtained.
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return TipoLogradouroBO
    End Function

    ''' <summary>
    ''' Rejects code 0 before touching the database. It reads at most one row from the DAL's _obter
    ''' and returns Nothing when no row comes back, so callers must test for Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdTipoLogradouro As Integer) As TipoLogradouroBO
        If CdTipoLogradouro = 0 Then Throw New Exception("Erro na consulta da TipoLogradouro, não foi informado o código para pesquisa")
        Dim _iTipoLogradouroDAL As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL()
        Dim DR As DbDataReader
        Dim oTipoLogradouroBO As TipoLogradouroBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = _iTipoLogradouroDAL._obter(BDados, CdTipoLogradouro)

            ' Only the first row is mapped; any further rows in the reader are ignored.
            If DR.Read Then
                oTipoLogradouroBO = New TipoLogradouroBO(BDados)

                With oTipoLogradouroBO
                    If DR("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = DR("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If DR("Ds_AbreviadoTipoLogradouro") IsNot DBNull.Value Then
                        .DsAbreviadoTipoLogradouro = DR("Ds_AbreviadoTipoLogradouro")
                    Else
                        .DsAbreviadoTipoLogradouro = String.Empty
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = DR("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return oTipoLogradouroBO

    End Function

    ''' <summary>
    ''' Uses the same row mapping as Consultar, with the name filter fixed to "", but never opens or
    ''' closes the connection. It must therefore be called while BDados is already open, for
    ''' instance by another business class built with the Friend constructor inside its own
    ''' transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoLogradouro As Integer = 0) As List(Of TipoLogradouroBO)
        Dim _iTipoLogradouroDAL As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL()
        Dim DR As DbDataReader = Nothing
        Dim TipoLogradouroBO As New List(Of TipoLogradouroBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = _iTipoLogradouroDAL._consultar(BDados, CdTipoLogradouro, "")

            Do While DR.Read
                Dim oTipoLogradouroBO As New TipoLogradouroBO(BDados)

                With oTipoLogradouroBO
                    If DR("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = DR("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If DR("Ds_AbreviadoTipoLogradouro") IsNot DBNull.Value Then
                        .DsAbreviadoTipoLogradouro = DR("Ds_AbreviadoTipoLogradouro")
                    Else
                        .DsAbreviadoTipoLogradouro = String.Empty
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = DR("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                TipoLogradouroBO.Add(oTipoLogradouroBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return TipoLogradouroBO
    End Function

    ''' <summary>
    ''' Counterpart of Obter that expects BDados to be open already and leaves it open. Code 0
    ''' throws, and a missing row returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoLogradouro As Integer) As TipoLogradouroBO
        If CdTipoLogradouro = 0 Then Throw New Exception("Erro na consulta da TipoLogradouro, não foi informado o código para pesquisa")
        Dim _iTipoLogradouroDAL As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL()
        Dim DR As DbDataReader
        Dim TipoLogradouroBO As TipoLogradouroBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = _iTipoLogradouroDAL._obter(BDados, CdTipoLogradouro)

            If DR.Read Then
                Dim oTipoLogradouroBO As New TipoLogradouroBO(BDados)
                With oTipoLogradouroBO
                    If DR("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = DR("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If DR("Ds_AbreviadoTipoLogradouro") IsNot DBNull.Value Then
                        .DsAbreviadoTipoLogradouro = DR("Ds_AbreviadoTipoLogradouro")
                    Else
                        .DsAbreviadoTipoLogradouro = String.Empty
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = DR("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                TipoLogradouroBO = oTipoLogradouroBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return TipoLogradouroBO
    End Function


    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado is True, all in one new transaction. Example: of
    ''' three objects, the first and third are flagged, so only those two call _salvar. If the third
    ''' throws, Scope.Complete is never reached, disposing the scope rolls back the first one's
    ''' write as well, and the exception reaches the caller.
    ''' </summary>
    Public Sub Salvar(ByRef TipoLogradouroBO As List(Of TipoLogradouroBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed and reopened inside the scope
            ' below. A connection opened inside a TransactionScope can enlist in its ambient
            ' transaction; one opened before it would not.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each object receives BDados before _salvar so it writes through the connection
                ' opened inside the scope.
                For Each oTipoLogradouroBO In TipoLogradouroBO
                    If oTipoLogradouroBO.FoiAtualizado Then
                        oTipoLogradouroBO.DefinirBDados(BDados)
                        oTipoLogradouroBO._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the Using block ends. Any earlier exception
                ' skips this line, so disposing the scope rolls everything back.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar, with the same permission check and a new transaction. Here
    ''' _salvar is called without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TipoLogradouroBO As TipoLogradouroBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoLogradouroBO.DefinirBDados(BDados)
                TipoLogradouroBO._salvar()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission rather than "Incluir" and returns an unsaved
    ''' TipoLogradouroBO bound to BDados. The Finally still closes the connection after the return
    ''' value has been built.
    ''' </summary>
    Public Function Novo() As TipoLogradouroBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TipoLogradouroBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks "Incluir", binds the object to BDados and returns whatever Integer _incluir produces.
    ''' Unlike Salvar and Excluir, no TransactionScope is created, so the insert runs on the plain
    ''' open connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoLogradouro As TipoLogradouroBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoLogradouro.DefinirBDados(BDados)
            Return TipoLogradouro._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks "Alterar" and delegates to _alterar on the open connection, without a
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef TipoLogradouro As TipoLogradouroBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoLogradouro.DefinirBDados(BDados)
            TipoLogradouro._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. The first _excluir that throws
    ''' prevents Scope.Complete, so deletions already made earlier in the loop are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef TipoLogradouroBO As List(Of TipoLogradouroBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oTipoLogradouroBO In TipoLogradouroBO
                    oTipoLogradouroBO.DefinirBDados(BDados)
                    oTipoLogradouroBO._excluir()
                Next
                Scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete with the same permission check and its own RequiresNew transaction.
    ''' </summary>
    Public Sub Excluir(ByRef TipoLogradouroBO As TipoLogradouroBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TipoLogradouroBO.DefinirBDados(BDados)
                TipoLogradouroBO._excluir()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the current user through Contexto._obterUsuario, then decides by method name alone.
    ''' "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" return True, and any other name
    ''' throws ErroGenericoException instead of returning False. With the names used by this class,
    ''' the callers' Not checks therefore never raise their own exceptions.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim nValorRet As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : nValorRet = True
            Case "Incluir" : nValorRet = True
            Case "Alterar" : nValorRet = True
            Case "Excluir" : nValorRet = True
            Case "Impremir" : nValorRet = True
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return nValorRet
    End Function

    ''' <summary>
    ''' Looks a record up by name. It rejects an empty string, passes code 0 with the name to the
    ''' DAL's _consultar, maps only the first row returned, and returns Nothing when there is none.
    ''' Example: calling it with "" throws before the connection is ever opened.
    ''' </summary>
    Public Function ObterTipoLogradouro(ByRef NmTipoLogradouro As String) As TipoLogradouroBO
        If NmTipoLogradouro = String.Empty Then Throw New Exception("Erro na consulta da TipoLogradouro, não foi informado o código para pesquisa")
        Dim _iTipoLogradouroDAL As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL()
        Dim DR As DbDataReader
        Dim oTipoLogradouroBO As TipoLogradouroBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = _iTipoLogradouroDAL._consultar(BDados, 0, NmTipoLogradouro)

            If DR.Read Then
                oTipoLogradouroBO = New TipoLogradouroBO(BDados)
                With oTipoLogradouroBO
                    If DR("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = DR("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If DR("Ds_AbreviadoTipoLogradouro") IsNot DBNull.Value Then
                        .DsAbreviadoTipoLogradouro = DR("Ds_AbreviadoTipoLogradouro")
                    Else
                        .DsAbreviadoTipoLogradouro = String.Empty
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = DR("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and the reader on every path, as in Consultar.
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return oTipoLogradouroBO
    End Function
End Class
