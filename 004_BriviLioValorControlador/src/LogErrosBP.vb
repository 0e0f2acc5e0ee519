' Serves as the business layer for error-log records. It checks the current user's permission,
' then either asks a DAL object from FabricaDeDados for a data reader or hands records to their
' own save, insert, update and delete methods. Reader rows are mapped field by field into
' LogErrosBO objects. All methods share the one BancoDeDados kept in _BDados, created in the
' constructor; public methods open it and close it in Finally, while the Friend _consultar and
' _obter use it without opening or closing it. Batch saves and deletes reopen the connection
' inside a new TransactionScope so the whole batch commits or rolls back together.
Imports System.Transactions
Public Class LogErrosBP

    ''' <summary>
    ''' Shared by every method and passed to each LogErrosBO, either through its constructor or
    ''' through DefinirBDados, so records and this class use the same database object.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Identity that _acessoPermitido uses to load the user, and from it the user's group, before
    ''' each guarded operation.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Takes the database from FabricaDeDados.BancoDeDadosBriviLio rather than from the caller, so
    ''' every instance talks to that database; only the user varies per instance.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As Comum.UsuarioVO)
        _BDados = FabricaDeDados.BancoDeDadosBriviLio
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

    Public Event AndamentoLogErros(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, then passes the four filter values
    ''' unchanged to the DAL and turns every row of the returned reader into a new LogErrosBO. With
    ''' no rows, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdLogErros As Int32 = 0, Optional ByVal IdCliente As Int32 = 0, Optional ByVal IdModuloSistema As Int32 = 0, Optional ByVal NmCliente As String = "") As List(Of LogErrosBO)

        Dim daLogErros As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
        Dim drLogErros As Common.DbDataReader = Nothing
        Dim LogErrosBO As LogErrosBO
        Dim ListaLogErrosBO As New List(Of LogErrosBO)
        Try
            BDados.AbrirConexao()
            ' The permission check loads the user and group through BDados, which is why it
            ' follows AbrirConexao instead of coming first.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLogErros = daLogErros._consultar(BDados, IdLogErros, IdCliente, IdModuloSistema, NmCliente)
            While drLogErros.Read
                LogErrosBO = New LogErrosBO(BDados)
                With LogErrosBO

                    ' Each column is tested for DBNull before it is assigned. Text fields fall
                    ' back to String.Empty, the date and id fields to Nothing, and the checksum to
                    ' 0, so a row with nulls still yields a fully populated object.
                    If Not drLogErros("DsErro") Is DBNull.Value Then
                        .DsErro = drLogErros("DsErro")
                    Else
                        .DsErro = String.Empty
                    End If

                    If Not drLogErros("HrLogErro") Is DBNull.Value Then
                        .HrLogErro = drLogErros("HrLogErro")
                    Else
                        .HrLogErro = Nothing
                    End If

                    If Not drLogErros("IdCliente") Is DBNull.Value Then
                        .IdCliente = drLogErros("IdCliente")
                    Else
                        .IdCliente = Nothing
                    End If

                    If Not drLogErros("IdLogErros") Is DBNull.Value Then
                        .IdLogErros = drLogErros("IdLogErros")
                    Else
                        .IdLogErros = Nothing
                    End If

                    If Not drLogErros("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = drLogErros("IdModuloSistema")
                    Else
                        .IdModuloSistema = Nothing
                    End If

                    If Not drLogErros("NmCliente") Is DBNull.Value Then
                        .NmCliente = drLogErros("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not drLogErros("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = drLogErros("NmModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If

                    ' The column is named No_CheckSum while the property is NoCheckSum; a rename
                    ' on either side must keep this mapping in step.
                    If Not drLogErros("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drLogErros("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaLogErrosBO.Add(LogErrosBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, so the connection is released even when the
            ' permission check or the DAL call throws.
            BDados.FecharConexao()
            If Not drLogErros Is Nothing Then
                drLogErros.Close()
            End If
        End Try

        Return ListaLogErrosBO

    End Function

    ''' <summary>
    ''' Returns one record by key, or Nothing when the reader has no row. A key of 0 is rejected
    ''' before the connection is opened. The row mapping is the same as in Consultar.
    ''' </summary>
    Public Function Obter(ByRef IdLogErros As Integer) As LogErrosBO

        ' Guards against 0 so the DAL is never asked for a record without a key; this throws a
        ' plain Exception, not ErroGenericoException.
        If IdLogErros = 0 Then
            Throw New Exception("Erro na consulta da LogErros, não foi informado o código para pesquisa")
        End If

        Dim daLogErros As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
        Dim drLogErros As Common.DbDataReader = Nothing
        Dim LogErrosBO As LogErrosBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLogErros = daLogErros._obter(BDados, IdLogErros)
            ' Only the first row is read; any further rows the DAL might return are ignored.
            If drLogErros.Read Then
                LogErrosBO = New LogErrosBO(BDados)
                With LogErrosBO

                    If Not drLogErros("DsErro") Is DBNull.Value Then
                        .DsErro = drLogErros("DsErro")
                    Else
                        .DsErro = String.Empty
                    End If

                    If Not drLogErros("HrLogErro") Is DBNull.Value Then
                        .HrLogErro = drLogErros("HrLogErro")
                    Else
                        .HrLogErro = Nothing
                    End If

                    If Not drLogErros("IdCliente") Is DBNull.Value Then
                        .IdCliente = drLogErros("IdCliente")
                    Else
                        .IdCliente = Nothing
                    End If

                    If Not drLogErros("IdLogErros") Is DBNull.Value Then
                        .IdLogErros = drLogErros("IdLogErros")
                    Else
                        .IdLogErros = Nothing
                    End If

                    If Not drLogErros("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = drLogErros("IdModuloSistema")
                    Else
                        .IdModuloSistema = Nothing
                    End If

                    If Not drLogErros("NmCliente") Is DBNull.Value Then
                        .NmCliente = drLogErros("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not drLogErros("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = drLogErros("NmModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If

                    If Not drLogErros("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drLogErros("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
            Return LogErrosBO
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drLogErros Is Nothing Then
                drLogErros.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados. It relies on a
    ''' connection the caller has already opened, and it can be used inside a connection or
    ''' transaction the caller holds.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdLogErros As Int32 = 0, Optional ByVal IdCliente As Int32 = 0, Optional ByVal IdModuloSistema As Int32 = 0, Optional ByVal NmCliente As String = "") As List(Of LogErrosBO)

        Dim daLogErros As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
        Dim drLogErros As Common.DbDataReader = Nothing
        Dim LogErrosBO As LogErrosBO
        Dim ListaLogErrosBO As New List(Of LogErrosBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLogErros = daLogErros._consultar(BDados, IdLogErros, IdCliente, IdModuloSistema, NmCliente)
            While drLogErros.Read
                LogErrosBO = New LogErrosBO(BDados)
                With LogErrosBO

                    If Not drLogErros("DsErro") Is DBNull.Value Then
                        .DsErro = drLogErros("DsErro")
                    Else
                        .DsErro = String.Empty
                    End If

                    If Not drLogErros("HrLogErro") Is DBNull.Value Then
                        .HrLogErro = drLogErros("HrLogErro")
                    Else
                        .HrLogErro = Nothing
                    End If

                    If Not drLogErros("IdCliente") Is DBNull.Value Then
                        .IdCliente = drLogErros("IdCliente")
                    Else
                        .IdCliente = Nothing
                    End If

                    If Not drLogErros("IdLogErros") Is DBNull.Value Then
                        .IdLogErros = drLogErros("IdLogErros")
                    Else
                        .IdLogErros = Nothing
                    End If

                    If Not drLogErros("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = drLogErros("IdModuloSistema")
                    Else
                        .IdModuloSistema = Nothing
                    End If

                    If Not drLogErros("NmCliente") Is DBNull.Value Then
                        .NmCliente = drLogErros("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not drLogErros("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = drLogErros("NmModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If

                    If Not drLogErros("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drLogErros("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaLogErrosBO.Add(LogErrosBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays in whatever state the caller
            ' left it.
            If Not drLogErros Is Nothing Then
                drLogErros.Close()
            End If
        End Try

        Return ListaLogErrosBO

    End Function

    ''' <summary>
    ''' Counterpart of Obter without connection handling. It still rejects a key of 0 and returns
    ''' Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef IdLogErros As Integer) As LogErrosBO

        If IdLogErros = 0 Then
            Throw New Exception("Erro na consulta da LogErros, não foi informado o código para pesquisa")
        End If

        Dim daLogErros As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
        Dim drLogErros As Common.DbDataReader = Nothing
        Dim LogErrosBO As LogErrosBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLogErros = daLogErros._obter(BDados, IdLogErros)
            If drLogErros.Read Then
                LogErrosBO = New LogErrosBO(BDados)
                With LogErrosBO

                    If Not drLogErros("DsErro") Is DBNull.Value Then
                        .DsErro = drLogErros("DsErro")
                    Else
                        .DsErro = String.Empty
                    End If

                    If Not drLogErros("HrLogErro") Is DBNull.Value Then
                        .HrLogErro = drLogErros("HrLogErro")
                    Else
                        .HrLogErro = Nothing
                    End If

                    If Not drLogErros("IdCliente") Is DBNull.Value Then
                        .IdCliente = drLogErros("IdCliente")
                    Else
                        .IdCliente = Nothing
                    End If

                    If Not drLogErros("IdLogErros") Is DBNull.Value Then
                        .IdLogErros = drLogErros("IdLogErros")
                    Else
                        .IdLogErros = Nothing
                    End If

                    If Not drLogErros("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = drLogErros("IdModuloSistema")
                    Else
                        .IdModuloSistema = Nothing
                    End If

                    If Not drLogErros("NmCliente") Is DBNull.Value Then
                        .NmCliente = drLogErros("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not drLogErros("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = drLogErros("NmModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If

                    If Not drLogErros("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drLogErros("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
            Return LogErrosBO
        Catch ex As Exception
            Throw ex
        Finally
            If Not drLogErros Is Nothing Then
                drLogErros.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Saves a batch as one unit. Only objects flagged FoiAtualizado are written. If any _salvar
    ''' throws, Complete is never reached, and disposing the scope rolls back everything written so
    ''' far. An empty list completes with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef LogErrosBO As List(Of LogErrosBO))
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed first, so the one opened
            ' inside the TransactionScope below is a fresh open that can enlist in the new ambient
            ' transaction.
            BDados.FecharConexao()

            Using txscope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened inside the Using block so that the writes made by each LogErrosBO take
                ' part in this scope's transaction.
                BDados.AbrirConexao()

                For Each LogErros As LogErrosBO In LogErrosBO
                    ' Unchanged objects are skipped, so a list that was only read and sent back
                    ' costs no writes.
                    If LogErros.FoiAtualizado Then
                        ' Rebinds each record to this class's database object before saving,
                        ' whatever BancoDeDados it was created with.
                        LogErros.DefinirBDados(BDados)
                        LogErros._salvar()
                    End If
                Next

                ' Marks the transaction for commit; the commit itself happens when the Using block
                ' disposes the scope.
                txscope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of the batch Salvar. It calls _salvar without checking FoiAtualizado, so
    ''' the record is written even if nothing changed.
    ''' </summary>
    Public Sub Salvar(ByRef LogErrosBO As LogErrosBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using txscope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                LogErrosBO.DefinirBDados(BDados)
                LogErrosBO._salvar()

                txscope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns an empty LogErrosBO bound to BDados. The
    ''' connection is opened only for the check and is closed by Finally after the return value is
    ''' built.
    ''' </summary>
    Public Function Novo() As LogErrosBO
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New LogErrosBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever LogErrosBO._incluir returns. The permission checked is "Incluir", and
    ''' unlike Salvar no TransactionScope is created, so the insert runs on the plain open
    ''' connection.
    ''' </summary>
    Public Function Incluir(ByRef LogErros As LogErrosBO) As Integer
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LogErros.DefinirBDados(BDados)
            Return LogErros._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates through _alterar on the open connection, with no TransactionScope, after checking
    ''' the "Alterar" permission.
    ''' </summary>
    Public Sub Alterar(ByRef LogErros As LogErrosBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LogErros.DefinirBDados(BDados)
            LogErros._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the batch inside a new TransactionScope, with the same close-then-reopen sequence as
    ''' the batch Salvar. A failure on any item leaves Complete uncalled, so none of the deletions
    ''' are committed.
    ''' </summary>
    Public Sub Excluir(ByRef LogErrosBO As List(Of LogErrosBO), Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using txscope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Unlike the batch Salvar there is no FoiAtualizado filter; every object in the
                ' list is deleted.
                For Each LogErros As LogErrosBO In LogErrosBO
                    LogErros.DefinirBDados(BDados)
                    LogErros._excluir()
                Next

                txscope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete, wrapped in its own new TransactionScope in the same way as the batch
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef LogErrosBO As LogErrosBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using txcope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                LogErrosBO.DefinirBDados(BDados)
                LogErrosBO._excluir()

                txcope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the user for _usuarioVO and that user's group through Contexto, then decides by
    ''' operation name. Each of the five names listed returns True; any other name throws instead of
    ''' returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False
        ' Both lookups go through BDados, so every caller opens the connection before calling
        ' this.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim oGrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, oUsuarioBO.IdGrupoUsuario)

        ' Matching is on the exact string, so a caller passing a different spelling or case falls
        ' to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                ' The message is built from the requested operation name followed by a request to
                ' contact technical support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido

    End Function

    ''' <summary>
    ''' Records an outcome for a client and system module through the backup-log DAL, not the
    ''' error-log DAL. It performs no permission check, opening the connection only for the single
    ''' DAL call.
    ''' </summary>
    Public Sub AtualizarLogNoBancoBrivilio(ByVal IdCliente As Integer, ByVal IdModuloSistema As Integer, ByVal DsErro As String, ByVal IcResultado As Boolean)

        Dim dao As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL

        Try
            BDados.AbrirConexao()
            dao._atualizarLogNoBancoBrivilio(BDados, IdCliente, IdModuloSistema, DsErro, IcResultado)
        Catch ex As Exception
        Finally
            ' Any exception from the DAL call is caught by the empty Catch and not rethrown, so
            ' the method returns normally either way. The connection is still closed here.
            BDados.FecharConexao()
        End Try

    End Sub

End Class
