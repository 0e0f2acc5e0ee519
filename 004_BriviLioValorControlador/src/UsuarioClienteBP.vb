' Provides a business layer for client-user records on top of a data-access object obtained from
' FabricaDeDados, combining a permission check, connection handling and transactions. Each public
' method opens the shared BDados connection, runs _acessoPermitido and closes the connection in
' Finally. Writes close the connection after the check and reopen it inside a new
' TransactionScope, so their inserts, updates or deletes commit or roll back together. Reads turn
' DbDataReader rows into UsuarioClienteBO objects, each bound to the same BDados instance. The
' Friend variants _consultar and _obter never open or close the connection, so they expect a
' caller that already holds it open.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Public Class UsuarioClienteBP
    ''' <summary>
    ''' One database object is shared by every method and handed to each business object built or
    ''' saved here. Its open or closed state changes from call to call, so only the Friend reads may
    ''' assume it is already open.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the caller and is passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' The database object is created once per instance, so all later calls and every business
    ''' object they bind share it.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _BDados = FabricaDeDados.BancoDeDadosBriviLio("")
        _usuarioVO = UsuarioVO
    End Sub

#Region "Propriedades"

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Métodos de Consulta"


    ''' <summary>
    ''' Reads until Read returns False, so an empty result gives an empty list, never Nothing. With
    ''' the default 0 for IdUsuarioCliente, any filtering is left to DAO._consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdUsuarioCliente As Integer = 0) As List(Of UsuarioClienteBO)
        Dim DAO As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of UsuarioClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                throw new ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAO._consultar(BDados, IdUsuarioCliente)
            Do While dr.Read
                Dim ob As New UsuarioClienteBO(BDados)
                With ob
                    ' Each nullable column falls back to a default: text becomes String.Empty and
                    ' numbers become 0. For example, a row with NmCliente NULL and No_CheckSum 17
                    ' yields NmCliente "" and NoCheckSum 17.
                    If dr.Item("DsEmail") IsNot DBNull.Value Then .DsEmail = CStr(dr.Item("DsEmail")) Else .DsEmail = String.Empty
                    If dr.Item("DsTelefone") IsNot DBNull.Value Then .DsTelefone = CStr(dr.Item("DsTelefone")) Else .DsTelefone = String.Empty
                    If dr.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr.Item("IdCliente")) Else .IdCliente = 0
                    If dr.Item("IdUsuarioCliente") IsNot DBNull.Value Then .IdUsuarioCliente = CInt(dr.Item("IdUsuarioCliente")) Else .IdUsuarioCliente = 0
                    If dr.Item("NmUsuarioCliente") IsNot DBNull.Value Then .NmUsuarioCliente = CStr(dr.Item("NmUsuarioCliente")) Else .NmUsuarioCliente = String.Empty
                    If dr.Item("NmCliente") IsNot DBNull.Value Then .NmCliente = CStr(dr.Item("NmCliente")) Else .NmCliente = String.Empty
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lista.Add(ob)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' This runs on both success and error. The reader is closed only if the DAL call got
            ' far enough to assign it.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return lista
    End Function
    ''' <summary>
    ''' A zero id is rejected before any connection is opened. Only the first row is read, and a
    ''' valid id with no matching row returns Nothing instead of throwing, so callers must check the
    ''' result.
    ''' </summary>
    Public Function Obter(ByRef IdUsuarioCliente As Integer) As UsuarioClienteBO
        If IdUsuarioCliente = 0 Then
            Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o código para pesquisa")
        End If
        Dim DAO As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim item As UsuarioClienteBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAO._obter(BDados, IdUsuarioCliente)
            If dr.Read Then
                Dim ob As New UsuarioClienteBO(BDados)
                With ob
                    If dr.Item("DsEmail") IsNot DBNull.Value Then .DsEmail = CStr(dr.Item("DsEmail")) Else .DsEmail = String.Empty
                    If dr.Item("DsTelefone") IsNot DBNull.Value Then .DsTelefone = CStr(dr.Item("DsTelefone")) Else .DsTelefone = String.Empty
                    If dr.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr.Item("IdCliente")) Else .IdCliente = 0
                    If dr.Item("IdUsuarioCliente") IsNot DBNull.Value Then .IdUsuarioCliente = CInt(dr.Item("IdUsuarioCliente")) Else .IdUsuarioCliente = 0
                    If dr.Item("NmUsuarioCliente") IsNot DBNull.Value Then .NmUsuarioCliente = CStr(dr.Item("NmUsuarioCliente")) Else .NmUsuarioCliente = String.Empty
                    If dr.Item("NmCliente") IsNot DBNull.Value Then .NmCliente = CStr(dr.Item("NmCliente")) Else .NmCliente = String.Empty
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                item = ob
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return item
    End Function
    ''' <summary>
    ''' Uses the same row mapping as Consultar but leaves BDados untouched. The caller must open the
    ''' connection before this call and close it afterwards, which lets the read share a connection
    ''' the caller already controls.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdUsuarioCliente As Integer = 0) As List(Of UsuarioClienteBO)
        Dim DAO As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of UsuarioClienteBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                throw new ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAO._consultar(BDados, IdUsuarioCliente)
            Do While dr.Read
                Dim ob As New UsuarioClienteBO(BDados)
                With ob
                    If dr.Item("DsEmail") IsNot DBNull.Value Then .DsEmail = CStr(dr.Item("DsEmail")) Else .DsEmail = String.Empty
                    If dr.Item("DsTelefone") IsNot DBNull.Value Then .DsTelefone = CStr(dr.Item("DsTelefone")) Else .DsTelefone = String.Empty
                    If dr.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr.Item("IdCliente")) Else .IdCliente = 0
                    If dr.Item("IdUsuarioCliente") IsNot DBNull.Value Then .IdUsuarioCliente = CInt(dr.Item("IdUsuarioCliente")) Else .IdUsuarioCliente = 0
                    If dr.Item("NmUsuarioCliente") IsNot DBNull.Value Then .NmUsuarioCliente = CStr(dr.Item("NmUsuarioCliente")) Else .NmUsuarioCliente = String.Empty
                    If dr.Item("NmCliente") IsNot DBNull.Value Then .NmCliente = CStr(dr.Item("NmCliente")) Else .NmCliente = String.Empty
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lista.Add(ob)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return lista
    End Function
    ''' <summary>
    ''' Like Obter without connection handling: zero throws, no row returns Nothing, and BDados must
    ''' already be open.
    ''' </summary>
    Friend Function _obter(ByRef IdUsuarioCliente As Integer) As UsuarioClienteBO
        If IdUsuarioCliente = 0 Then
            Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o código para pesquisa")
        End If
        Dim DAO As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim item As UsuarioClienteBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAO._obter(BDados, IdUsuarioCliente)
            If dr.Read Then
                Dim ob As New UsuarioClienteBO(BDados)
                With ob
                    If dr.Item("DsEmail") IsNot DBNull.Value Then .DsEmail = CStr(dr.Item("DsEmail")) Else .DsEmail = String.Empty
                    If dr.Item("DsTelefone") IsNot DBNull.Value Then .DsTelefone = CStr(dr.Item("DsTelefone")) Else .DsTelefone = String.Empty
                    If dr.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr.Item("IdCliente")) Else .IdCliente = 0
                    If dr.Item("IdUsuarioCliente") IsNot DBNull.Value Then .IdUsuarioCliente = CInt(dr.Item("IdUsuarioCliente")) Else .IdUsuarioCliente = 0
                    If dr.Item("NmUsuarioCliente") IsNot DBNull.Value Then .NmUsuarioCliente = CStr(dr.Item("NmUsuarioCliente")) Else .NmUsuarioCliente = String.Empty
                    If dr.Item("NmCliente") IsNot DBNull.Value Then .NmCliente = CStr(dr.Item("NmCliente")) Else .NmCliente = String.Empty
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                item = ob
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return item
    End Function
#End Region

#Region "Métodos de Persistência dos Dados"

    ''' <summary>
    ''' The permission check runs on a plain connection, which is then closed. The connection is
    ''' reopened inside the scope so that it enlists in the new transaction. Only items whose
    ''' FoiAtualizado is True are rebound and saved; the rest are skipped. If any _salvar throws,
    ''' Complete is never reached and disposing the scope rolls back every item already saved in the
    ''' loop.
    ''' </summary>
    Public Sub Salvar(ByRef UsuarioClienteBO As List(Of UsuarioClienteBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one, so this commit or
            ' rollback does not follow an outer scope.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item In UsuarioClienteBO
                    If item.FoiAtualizado Then
                        ' Rebinding makes _salvar use the connection opened inside the scope, even
                        ' when the item was created by another instance.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' This single-object overload always saves and does not consult FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef UsuarioClienteBO As UsuarioClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                UsuarioClienteBO.DefinirBDados(BDados)
                UsuarioClienteBO._salvar()
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty business object bound to BDados. Finally closes the connection after the
    ''' return value is built, so the object holds a closed BDados until DefinirBDados rebinds it
    ''' when it is saved or inserted.
    ''' </summary>
    Public Function Novo() As UsuarioClienteBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New UsuarioClienteBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' The value from _incluir is assigned to the function name and returned once the scope
    ''' commits. If _incluir throws, nothing is returned and the insert is rolled back.
    ''' </summary>
    Public Function Incluir(ByRef UsuarioCliente As UsuarioClienteBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            BDados.FecharConexao()
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                UsuarioCliente.DefinirBDados(BDados)
                Incluir = UsuarioCliente._incluir
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other writes, _alterar runs on the connection opened for the permission check,
    ''' without creating its own TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef UsuarioCliente As UsuarioClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            UsuarioCliente.DefinirBDados(BDados)
            UsuarioCliente._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter. All deletions share one new
    ''' transaction, so a failure on any item undoes the whole batch.
    ''' </summary>
    Public Sub Excluir(ByRef UsuarioClienteBO As List(Of UsuarioClienteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item In UsuarioClienteBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' The single-object overload follows the same close, reopen and enlist sequence for one
    ''' delete.
    ''' </summary>
    Public Sub Excluir(ByRef UsuarioClienteBO As UsuarioClienteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                UsuarioClienteBO.DefinirBDados(BDados)
                UsuarioClienteBO._excluir()
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "modulos de segurança"
    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario using BDados, which is why the public callers
    ''' open the connection first. Returns True for each of the five names Consultar, Incluir,
    ''' Alterar, Excluir and Imprimir. The callers' "no permission" branches are therefore reached
    ''' only if a case here sets False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _autorizado As Boolean = False
        Dim us As UsuarioBO = Contexto._obterUsuario(BDados, usuarioVO)

        Select Case dsMetodo
            Case "Consultar"
                _autorizado = True
            Case "Incluir"
                _autorizado = True
            Case "Alterar"
                _autorizado = True
            Case "Excluir"
                _autorizado = True
            Case "Imprimir"
                _autorizado = True
            Case Else
                ' Any other name, including a misspelled one, throws this error with the name in
                ' the message, so a new operation name must be added as a case before a caller can
                ' use it.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return _autorizado
    End Function
#End Region

#Region "Comunicação com o usuário"

    Public Event AndamentoUsuarioCliente(ByVal DsAndamento As String)
#End Region

End Class
