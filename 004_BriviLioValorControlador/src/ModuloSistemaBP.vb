' Exposes read and write operations for ModuloSistemaBO records and checks permission for each
' one. Reads get an IModuloSistemaDAL from FabricaDeDados and map each reader row into a BO bound
' to the shared BancoDeDados. Writes give that database to the BO through DefinirBDados and call
' the BO's own _salvar, _incluir, _alterar or _excluir. Each public method opens the connection,
' runs _acessoPermitido and closes the connection in Finally. The Friend _consultar and _obter
' skip the open and close, so they can run on a connection the caller already manages. Batch save
' and delete check permission first, then reopen the connection inside a new TransactionScope.
Option Explicit On
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum


Public Class ModuloSistemaBP
    ''' <summary>
    ''' Created once in the constructor and shared by every BO this instance reads or writes, so all
    ''' of them use the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Sent to Contexto._obterUsuario on every permission check to resolve the acting user.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Utilizado para informar o Banco de dados de trabalho.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Utilizado para identificarmos o usuário da transação
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Takes the default database from FabricaDeDados and only stores the user. No connection is
    ''' opened here; each method opens its own.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)

        'Inicia o banco de Trabalho default
        _BDados = FabricaDeDados.BancoDeDadosBriviLio()
        _usuarioVO = UsuarioVO

    End Sub

    Public Event AndamentoModuloSistema(ByVal DsAndamento As String)


    ''' <summary>
    ''' The filter values are passed unchanged to the DAL, so the meaning of the defaults 0 and ""
    ''' is decided there. Returns an empty list when the reader has no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdModuloSistema As Integer = 0 _
                               , Optional ByVal NmModuloSistema As String = "") As List(Of ModuloSistemaBO)
        Dim _DAL As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL()
        Dim _dr As DbDataReader = Nothing
        Dim ColModuloSistema As New List(Of ModuloSistemaBO)

        Try

            BDados.AbrirConexao()

            ' Runs after AbrirConexao because _acessoPermitido loads the user and group through
            ' BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _DAL._consultar(BDados, IdModuloSistema, NmModuloSistema)

            ' Each row becomes a new BO bound to BDados. A DBNull column becomes 0 or
            ' String.Empty, so a row with a null IdModuloSistema is returned with Id 0.
            While _dr.Read()
                Dim ModuloSistemaVO = New ModuloSistemaBO(BDados)
                With ModuloSistemaVO
                    If Not _dr.Item("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = CType(_dr.Item("IdModuloSistema"), Integer)
                    Else
                        .IdModuloSistema = 0
                    End If

                    If Not _dr.Item("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = CType(_dr.Item("NmModuloSistema"), String)
                    Else
                        .NmModuloSistema = String.Empty
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)

                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ColModuloSistema.Add(ModuloSistemaVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure. The reader is closed only when the DAL actually
            ' returned one, because _dr stays Nothing if an exception came before _consultar.
            BDados.FecharConexao()
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try

        Return ColModuloSistema
    End Function
    ''' <summary>
    ''' An Id of 0 is rejected before any database access. The method returns Nothing when the
    ''' reader yields no row.
    ''' </summary>
    Public Function Obter(ByRef IdModuloSistema As Integer) As ModuloSistemaBO
        If IdModuloSistema = 0 Then
            Throw New Exception("Erro na consulta da ModuloSistema, não foi informado o código para pesquisa")
        End If
        Dim _DAL As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
        Dim _dr As DbDataReader = Nothing
        Dim ModuloSistema As ModuloSistemaBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            _dr = _DAL._obter(BDados, IdModuloSistema)

            ' Only the first row is mapped. Any further rows returned by the DAL are ignored.
            If _dr.Read Then

                Dim _ModuloSistemaVO = New ModuloSistemaBO(BDados)
                With _ModuloSistemaVO
                    If Not _dr.Item("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = CType(_dr.Item("IdModuloSistema"), Integer)
                    Else
                        .IdModuloSistema = 0
                    End If


                    If Not _dr.Item("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = CType(_dr.Item("NmModuloSistema"), String)
                    Else
                        .NmModuloSistema = String.Empty
                    End If


                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)

                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ModuloSistema = _ModuloSistemaVO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return ModuloSistema
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must handle the
    ''' connection, so this method can run inside another operation that already holds it open.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdModuloSistema As Integer = 0 _
                                        , Optional ByVal NmModuloSistema As String = "") As List(Of ModuloSistemaBO)
        Dim _DAL As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
        Dim _dr As DbDataReader = Nothing
        Dim ColModuloSistema As New List(Of ModuloSistemaBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _DAL._consultar(BDados, IdModuloSistema, NmModuloSistema)

            While _dr.Read()
                Dim ModuloSistemaVO = New ModuloSistemaBO(BDados)
                With ModuloSistemaVO
                    If Not _dr.Item("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = CType(_dr.Item("IdModuloSistema"), Integer)
                    Else
                        .IdModuloSistema = 0
                    End If

                    If Not _dr.Item("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = CType(_dr.Item("NmModuloSistema"), String)
                    Else
                        .NmModuloSistema = String.Empty
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)

                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ColModuloSistema.Add(ModuloSistemaVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, which leaves the caller's connection open.
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try

        Return ColModuloSistema
    End Function
    ''' <summary>
    ''' Same lookup as Obter, with no connection handling. An Id of 0 still throws before the
    ''' permission check.
    ''' </summary>
    Friend Function _obter(ByRef IdModuloSistema As Integer) As ModuloSistemaBO
        If IdModuloSistema = 0 Then
            Throw New Exception("Erro na consulta da ModuloSistema, não foi informado o código para pesquisa")
        End If
        Dim _DAL As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
        Dim _dr As DbDataReader = Nothing
        Dim ModuloSistema As ModuloSistemaBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _DAL._obter(BDados, IdModuloSistema)

            If _dr.Read Then

                Dim _ModuloSistemaVO = New ModuloSistemaBO(BDados)
                With _ModuloSistemaVO
                    If Not _dr.Item("IdModuloSistema") Is DBNull.Value Then
                        .IdModuloSistema = CType(_dr.Item("IdModuloSistema"), Integer)
                    Else
                        .IdModuloSistema = 0
                    End If


                    If Not _dr.Item("NmModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = CType(_dr.Item("NmModuloSistema"), String)
                    Else
                        .NmModuloSistema = String.Empty
                    End If


                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)

                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ModuloSistema = _ModuloSistemaVO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return ModuloSistema
    End Function

    ''' <summary>
    ''' Saves the batch as one unit. If one item fails, Complete is skipped and disposing the scope
    ''' rolls back the earlier items.
    ''' </summary>
    Public Sub Salvar(ByRef ModuloSistemaBO As List(Of ModuloSistemaBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed so it can be reopened inside
            ' the scope below.
            BDados.FecharConexao()


            ' RequiresNew starts a transaction independent of any ambient one. Opening the
            ' connection inside the scope lets the writes run under it.
            Using sc As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _ModuloSistema As ModuloSistemaBO In ModuloSistemaBO
                    ' Items whose FoiAtualizado returns False are skipped. If none changed, the
                    ' scope completes without writing anything.
                    If _ModuloSistema.FoiAtualizado() Then
                        ' Rebinds each item to this instance's database, since an item may have
                        ' been created by another instance.
                        _ModuloSistema.DefinirBDados(BDados)
                        _ModuloSistema._salvar()
                    End If
                Next
                ' Reached only when every item saved without an exception. Without this call,
                ' disposal aborts the transaction.
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one calls _salvar without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ModuloSistemaBO As ModuloSistemaBO)
        Try


            BDados.AbrirConexao()



            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()


            Using sc As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ModuloSistemaBO.DefinirBDados(BDados)
                ModuloSistemaBO._salvar()
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission. Returns an empty BO already bound to BDados, and Finally
    ''' closes the connection after the return value is built.
    ''' </summary>
    Public Function Novo() As ModuloSistemaBO
        Try
            BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ModuloSistemaBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope and returns whatever integer the BO's _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef ModuloSistema As ModuloSistemaBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The BO must be bound to this database before _incluir, because the insert runs
            ' through it.
            ModuloSistema.DefinirBDados(BDados)
            Return ModuloSistema._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so the update depends only on the BO's _alterar.
    ''' </summary>
    Public Sub Alterar(ByRef ModuloSistema As ModuloSistemaBO)
        Try


            BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ModuloSistema.DefinirBDados(BDados)
            ModuloSistema._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, all in one RequiresNew
    ''' transaction. A failure on any item rolls back every earlier delete.
    ''' </summary>
    Public Sub Excluir(ByRef ModuloSistemaBO As List(Of ModuloSistemaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try


            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so the following AbrirConexao happens inside the transaction scope.
            BDados.FecharConexao()

            Using sc As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _ModuloSistema As ModuloSistemaBO In ModuloSistemaBO
                    _ModuloSistema.DefinirBDados(BDados)
                    _ModuloSistema._excluir()
                Next
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete, wrapped in its own RequiresNew transaction like the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef ModuloSistemaBO As ModuloSistemaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try


            BDados.AbrirConexao()


            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using sc As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ModuloSistemaBO.DefinirBDados(BDados)
                ModuloSistemaBO._excluir()
                sc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Loads the user and the user's group through BDados, so the connection must be open before
    ''' this call. An error in either lookup propagates out of every public method that calls this
    ''' one.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False

        'Recuperar usuário 
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.BDados, _usuarioVO)

        'Recuperar Grupo do usuário
        Dim grupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, usuario.IdGrupoUsuario)

        ' The five known operation names return True. Any other name throws instead of returning
        ' False, and the message includes the name that was requested.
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
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

    End Function

End Class
