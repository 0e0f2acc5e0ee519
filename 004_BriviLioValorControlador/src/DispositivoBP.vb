' Handles device records between callers and the data layer: each public method opens the shared
' BancoDeDados connection, checks the user's permission, then either reads rows through the device
' DAL into DispositivoBO objects or hands the connection to each DispositivoBO and calls its
' internal save, insert, update or delete method. The Friend _consultar and _obter variants do the
' same reads but leave the connection to the caller, so they can run inside work that already
' holds it open. List saves and all deletes run inside a new TransactionScope: the permission
' check uses a connection that is closed before the scope starts, and the connection is reopened
' inside the scope for the writes. _acessoPermitido needs an open connection because it loads the
' user and group through it, which is why every public method opens the connection before
' checking.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class DispositivoBP
    Public Event AndamentoDispositivo(ByVal DsAndamento As String)
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' One database object per instance, taken from the factory when the instance is created; every
    ''' method and every DispositivoBO built here shares it, so it opens and closes repeatedly over
    ''' the instance's life.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio
    ''' <summary>
    ''' Identifies the caller; _acessoPermitido passes it to Contexto to load the user record on
    ''' each call.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Filters default to 0 or empty string and go to the DAL unchanged; how the DAL treats them
    ''' decides the match. If no row matches, an empty list is returned, not Nothing.
    ''' </summary>
    Public Function Consultar(
                        Optional ByVal IdDispositivo As Integer = 0,
                        Optional ByVal NmDispositivo As String = "",
                        Optional ByVal NmUsuario As String = "",
                        Optional ByVal DsSerie As String = ""
                        ) As List(Of DispositivoBO)

        Dim DispositivoDAL As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL
        Dim dt As DbDataReader = Nothing
        Dim ret As New List(Of DispositivoBO)
        Try
            ' The connection must be open before the permission check, since _acessoPermitido
            ' reads the user and group through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dt = DispositivoDAL._consultar(BDados, IdDispositivo, NmDispositivo, NmUsuario, DsSerie)
            While dt.Read()
                Dim obj As New DispositivoBO(BDados)
                With obj
                    ' Each column is mapped with a default for DBNull, so a null No_CheckSum
                    ' becomes 0 and a null IcEServidorBD becomes False rather than failing in CInt
                    ' or CBool.
                    .DsSenha = If(dt("DsSenha") Is DBNull.Value, String.Empty, CStr(dt("DsSenha")))
                    .DsSerie = If(dt("DsSerie") Is DBNull.Value, String.Empty, CStr(dt("DsSerie")))
                    .IcEServidorBD = If(dt("IcEServidorBD") Is DBNull.Value, False, CBool(dt("IcEServidorBD")))
                    .IdDispositivo = If(dt("IdDispositivo") Is DBNull.Value, 0, CInt(dt("IdDispositivo")))
                    .NmDispositivo = If(dt("NmDispositivo") Is DBNull.Value, String.Empty, CStr(dt("NmDispositivo")))
                    .NmUsuario = If(dt("NmUsuario") Is DBNull.Value, String.Empty, CStr(dt("NmUsuario")))
                    .NoCheckSum = If(dt("No_CheckSum") Is DBNull.Value, 0, CInt(dt("No_CheckSum")))
                End With
                ' Each object keeps a reference to the shared BDados, so it can later be saved
                ' with the same database object.
                ret.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection opened above is closed even
            ' when the permission check throws.
            BDados.FecharConexao()
            If Not dt Is Nothing Then
                dt.Close()
            End If
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' A zero id is rejected before any connection is opened. Returns Nothing when the DAL gives no
    ''' row; the id is passed ByRef but is not changed here.
    ''' </summary>
    Public Function Obter(ByRef IdDispositivo As Integer) As DispositivoBO

        If IdDispositivo = 0 Then
            Throw New Exception("Erro na consulta da Dispositivo, não foi informado o código para pesquisa")
        End If
        Dim DispositivoDAL As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL
        Dim dt As DbDataReader = Nothing
        Dim ret As DispositivoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dt = DispositivoDAL._obter(BDados, IdDispositivo)
            ' Only the first row is read; any further rows from the DAL are ignored.
            If dt.Read() Then
                Dim obj As New DispositivoBO(BDados)
                With obj
                    .DsSenha = If(dt("DsSenha") Is DBNull.Value, String.Empty, CStr(dt("DsSenha")))
                    .DsSerie = If(dt("DsSerie") Is DBNull.Value, String.Empty, CStr(dt("DsSerie")))
                    .IcEServidorBD = If(dt("IcEServidorBD") Is DBNull.Value, False, CBool(dt("IcEServidorBD")))
                    .IdDispositivo = If(dt("IdDispositivo") Is DBNull.Value, 0, CInt(dt("IdDispositivo")))
                    .NmDispositivo = If(dt("NmDispositivo") Is DBNull.Value, String.Empty, CStr(dt("NmDispositivo")))
                    .NmUsuario = If(dt("NmUsuario") Is DBNull.Value, String.Empty, CStr(dt("NmUsuario")))
                    .NoCheckSum = If(dt("No_CheckSum") Is DBNull.Value, 0, CInt(dt("No_CheckSum")))
                End With
                ret = obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dt Is Nothing Then
                dt.Close()
            End If
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but never opens or closes the connection: the caller must already
    ''' have BDados open, both for the permission lookup and for the DAL read. Only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(
                        Optional ByVal IdDispositivo As Integer = 0,
                        Optional ByVal NmDispositivo As String = "",
                        Optional ByVal NmUsuario As String = "",
                        Optional ByVal DsSerie As String = ""
                        ) As List(Of DispositivoBO)

        Dim DispositivoDAL As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL
        Dim dt As DbDataReader = Nothing
        Dim ret As New List(Of DispositivoBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dt = DispositivoDAL._consultar(BDados, IdDispositivo, NmDispositivo, NmUsuario, DsSerie)
            While dt.Read()
                Dim obj As New DispositivoBO(BDados)
                With obj
                    .DsSenha = If(dt("DsSenha") Is DBNull.Value, String.Empty, CStr(dt("DsSenha")))
                    .DsSerie = If(dt("DsSerie") Is DBNull.Value, String.Empty, CStr(dt("DsSerie")))
                    .IcEServidorBD = If(dt("IcEServidorBD") Is DBNull.Value, False, CBool(dt("IcEServidorBD")))
                    .IdDispositivo = If(dt("IdDispositivo") Is DBNull.Value, 0, CInt(dt("IdDispositivo")))
                    .NmDispositivo = If(dt("NmDispositivo") Is DBNull.Value, String.Empty, CStr(dt("NmDispositivo")))
                    .NmUsuario = If(dt("NmUsuario") Is DBNull.Value, String.Empty, CStr(dt("NmUsuario")))
                    .NoCheckSum = If(dt("No_CheckSum") Is DBNull.Value, 0, CInt(dt("No_CheckSum")))
                End With
                ret.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not dt Is Nothing Then
                dt.Close()
            End If
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Connection-free counterpart of Obter: the caller must have BDados open, zero ids are
    ''' rejected and an empty result returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef IdDispositivo As Integer) As DispositivoBO

        If IdDispositivo = 0 Then
            Throw New Exception("Erro na consulta da Dispositivo, não foi informado o código para pesquisa")
        End If
        Dim DispositivoDAL As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL
        Dim dt As DbDataReader = Nothing
        Dim ret As DispositivoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dt = DispositivoDAL._obter(BDados, IdDispositivo)
            If dt.Read() Then
                Dim obj As New DispositivoBO(BDados)
                With obj
                    .DsSenha = If(dt("DsSenha") Is DBNull.Value, String.Empty, CStr(dt("DsSenha")))
                    .DsSerie = If(dt("DsSerie") Is DBNull.Value, String.Empty, CStr(dt("DsSerie")))
                    .IcEServidorBD = If(dt("IcEServidorBD") Is DBNull.Value, False, CBool(dt("IcEServidorBD")))
                    .IdDispositivo = If(dt("IdDispositivo") Is DBNull.Value, 0, CInt(dt("IdDispositivo")))
                    .NmDispositivo = If(dt("NmDispositivo") Is DBNull.Value, String.Empty, CStr(dt("NmDispositivo")))
                    .NmUsuario = If(dt("NmUsuario") Is DBNull.Value, String.Empty, CStr(dt("NmUsuario")))
                    .NoCheckSum = If(dt("No_CheckSum") Is DBNull.Value, 0, CInt(dt("No_CheckSum")))
                End With
                ret = obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dt Is Nothing Then
                dt.Close()
            End If
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is set; unchanged items are skipped and an empty
    ''' list commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef DispositivoBO As List(Of DispositivoBO))
        Try


            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope starts so that the connection opened on the next lines is
            ' opened while the new transaction is ambient.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even if the caller is already inside one, so
            ' this batch commits or rolls back on its own.
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj In DispositivoBO
                    If obj.FoiAtualizado Then
                        ' Each item gets the shared database object before saving, because items
                        ' may have been built elsewhere with a different one.
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next
                ' Reached only if every item saved; if any _salvar throws, the scope is disposed
                ' without Complete and the batch is rolled back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item form of the list Salvar: the object is saved whether or not FoiAtualizado is
    ''' set, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef DispositivoBO As DispositivoBO)
        Try


            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                DispositivoBO.DefinirBDados(BDados)
                DispositivoBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission rather than Incluir. The Return runs before Finally, so the
    ''' new object is handed back after the connection has been closed; it only holds the database
    ''' object.
    ''' </summary>
    Public Function Novo() As DispositivoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New DispositivoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the Incluir permission and returns whatever _incluir returns. Unlike Salvar and
    ''' Excluir, no TransactionScope is opened here.
    ''' </summary>
    Public Function Incluir(ByRef Dispositivo As DispositivoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Dispositivo.DefinirBDados(BDados)
            Return Dispositivo._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates a single object on the ordinary connection, without a TransactionScope, after the
    ''' Alterar check.
    ''' </summary>
    Public Sub Alterar(ByRef Dispositivo As DispositivoBO)
        Try


            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Dispositivo.DefinirBDados(BDados)
            Dispositivo._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every item in the list regardless of FoiAtualizado, all inside one new transaction,
    ''' so a failure on any item rolls back the deletes made before it.
    ''' </summary>
    Public Sub Excluir(ByRef DispositivoBO As List(Of DispositivoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj In DispositivoBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next
                ' Commits only after the loop has deleted every item without an exception.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Single-item delete, also inside its own RequiresNew transaction, following the same
    ''' close-then-reopen order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef DispositivoBO As DispositivoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                DispositivoBO.DefinirBDados(BDados)
                DispositivoBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' BDados must be open, since the user and then the user's group are loaded through it; a
    ''' failure there surfaces before any decision is made. The answer depends only on dsMetodo: the
    ''' five known names return True and any other name throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        Dim ObjUsuario As UsuarioBO = Contexto._obterUsuario(Me.BDados, Me._usuarioVO)
        Dim ObjGrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, ObjUsuario.IdGrupoUsuario)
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
                ' For example "Imprimir" returns True, but a name outside the list, such as a
                ' misspelled one, throws with that name in the message instead of returning False.
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " & String.Format("{0} procure o suporte técnico", dsMetodo))
        End Select
    End Function
End Class
