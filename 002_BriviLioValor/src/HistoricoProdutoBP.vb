' Business-layer entry point for product history records. Reads go through an IHistoricoProdutoDAL
' obtained from FabricaDeDados, and each returned row is mapped onto a HistoricoProdutoBO. Writes
' bind each BO to this instance's BancoDeDados and then call the BO's own _salvar, _incluir,
' _alterar or _excluir. Public methods own the connection: they open it, call _acessoPermitido,
' and close it in Finally. The Friend _consultar and _obter neither open nor close it, so they run
' on a connection the caller already holds. Save and delete reopen the connection inside a
' TransactionScope, so their rows commit or roll back together.
Imports BriviLio.Valor.Comum

Public Class HistoricoProdutoBP

    '________________________________CONSTRUTORES________________________________
#Region "CONSTRUTORES"

    'Construtor acessado via BP
    Public Sub New()
        ' Every use of this overload fails, so a caller must choose a module or pass an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe HistoricoProdutoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a private BancoDeDados for the chosen module, with an empty second argument in each
    ''' case, and keeps the user for the permission lookups.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        MyBase.New()

        ' Only the listed modules are handled; for any other value _BDados is never assigned and
        ' stays Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Desenvolvimento : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Desenvolvimento, "")
            Case Enumerador.ModuloSistema.CTa : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CTa, "")
            Case Enumerador.ModuloSistema.Mother : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Mother, "")
            Case Enumerador.ModuloSistema.NFe : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.CTe : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.Sincronizador : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Sincronizador, "")
            Case Enumerador.ModuloSistema.ServerSocket : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ServerSocket, "")
            Case Enumerador.ModuloSistema.Boletos : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Boletos, "")
            Case Enumerador.ModuloSistema.VImportador : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.VImportador, "")
            Case Enumerador.ModuloSistema.NotificacaoNFSE : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NotificacaoNFSE, "")
            Case Enumerador.ModuloSistema.ValorFisco : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFisco, "")

        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns, so this object works on the caller's
    ''' connection instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region
    '________________________________PROPRIEDADES________________________________
#Region "PROPRIEDADES"

    ''' <summary>
    ''' Shared by every method below and passed to each BO through DefinirBDados, so reads and
    ''' writes go through the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Kept only so _acessoPermitido can load the current user through Contexto.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region
    '________________________________EVENTOS PUBLICOS________________________________
#Region "EVENTOS"

    Public Event AndamentoHistoricoProduto(ByVal DsAndamento As String)

#End Region
    '________________________________METODOS PUBLICOS________________________________
#Region "METODOS PUBLICOS"

    '____________________________________________________________________________________________________________________
    '|xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx|
    '____________________________________________________________________________________________________________________
    '|___________________________________ Consultar/Obter ____________________________________|
    '____________________________________________________________________________________________________________________

    Public Function Consultar() As List(Of HistoricoProdutoBO)

        Dim HistoricoProdutoDAL As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim listaHistoricoProdutoBO As New List(Of HistoricoProdutoBO)

        ' The connection is opened before the permission check because _acessoPermitido loads the
        ' user through BDados.
        Try
            Me.BDados.AbrirConexao()

            'Verificar se o usuário tem permissão (GRUPO)
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Every row from the reader becomes one BO; if the reader has no rows, the list is
            ' returned empty rather than Nothing.
            dr = HistoricoProdutoDAL._consultar(Me.BDados, 0)
            While dr.Read
                Dim HistoricoProdutoMunExterior As New HistoricoProdutoBO(Me.BDados)
                With HistoricoProdutoMunExterior
                    ' DBNull columns are turned into Nothing before assignment, so a NULL in the
                    ' database never reaches a BO property as DBNull.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is DBNull.Value Then .CdProduto = dr("Cd_Produto") Else .CdProduto = Nothing
                    If Not dr("Dt_FimAlteracao") Is DBNull.Value Then .DtFimAlteracao = dr("Dt_FimAlteracao") Else .DtFimAlteracao = Nothing
                    If Not dr("Dt_InicioAlteracao") Is DBNull.Value Then .DtInicioAlteracao = dr("Dt_InicioAlteracao") Else .DtInicioAlteracao = Nothing
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    ' Nm_Produto is the only column whose NULL becomes String.Empty instead of
                    ' Nothing. For example, a row with Nm_Produto NULL yields NmProduto = "",
                    ' while a NULL No_CheckSum yields Nothing.
                    If Not dr("Nm_Produto") Is DBNull.Value Then .NmProduto = dr("Nm_Produto") Else .NmProduto = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                listaHistoricoProdutoBO.Add(HistoricoProdutoMunExterior)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the top is closed even
            ' when the permission check or a column read throws.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return listaHistoricoProdutoBO
    End Function

    ''' <summary>
    ''' Same flow as Consultar, but only the first row the reader returns is mapped.
    ''' </summary>
    Public Function Obter() As HistoricoProdutoBO

        Dim HistoricoProdutoDAL As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim histoco As HistoricoProdutoBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            'Verificar se o usuário tem permissão (GRUPO)
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' No key or filter is passed, so which row comes back is decided entirely by the DAL.
            dr = HistoricoProdutoDAL._obter(Me.BDados)
            ' If the reader is empty, histoco stays Nothing and the caller receives Nothing.
            If dr.Read Then
                Dim HistoricoProdutoMunExterior As New HistoricoProdutoBO(Me.BDados)
                With HistoricoProdutoMunExterior
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is DBNull.Value Then .CdProduto = dr("Cd_Produto") Else .CdProduto = Nothing
                    If Not dr("Dt_FimAlteracao") Is DBNull.Value Then .DtFimAlteracao = dr("Dt_FimAlteracao") Else .DtFimAlteracao = Nothing
                    If Not dr("Dt_InicioAlteracao") Is DBNull.Value Then .DtInicioAlteracao = dr("Dt_InicioAlteracao") Else .DtInicioAlteracao = Nothing
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not dr("Nm_Produto") Is DBNull.Value Then .NmProduto = dr("Nm_Produto") Else .NmProduto = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                histoco = HistoricoProdutoMunExterior
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return histoco
    End Function

    ''' <summary>
    ''' Friend variant of Consultar that never opens or closes the connection. BDados must already
    ''' be open, for example through the Friend constructor, and the connection is left as it was
    ''' found.
    ''' </summary>
    Friend Function _consultar() As List(Of HistoricoProdutoBO)

        Dim HistoricoProdutoDAL As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim listaHistoricoProdutoBO As New List(Of HistoricoProdutoBO)

        Try
            'Verificar se o usuário tem permissão (GRUPO)
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = HistoricoProdutoDAL._consultar(Me.BDados, 0)
            While dr.Read
                Dim HistoricoProdutoMunExterior As New HistoricoProdutoBO(Me.BDados)
                With HistoricoProdutoMunExterior
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is DBNull.Value Then .CdProduto = dr("Cd_Produto") Else .CdProduto = Nothing
                    If Not dr("Dt_FimAlteracao") Is DBNull.Value Then .DtFimAlteracao = dr("Dt_FimAlteracao") Else .DtFimAlteracao = Nothing
                    If Not dr("Dt_InicioAlteracao") Is DBNull.Value Then .DtInicioAlteracao = dr("Dt_InicioAlteracao") Else .DtInicioAlteracao = Nothing
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not dr("Nm_Produto") Is DBNull.Value Then .NmProduto = dr("Nm_Produto") Else .NmProduto = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                listaHistoricoProdutoBO.Add(HistoricoProdutoMunExterior)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection remains the caller's responsibility.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return listaHistoricoProdutoBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same rule: the caller must have BDados open, and it is
    ''' not closed here.
    ''' </summary>
    Friend Function _obter() As HistoricoProdutoBO

        Dim HistoricoProdutoDAL As IHistoricoProdutoDAL = FabricaDeDados.FabricarHistoricoProdutoDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim histoco As HistoricoProdutoBO = Nothing

        Try
            'Verificar se o usuário tem permissão (GRUPO)
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = HistoricoProdutoDAL._obter(Me.BDados)
            If dr.Read Then
                Dim HistoricoProdutoMunExterior As New HistoricoProdutoBO(Me.BDados)
                With HistoricoProdutoMunExterior
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is DBNull.Value Then .CdProduto = dr("Cd_Produto") Else .CdProduto = Nothing
                    If Not dr("Dt_FimAlteracao") Is DBNull.Value Then .DtFimAlteracao = dr("Dt_FimAlteracao") Else .DtFimAlteracao = Nothing
                    If Not dr("Dt_InicioAlteracao") Is DBNull.Value Then .DtInicioAlteracao = dr("Dt_InicioAlteracao") Else .DtInicioAlteracao = Nothing
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not dr("Nm_Produto") Is DBNull.Value Then .NmProduto = dr("Nm_Produto") Else .NmProduto = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                histoco = HistoricoProdutoMunExterior
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' Nothing when the DAL returned no row.
        Return histoco
    End Function

    '____________________________________________________________________________________________________________________
    '|___________________________________ Salvar/Incluir/Alterar/Excluir ____________________________________|
    '____________________________________________________________________________________________________________________

    Public Sub Salvar(ByRef HistoricoProdutoBO As List(Of HistoricoProdutoBO))
        ' Saves the whole list in one new transaction. Either every changed BO is saved, or none
        ' is.
        Try
            Me.BDados.AbrirConexao()
            'Verificar se o usuário tem permissão (GRUPO)
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed first, so the one reopened
            ' inside the scope is opened under the new transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even when the caller already has an
            ' ambient one, so this batch commits or rolls back on its own.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each histoco As HistoricoProdutoBO In HistoricoProdutoBO
                    ' Unchanged BOs are skipped. For example, in a list of three where only the
                    ' second has FoiAtualizado True, only the second is bound and saved.
                    If histoco.FoiAtualizado Then
                        histoco.DefinirBDados(Me.BDados)
                        histoco._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. If any of them throws, the
                ' scope is disposed without Complete and the whole batch is rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item save. Unlike the list overload it does not look at FoiAtualizado, so the BO is
    ''' saved even if nothing changed.
    ''' </summary>
    Public Sub Salvar(ByRef HistoricoProdutoBO As HistoricoProdutoBO)
        Try
            Me.BDados.AbrirConexao()
            'Verificar se o usuário tem permissão (GRUPO)
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()


            ' Same close-then-reopen order as the list overload, so this single _salvar runs in
            ' its own new transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                HistoricoProdutoBO.DefinirBDados(Me.BDados)
                HistoricoProdutoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the connection only for the permission check. The returned BO is already bound to
    ''' BDados and is closed again before the caller uses it.
    ''' </summary>
    Public Function Novo() As HistoricoProdutoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Dim HistoricoProduto As New HistoricoProdutoBO(Me.BDados)
            Return HistoricoProduto
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so the insert depends only on what _incluir does on the
    ''' open connection.
    ''' </summary>
    Public Function Incluir(ByRef HistoricoProduto As HistoricoProdutoBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            'Verificar se o usuário tem permissão (GRUPO)
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            Dim ret As Integer
            HistoricoProduto.DefinirBDados(Me.BDados)
            ' The Integer produced by the BO's _incluir is passed back to the caller unchanged.
            ret = HistoricoProduto._incluir

            Return ret
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this has no TransactionScope; the BO is bound to BDados and updated on the
    ''' open connection.
    ''' </summary>
    Public Sub Alterar(ByRef HistoricoProduto As HistoricoProdutoBO)
        Try
            Me.BDados.AbrirConexao()
            'Verificar se o usuário tem permissão (GRUPO)
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            HistoricoProduto.DefinirBDados(Me.BDados)
            HistoricoProduto._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list under one new transaction. Unlike the list Salvar, there is no
    ''' FoiAtualizado filter, so every item is deleted.
    ''' </summary>
    Public Sub Excluir(ByRef HistoricoProdutoBO As List(Of HistoricoProdutoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            'Verificar se o usuário tem permissão (GRUPO)
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            ' The permission connection is already closed, so reopening it here places every
            ' _excluir in the same new transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each historico As HistoricoProdutoBO In HistoricoProdutoBO
                    historico.DefinirBDados(Me.BDados)
                    historico._excluir()
                Next
                ' If any _excluir throws, this is skipped and all deletions in the list are rolled
                ' back together.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete using the same pattern: permission check, close, then reopen inside a
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef HistoricoProdutoBO As HistoricoProdutoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'Verificar se o usuário tem permissão
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                HistoricoProdutoBO.DefinirBDados(Me.BDados)
                HistoricoProdutoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region
    '________________________________METODOS PRIVADOS________________________________
#Region "MÉTODOS PRIVADOS"

    ''' <summary>
    ''' Maps an operation name to a permission result. Callers pass "Consultar", "Incluir",
    ''' "Alterar" or "Excluir", and each public method opens BDados before calling here.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim IcPermissao As Boolean = False
        ' The user is loaded from the stored usuarioVO through the shared BDados, which is why the
        ' connection must be open at this point.
        Dim UsuarioBP As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The match is case-sensitive and exact, so "consultar" or "Imprimir" fall to Case Else.
        ' Each listed name sets the result to True.
        Select Case dsMetodo
            Case "Consultar"
                IcPermissao = True
            Case "Incluir"
                IcPermissao = True
            Case "Alterar"
                IcPermissao = True
            Case "Excluir"
                IcPermissao = True
            Case "Impremir"
                IcPermissao = True
            ' An unknown operation name throws instead of returning False, so a misspelled name at
            ' a call site surfaces as an exception carrying that name.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return IcPermissao
    End Function

#End Region
End Class
