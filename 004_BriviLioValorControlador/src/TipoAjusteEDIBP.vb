' Manages TipoAjusteEDIBO records for one user: each public method opens the shared database
' connection, checks permission for a named operation, and then does its work. Reads go through
' the data-access object from FabricaDeDados, while writes are delegated to the business object
' itself, and every public method closes the connection in Finally. Reads turn each reader row
' into a TipoAjusteEDIBO, replacing database nulls with an empty string or zero. Batch and single
' saves and deletes close the connection after the permission check and reopen it inside a new
' TransactionScope, so their writes run under that transaction. The Friend reads never open or
' close the connection, so they rely on one the caller already opened.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class TipoAjusteEDIBP

    ''' <summary>
    ''' One database object per instance, created when the instance is built and shared by every
    ''' method. It is handed to each business object built or saved here, so they all work over the
    ''' same connection.
    ''' </summary>
    Dim _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio()
    ''' <summary>
    ''' Identifies the user whose record and group _acessoPermitido looks up before each operation.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO

    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        Me._usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTipoAjusteEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one object per row the query yields for the two filters, in reader order. No rows
    ''' gives an empty list rather than Nothing. The zero defaults are passed to the query
    ''' unchanged.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal IdTipoAjusteEDI As Int32 = 0) As List(Of TipoAjusteEDIBO)

        Dim TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
        Dim Rs As Common.DbDataReader = Nothing
        Dim TipoAjusteEDIBOList As New List(Of TipoAjusteEDIBO)

        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user and group through BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Rs = TipoAjusteEDIDAL._consultar(Me.BDados, IdAdministradoraCartao, IdTipoAjusteEDI)
            While Rs.Read

                Dim TipoAjusteEDIBO As New TipoAjusteEDIBO(Me.BDados)

                With TipoAjusteEDIBO
                    ' Null columns become String.Empty or 0; for example, a row with a null
                    ' No_CheckSum yields NoCheckSum = 0. Non-null values are assigned as read.
                    If Not DBNull.Value.Equals(Rs("DsTipoAjusteEDI")) Then .DsTipoAjusteEDI = Rs("DsTipoAjusteEDI") Else .DsTipoAjusteEDI = String.Empty
                    If Not DBNull.Value.Equals(Rs("IdAdministradoraCartao")) Then .IdAdministradoraCartao = Rs("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DBNull.Value.Equals(Rs("IdTipoAjusteEDI")) Then .IdTipoAjusteEDI = Rs("IdTipoAjusteEDI") Else .IdTipoAjusteEDI = 0
                    If Not DBNull.Value.Equals(Rs("No_CheckSum")) Then .NoCheckSum = Rs("No_CheckSum") Else .NoCheckSum = 0
                End With

                TipoAjusteEDIBOList.Add(TipoAjusteEDIBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection and reader are released even
            ' when the permission check or mapping throws.
            Me.BDados.FecharConexao()
            If Not Rs Is Nothing Then Rs.Close()
        End Try

        Return TipoAjusteEDIBOList

    End Function

    ''' <summary>
    ''' Throws before touching the database only when both ids are zero; (5, 0) passes the guard.
    ''' Only the first row is mapped, and Nothing is returned when the query finds no row.
    ''' </summary>
    Public Function Obter(ByRef IdAdministradoraCartao As Int32, ByRef IdTipoAjusteEDI As Int32) As TipoAjusteEDIBO
        If IdAdministradoraCartao = 0 And IdTipoAjusteEDI = 0 Then
            Throw New Exception("Erro na consulta da TipoAjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
        Dim Rs As Common.DbDataReader = Nothing
        Dim TipoAjusteEDIBO As TipoAjusteEDIBO = Nothing

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Rs = TipoAjusteEDIDAL._obter(Me.BDados, IdAdministradoraCartao, IdTipoAjusteEDI)
            If Rs.Read Then

                TipoAjusteEDIBO = New TipoAjusteEDIBO(Me.BDados)

                With TipoAjusteEDIBO
                    If Not DBNull.Value.Equals(Rs("DsTipoAjusteEDI")) Then .DsTipoAjusteEDI = Rs("DsTipoAjusteEDI") Else .DsTipoAjusteEDI = String.Empty
                    If Not DBNull.Value.Equals(Rs("IdAdministradoraCartao")) Then .IdAdministradoraCartao = Rs("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DBNull.Value.Equals(Rs("IdTipoAjusteEDI")) Then .IdTipoAjusteEDI = Rs("IdTipoAjusteEDI") Else .IdTipoAjusteEDI = 0
                    If Not DBNull.Value.Equals(Rs("No_CheckSum")) Then .NoCheckSum = Rs("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Rs Is Nothing Then Rs.Close()
        End Try

        Return TipoAjusteEDIBO

    End Function
    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes the connection. The
    ''' caller must already have BDados open, and it is still open afterwards; only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal IdTipoAjusteEDI As Int32 = 0) As List(Of TipoAjusteEDIBO)

        Dim TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
        Dim Rs As Common.DbDataReader = Nothing
        Dim TipoAjusteEDIBOList As New List(Of TipoAjusteEDIBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Rs = TipoAjusteEDIDAL._consultar(Me.BDados, IdAdministradoraCartao, IdTipoAjusteEDI)
            While Rs.Read

                Dim TipoAjusteEDIBO As New TipoAjusteEDIBO(Me.BDados)

                With TipoAjusteEDIBO
                    If Not DBNull.Value.Equals(Rs("DsTipoAjusteEDI")) Then .DsTipoAjusteEDI = Rs("DsTipoAjusteEDI") Else .DsTipoAjusteEDI = String.Empty
                    If Not DBNull.Value.Equals(Rs("IdAdministradoraCartao")) Then .IdAdministradoraCartao = Rs("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DBNull.Value.Equals(Rs("IdTipoAjusteEDI")) Then .IdTipoAjusteEDI = Rs("IdTipoAjusteEDI") Else .IdTipoAjusteEDI = 0
                    If Not DBNull.Value.Equals(Rs("No_CheckSum")) Then .NoCheckSum = Rs("No_CheckSum") Else .NoCheckSum = 0
                End With

                TipoAjusteEDIBOList.Add(TipoAjusteEDIBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not Rs Is Nothing Then Rs.Close()
        End Try

        Return TipoAjusteEDIBOList

    End Function
    ''' <summary>
    ''' Same guard and mapping as Obter, with the same connection rule as _consultar: the caller
    ''' opens and closes BDados.
    ''' </summary>
    Friend Function _obter(ByRef IdAdministradoraCartao As Int32, ByRef IdTipoAjusteEDI As Int32) As TipoAjusteEDIBO
        If IdAdministradoraCartao = 0 And IdTipoAjusteEDI = 0 Then
            Throw New Exception("Erro na consulta da TipoAjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
        Dim Rs As Common.DbDataReader = Nothing
        Dim TipoAjusteEDIBO As TipoAjusteEDIBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Rs = TipoAjusteEDIDAL._obter(Me.BDados, IdAdministradoraCartao, IdTipoAjusteEDI)
            If Rs.Read Then

                TipoAjusteEDIBO = New TipoAjusteEDIBO(Me.BDados)

                With TipoAjusteEDIBO
                    If Not DBNull.Value.Equals(Rs("DsTipoAjusteEDI")) Then .DsTipoAjusteEDI = Rs("DsTipoAjusteEDI") Else .DsTipoAjusteEDI = String.Empty
                    If Not DBNull.Value.Equals(Rs("IdAdministradoraCartao")) Then .IdAdministradoraCartao = Rs("IdAdministradoraCartao") Else .IdAdministradoraCartao = 0
                    If Not DBNull.Value.Equals(Rs("IdTipoAjusteEDI")) Then .IdTipoAjusteEDI = Rs("IdTipoAjusteEDI") Else .IdTipoAjusteEDI = 0
                    If Not DBNull.Value.Equals(Rs("No_CheckSum")) Then .NoCheckSum = Rs("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not Rs Is Nothing Then Rs.Close()
        End Try

        Return TipoAjusteEDIBO

    End Function

    ''' <summary>
    ''' Saves only the elements whose FoiAtualizado is True and skips the rest. All saves share one
    ''' transaction. If any _salvar throws, Complete is never reached, and disposing the scope rolls
    ''' back the saves already made in the batch.
    ''' </summary>
    Public Sub Salvar(ByRef TipoAjusteEDIBO As List(Of TipoAjusteEDIBO))

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the check so that the connection reopened inside the scope below is
            ' opened under the new transaction. RequiresNew keeps this transaction separate from
            ' any the caller has open.
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _TipoAjusteEDIBO As TipoAjusteEDIBO In TipoAjusteEDIBO

                    If _TipoAjusteEDIBO.FoiAtualizado Then
                        ' Binds the item to this instance's database object before saving, so its
                        ' writes use the connection opened inside the scope.
                        _TipoAjusteEDIBO.DefinirBDados(Me.BDados)
                        _TipoAjusteEDIBO._salvar()
                    End If

                Next
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as the batch save for one object, except the object is saved whether or not
    ''' FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef TipoAjusteEDIBO As TipoAjusteEDIBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoAjusteEDIBO.DefinirBDados(Me.BDados)
                TipoAjusteEDIBO._salvar()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission. The returned object holds BDados, whose connection Finally
    ''' closes before the caller receives it.
    ''' </summary>
    Public Function Novo() As TipoAjusteEDIBO

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Returning from inside Try still runs Finally, so the connection is closed after the
            ' object is built.
            Return New TipoAjusteEDIBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Returns whatever _incluir returns. No TransactionScope is used here, so the insert runs
    ''' under whatever transaction, if any, is already active. Finally closes the connection after
    ''' that value is computed.
    ''' </summary>
    Public Function Incluir(ByRef TipoAjusteEDI As TipoAjusteEDIBO) As Int32

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoAjusteEDI.DefinirBDados(Me.BDados)
            Return TipoAjusteEDI._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Like Incluir, it runs without its own TransactionScope, after checking the Alterar
    ''' permission.
    ''' </summary>
    Public Sub Alterar(ByRef TipoAjusteEDI As TipoAjusteEDIBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoAjusteEDI.DefinirBDados(Me.BDados)
            TipoAjusteEDI._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every element in one RequiresNew transaction, without checking FoiAtualizado. A
    ''' failure on any item leaves the scope incomplete, so the deletions already made are rolled
    ''' back.
    ''' </summary>
    Public Sub Excluir(ByRef TipoAjusteEDIBO As List(Of TipoAjusteEDIBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so the connection reopened below is opened inside the new scope.
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each _TipoAjusteEDIBO As TipoAjusteEDIBO In TipoAjusteEDIBO
                    _TipoAjusteEDIBO.DefinirBDados(Me.BDados)
                    _TipoAjusteEDIBO._excluir()
                Next
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Same as the batch delete for a single object.
    ''' </summary>
    Public Sub Excluir(ByRef TipoAjusteEDIBO As TipoAjusteEDIBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                TipoAjusteEDIBO.DefinirBDados(Me.BDados)
                TipoAjusteEDIBO._excluir()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the user from _usuarioVO and then that user's group, both through BDados, so callers
    ''' must have the connection open. Returns True for the five listed operation names. Any other
    ''' name throws ErroGenericoException rather than returning False. Errors from the user or group
    ''' lookup surface before the name is examined.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        _acessoPermitido = False

        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados, _usuarioVO)
        Dim _GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, _UsuarioBO.IdGrupoUsuario)

        Select Case dsMetodo

            Case "Consultar"
                _acessoPermitido = True

            Case "Incluir"
                _acessoPermitido = True

            Case "Alterar"
                _acessoPermitido = True

            Case "Excluir"
                _acessoPermitido = True

            Case "Imprimir"
                _acessoPermitido = True

            Case Else

                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select

    End Function

End Class
