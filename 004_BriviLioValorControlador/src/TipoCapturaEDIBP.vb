' Business-layer controller for EDI capture types. Each public operation opens the shared
' BancoDeDados connection, checks the caller's permission, then either maps DbDataReader rows into
' TipoCapturaEDIBO objects or hands each object to its own _salvar, _incluir, _alterar or
' _excluir. The connection is closed again in Finally. The Friend _consultar and _obter do the
' same reads but leave the connection alone, so a caller must already have opened it. The list
' forms of Salvar and Excluir, and both Salvar and Excluir overloads generally, run their writes
' inside a new TransactionScope, while Incluir and Alterar do not.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class TipoCapturaEDIBP
    ''' <summary>
    ''' Created once per controller from the factory and shared by every method and by every BO
    ''' built here, so AbrirConexao/FecharConexao calls anywhere in this class toggle the same
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' Identity that _acessoPermitido resolves to a UsuarioBO and its group before each operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub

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

    Public Event AndamentoTipoCapturaEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Maps every row returned by the DAL for the given filters into a new BO. Returns an empty
    ''' list, not Nothing, when no row matches. The default "" and 0 are passed to the DAL
    ''' unchanged.
    ''' </summary>
    Public Function Consultar(Optional ByVal DsTipoCaptura As String = "",
                                    Optional ByVal IdTipoCaptura As Int32 = 0) As List(Of TipoCapturaEDIBO)
        Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL
        Dim _DR As DbDataReader = Nothing
        Dim _TipoCapturaEDIBO As TipoCapturaEDIBO
        Dim _ListaTipoCapturaEDIBO As New List(Of TipoCapturaEDIBO)
        Try
            BDados.AbrirConexao()
            ' The check comes after AbrirConexao because _acessoPermitido loads the user and group
            ' through BDados.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DR = _TipoCapturaEDIDAL._consultar(BDados, DsTipoCaptura, IdTipoCaptura)
            Do While _DR.Read
                ' Each BO gets the same BDados so it can later persist itself with this
                ' controller's connection.
                _TipoCapturaEDIBO = New TipoCapturaEDIBO(BDados)
                With _TipoCapturaEDIBO
                    ' DBNull becomes String.Empty or 0, so a BO with IdTipoCaptura 0 may come from
                    ' a null column.
                    If _DR("DsTipoCaptura") IsNot DBNull.Value Then .DsTipoCaptura = CStr(_DR("DsTipoCaptura")) Else .DsTipoCaptura = String.Empty
                    If _DR("IdTipoCaptura") IsNot DBNull.Value Then .IdTipoCaptura = CInt(_DR("IdTipoCaptura")) Else .IdTipoCaptura = 0
                    If _DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DR("No_CheckSum")) Else .NoCheckSum = 0
                End With

                _ListaTipoCapturaEDIBO.Add(_TipoCapturaEDIBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. The reader is closed only if the DAL call got far
            ' enough to return one.
            BDados.FecharConexao()
            If _DR IsNot Nothing Then _DR.Close()
        End Try
        Return _ListaTipoCapturaEDIBO
    End Function

    ''' <summary>
    ''' Reads at most the first row of the DAL's _obter result and ignores any others. It returns
    ''' Nothing when the reader is empty, so callers must test for it.
    ''' </summary>
    Public Function Obter() As TipoCapturaEDIBO
        Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL
        Dim _DR As DbDataReader = Nothing
        Dim _TipoCapturaEDIBO As TipoCapturaEDIBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DR = _TipoCapturaEDIDAL._obter(BDados)
            If _DR.Read Then
                _TipoCapturaEDIBO = New TipoCapturaEDIBO(BDados)
                With _TipoCapturaEDIBO
                    If _DR("DsTipoCaptura") IsNot DBNull.Value Then .DsTipoCaptura = CStr(_DR("DsTipoCaptura")) Else .DsTipoCaptura = String.Empty
                    If _DR("IdTipoCaptura") IsNot DBNull.Value Then .IdTipoCaptura = CInt(_DR("IdTipoCaptura")) Else .IdTipoCaptura = 0
                    If _DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DR("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _DR IsNot Nothing Then _DR.Close()
        End Try
        Return _TipoCapturaEDIBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must have the
    ''' connection open, and it stays open afterwards. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DsTipoCaptura As String = "",
                                    Optional ByVal IdTipoCaptura As Int32 = 0) As List(Of TipoCapturaEDIBO)
        Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL
        Dim _DR As DbDataReader = Nothing
        Dim _TipoCapturaEDIBO As TipoCapturaEDIBO
        Dim _ListaTipoCapturaEDIBO As New List(Of TipoCapturaEDIBO)
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DR = _TipoCapturaEDIDAL._consultar(BDados, DsTipoCaptura, IdTipoCaptura)
            Do While _DR.Read
                _TipoCapturaEDIBO = New TipoCapturaEDIBO(BDados)
                With _TipoCapturaEDIBO
                    If _DR("DsTipoCaptura") IsNot DBNull.Value Then .DsTipoCaptura = CStr(_DR("DsTipoCaptura")) Else .DsTipoCaptura = String.Empty
                    If _DR("IdTipoCaptura") IsNot DBNull.Value Then .IdTipoCaptura = CInt(_DR("IdTipoCaptura")) Else .IdTipoCaptura = 0
                    If _DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DR("No_CheckSum")) Else .NoCheckSum = 0
                End With

                _ListaTipoCapturaEDIBO.Add(_TipoCapturaEDIBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If _DR IsNot Nothing Then _DR.Close()
        End Try
        Return _ListaTipoCapturaEDIBO
    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter: it needs an open BDados, returns Nothing when no
    ''' row is read, and closes only the reader.
    ''' </summary>
    Friend Function _obter() As TipoCapturaEDIBO
        Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL
        Dim _DR As DbDataReader = Nothing
        Dim _TipoCapturaEDIBO As TipoCapturaEDIBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DR = _TipoCapturaEDIDAL._obter(BDados)
            If _DR.Read Then
                _TipoCapturaEDIBO = New TipoCapturaEDIBO(BDados)
                With _TipoCapturaEDIBO
                    If _DR("DsTipoCaptura") IsNot DBNull.Value Then .DsTipoCaptura = CStr(_DR("DsTipoCaptura")) Else .DsTipoCaptura = String.Empty
                    If _DR("IdTipoCaptura") IsNot DBNull.Value Then .IdTipoCaptura = CInt(_DR("IdTipoCaptura")) Else .IdTipoCaptura = 0
                    If _DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DR("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _DR IsNot Nothing Then _DR.Close()
        End Try
        Return _TipoCapturaEDIBO
    End Function


    ''' <summary>
    ''' Saves only items whose FoiAtualizado is True; unchanged items are skipped without touching
    ''' the database. ByRef has no effect on which items are processed.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCapturaEDIBO As List(Of TipoCapturaEDIBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection is closed after the permission check and reopened inside the scope,
            ' so that it is opened while the new ambient transaction is current.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller holds, so
            ' a caller's rollback does not undo these saves.
            Using _Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _item As TipoCapturaEDIBO In TipoCapturaEDIBO
                    If _item.FoiAtualizado Then
                        ' Rebinds each item to this controller's BDados, since items may have been
                        ' built by another controller instance with a different one.
                        _item.DefinirBDados(BDados)
                        _item._salvar()
                    End If
                Next
                ' Reached only after every selected item has saved. An exception skips Complete,
                ' and disposing the scope at End Using then rolls the work back.
                _Tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this saves the object without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCapturaEDIBO As TipoCapturaEDIBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using _Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoCapturaEDIBO.DefinirBDados(BDados)
                TipoCapturaEDIBO._salvar()
                _Tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Asks for "Alterar" permission, not "Incluir". It returns an unsaved BO bound to BDados;
    ''' Finally closes the connection after the Return value has been built.
    ''' </summary>
    Public Function Novo() As TipoCapturaEDIBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New TipoCapturaEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Int32 _incluir produces. No TransactionScope is used, so the insert is
    ''' committed or not according to the connection's own behaviour.
    ''' </summary>
    Public Function Incluir(ByRef TipoCapturaEDI As TipoCapturaEDIBO) As Int32
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            TipoCapturaEDI.DefinirBDados(BDados)
            Return TipoCapturaEDI._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates through _alterar on the open connection without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCapturaEDI As TipoCapturaEDIBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TipoCapturaEDI.DefinirBDados(BDados)
            TipoCapturaEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list with no FoiAtualizado filter. A failure on any item leaves
    ''' the scope uncompleted, so none of the deletes are kept.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCapturaEDIBO As List(Of TipoCapturaEDIBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using _Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _item As TipoCapturaEDIBO In TipoCapturaEDIBO
                    _item.DefinirBDados(BDados)
                    _item._excluir()
                Next
                _Tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete inside its own RequiresNew scope, reopening the connection there as the
    ''' list overload does.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCapturaEDIBO As TipoCapturaEDIBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using _Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoCapturaEDIBO.DefinirBDados(BDados)
                TipoCapturaEDIBO._excluir()
                _Tr.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user, and from the user's IdGrupoUsuario the group, through BDados, so an open
    ''' connection is a precondition. Each of the five recognized names returns True; any other name
    ''' throws instead of returning False. For example, "Imprimir" yields True, while "Listar"
    ''' raises ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _retorno As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim _grupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, _usuarioBO.IdGrupoUsuario)

        Select Case dsMetodo
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Imprimir"
                _retorno = True
            Case Else
                ' The message places dsMetodo, followed by the support text, into the {0} slot.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select


        Return _retorno
    End Function

End Class
