' Serves as the business layer for GrupoProdutoTef records, sitting between callers and the data
' layer. Reads fetch an IGrupoProdutoTefDAL from FabricaDeDados, run its query through this
' instance's BancoDeDados and copy each reader row into a GrupoProdutoTefBO, mapping database
' NULLs to 0 or an empty string. Every operation first passes through _acessoPermitido, which
' looks up the user from _usuarioVO. Public methods call AbrirConexao and FecharConexao
' themselves, while the Friend _consultar and _obter leave the connection to their caller. Writes
' hand this instance's BancoDeDados to each business object through DefinirBDados before calling
' that object's own _salvar, _incluir, _alterar or _excluir.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions
Imports System.Data.Common
Public Class GrupoProdutoTefBP

#Region "Construtores"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoProdutoTefBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a BancoDeDados for each listed module, always with an empty second argument. A value
    ''' outside these cases leaves _BDados as Nothing, so every later method that calls
    ''' BDados.AbrirConexao would throw.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.ModuloDesktop
                Me._BDados = New BancoDeDados(ModuloSistema.ModuloDesktop, "")
            Case ModuloSistema.ModuloWeb
                Me._BDados = New BancoDeDados(ModuloSistema.ModuloWeb, "")
            Case ModuloSistema.ServicoEmail
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoEmail, "")
            Case ModuloSistema.ServicoBoleto
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoBoleto, "")
            Case ModuloSistema.ServicoAgenda
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoAgenda, "")
            Case ModuloSistema.ServicoNFCe
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoNFCe, "")
            Case ModuloSistema.ServicoNFe
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoNFe, "")
            Case ModuloSistema.ServicoCTe
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoCTe, "")
            Case ModuloSistema.ServicoMDFe
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoMDFe, "")
            Case ModuloSistema.ServicoSINTEGRA
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoSINTEGRA, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse an existing BancoDeDados, so this instance shares that
    ''' connection. The Friend _consultar and _obter fit this case because they neither open nor
    ''' close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Variáveis Locais"
    ''' <summary>
    ''' Either built by the module constructor or supplied by the caller. It is passed to every DAL
    ''' call and to every business object this class creates or saves.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos"
    Public Event AndamentoGrupoProdutoTef(ByVal DsAndamento As String)
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Returns a list with one object per reader row, and an empty list, never Nothing, when there
    ''' are no rows. The connection is opened before the permission check because _acessoPermitido
    ''' uses BDados to load the user.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdGrupoProdutoTef As Integer = 0) As List(Of GrupoProdutoTefBO)

        Dim _DalGrupoProdutoTef As IGrupoProdutoTefDAL = FabricaDeDados.FabricarGrupoProdutoTefDAL
        Dim _reader As DbDataReader = Nothing
        Dim _lista As New List(Of GrupoProdutoTefBO)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _DalGrupoProdutoTef._consultar(Me.BDados, CdGrupoProdutoTef)
            Do While _reader.Read
                ' Each object is bound to this instance's BancoDeDados, so later _salvar or
                ' _excluir calls on it run against the same database.
                Dim _GrupoProdutoTef As New GrupoProdutoTefBO(Me.BDados)
                With _GrupoProdutoTef
                    ' A NULL column is mapped to a default. For example, a row whose name is NULL
                    ' yields NmGrupoProdutoTef = "" rather than failing on the DBNull assignment.
                    If _reader("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
                        .CdGrupoProdutoTef = _reader("Cd_GrupoProdutoTef")
                    Else
                        .CdGrupoProdutoTef = 0
                    End If
                    If _reader("Nm_GrupoProdutoTef") IsNot DBNull.Value Then
                        .NmGrupoProdutoTef = _reader("Nm_GrupoProdutoTef")
                    Else
                        .NmGrupoProdutoTef = String.Empty
                    End If
                    If _reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lista.Add(_GrupoProdutoTef)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, including a refused permission, so the
            ' connection opened above is always closed.
            Me.BDados.FecharConexao()
            If _reader IsNot Nothing Then _reader.Close()
        End Try
        Return _lista


    End Function

    ''' <summary>
    ''' A code of 0 is rejected before any connection is opened. When the DAL returns no row, the
    ''' result is Nothing. Only the first row is read even if more come back.
    ''' </summary>
    Public Function Obter(ByRef CdGrupoProdutoTef As Integer) As GrupoProdutoTefBO


        If CdGrupoProdutoTef = 0 Then
            Throw New Exception("Erro na consulta da GrupoProdutoTef, não foi informado o código para pesquisa")
        End If
        Dim _DalGrupoProdutoTef As IGrupoProdutoTefDAL = FabricaDeDados.FabricarGrupoProdutoTefDAL
        Dim _reader As DbDataReader
        Dim _GrupoProdutoTef As GrupoProdutoTefBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _DalGrupoProdutoTef._obter(Me.BDados, CdGrupoProdutoTef)
            If _reader.Read Then
                _GrupoProdutoTef = New GrupoProdutoTefBO(Me.BDados)
                With _GrupoProdutoTef
                    If _reader("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
                        .CdGrupoProdutoTef = _reader("Cd_GrupoProdutoTef")
                    Else
                        .CdGrupoProdutoTef = 0
                    End If
                    If _reader("Nm_GrupoProdutoTef") IsNot DBNull.Value Then
                        .NmGrupoProdutoTef = _reader("Nm_GrupoProdutoTef")
                    Else
                        .NmGrupoProdutoTef = String.Empty
                    End If
                    If _reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If _reader IsNot Nothing Then _reader.Close()
        End Try

        Return _GrupoProdutoTef
    End Function
#End Region

#Region "Métodos Friend"
    ''' <summary>
    ''' Does the same mapping as Consultar but never opens or closes the connection, so the caller
    ''' decides the connection's lifetime. The permission check still uses BDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdGrupoProdutoTef As Integer = 0) As List(Of GrupoProdutoTefBO)

        Dim _DalGrupoProdutoTef As IGrupoProdutoTefDAL = FabricaDeDados.FabricarGrupoProdutoTefDAL
        Dim _reader As DbDataReader = Nothing
        Dim _lista As New List(Of GrupoProdutoTefBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _DalGrupoProdutoTef._consultar(Me.BDados, CdGrupoProdutoTef)
            Do While _reader.Read
                Dim _GrupoProdutoTef As New GrupoProdutoTefBO(Me.BDados)
                With _GrupoProdutoTef
                    If _reader("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
                        .CdGrupoProdutoTef = _reader("Cd_GrupoProdutoTef")
                    Else
                        .CdGrupoProdutoTef = 0
                    End If
                    If _reader("Nm_GrupoProdutoTef") IsNot DBNull.Value Then
                        .NmGrupoProdutoTef = _reader("Nm_GrupoProdutoTef")
                    Else
                        .NmGrupoProdutoTef = String.Empty
                    End If
                    If _reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lista.Add(_GrupoProdutoTef)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If _reader IsNot Nothing Then _reader.Close()
        End Try
        Return _lista

    End Function
    ''' <summary>
    ''' Follows the same rules as Obter: code 0 throws, and a missing row returns Nothing. It also
    ''' leaves the connection to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdGrupoProdutoTef As Integer) As GrupoProdutoTefBO

        If CdGrupoProdutoTef = 0 Then
            Throw New Exception("Erro na consulta da GrupoProdutoTef, não foi informado o código para pesquisa")
        End If
        Dim _DalGrupoProdutoTef As IGrupoProdutoTefDAL = FabricaDeDados.FabricarGrupoProdutoTefDAL
        Dim _reader As DbDataReader
        Dim _GrupoProdutoTef As GrupoProdutoTefBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _DalGrupoProdutoTef._obter(Me.BDados, CdGrupoProdutoTef)
            If _reader.Read Then
                _GrupoProdutoTef = New GrupoProdutoTefBO(Me.BDados)
                With _GrupoProdutoTef
                    If _reader("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
                        .CdGrupoProdutoTef = _reader("Cd_GrupoProdutoTef")
                    Else
                        .CdGrupoProdutoTef = 0
                    End If
                    If _reader("Nm_GrupoProdutoTef") IsNot DBNull.Value Then
                        .NmGrupoProdutoTef = _reader("Nm_GrupoProdutoTef")
                    Else
                        .NmGrupoProdutoTef = String.Empty
                    End If
                    If _reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _reader IsNot Nothing Then _reader.Close()
        End Try
        Return _GrupoProdutoTef

    End Function

#End Region

#Region "Persistência"
    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado is true, all inside one transaction scope. If any
    ''' _salvar throws, Complete is never reached, so disposing the scope rolls back every save in
    ''' the batch. An empty list simply completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoProdutoTefBO As List(Of GrupoProdutoTefBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check runs on its own short-lived connection. That connection is
            ' closed so the next one is opened inside the transaction scope.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even when the caller already has an
            ' ambient one, so this batch commits or rolls back on its own.
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _GrupoProdutoTef As GrupoProdutoTefBO In GrupoProdutoTefBO
                    ' Objects that were not changed are skipped. For example, in a list of three
                    ' where only the second has FoiAtualizado set, only that one reaches _salvar.
                    If _GrupoProdutoTef.FoiAtualizado Then
                        _GrupoProdutoTef.DefinirBDados(Me.BDados)
                        _GrupoProdutoTef._salvar()
                    End If
                Next
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not check FoiAtualizado; the object is always passed
    ''' to _salvar within its own scope.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoProdutoTefBO As GrupoProdutoTefBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                GrupoProdutoTefBO.DefinirBDados(Me.BDados)
                GrupoProdutoTefBO._salvar()
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission and returns an unsaved object bound to BDados. The Finally
    ''' block still closes the connection after the Return.
    ''' </summary>
    Public Function Novo() As GrupoProdutoTefBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New GrupoProdutoTefBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer the object's _incluir produces. This runs on the opened connection
    ''' without a TransactionScope, unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef GrupoProdutoTef As GrupoProdutoTefBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            GrupoProdutoTef.DefinirBDados(Me.BDados)
            Return GrupoProdutoTef._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Calls _alterar directly on the opened connection with no TransactionScope, so its atomicity
    ''' rests on _alterar itself.
    ''' </summary>
    Public Sub Alterar(ByRef GrupoProdutoTef As GrupoProdutoTefBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            GrupoProdutoTef.DefinirBDados(Me.BDados)
            GrupoProdutoTef._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' scope. A failure on any item leaves Complete uncalled, so all deletions in the batch are
    ''' rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoProdutoTefBO As List(Of GrupoProdutoTefBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened after the scope is created, following the same close-then-reopen pattern
                ' used by Salvar.
                Me.BDados.AbrirConexao()
                For Each _GrupoProdutoTef As GrupoProdutoTefBO In GrupoProdutoTefBO
                    _GrupoProdutoTef.DefinirBDados(Me.BDados)
                    _GrupoProdutoTef._excluir()
                Next
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single object in its own RequiresNew transaction, using the same
    ''' permission-then-scope sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoProdutoTefBO As GrupoProdutoTefBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                GrupoProdutoTefBO.DefinirBDados(Me.BDados)
                GrupoProdutoTefBO._excluir()
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with BDados, so the callers above open the
    ''' connection first. Each of the five known operation names yields True. Any other name throws
    ''' ErroGenericoException with the name in its message, so the method returns True or throws and
    ''' never returns False. For example, "Imprimir" returns True, while a name not in the list
    ''' raises the exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim _permitido As Boolean = False

        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Imprimir"
                _permitido = True
            Case Else
                ' The message is built as the operation name followed by the support text. For
                ' example, "Listar" produces "...modulo  : Listar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return _permitido
    End Function
#End Region


End Class
