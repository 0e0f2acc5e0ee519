' Provides the controller-side read and write operations for BandeiraEDIBO records, going through
' an IBandeiraEDIDAL from FabricaDeDados and a BancoDeDados chosen from the user's NmControlador.
' Public methods open the shared BDados connection, check _acessoPermitido, do the work and close
' the connection in Finally. The Friend _consultar and _obter methods skip opening and closing, so
' callers must already hold an open connection. Batch saves and all deletes reopen the connection
' inside a new TransactionScope and call the BO's own _salvar or _excluir, so one failure rolls
' back the whole batch.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class BandeiraEDIBP
    ''' <summary>
    ''' Created once in the constructor and shared by every method and by each BDandeiraEDIBO this
    ''' class creates or rebinds, so connection state is per controller instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        ' The database is picked by the user's NmControlador, so two users with different values
        ' get different BancoDeDados instances.
        _BDados = FabricaDeDados.BancoDeDadosBriviLio(UsuarioVO.NmControlador)
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoBandeiraEDI(ByVal DsAndamento As String)

#Region "Leitura"

    ''' <summary>
    ''' Both parameters are optional; an omitted IdBandeira arrives as 0 because Nothing for Int32
    ''' is 0, and an omitted name arrives as "", and the DAL decides how those values filter. Unlike
    ''' _consultar, this method performs no _acessoPermitido check.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdBandeira As Int32 = Nothing,
                                  Optional ByVal NmBandeira As String = "") As List(Of BandeiraEDIBO)

        Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
        Dim dr As DbDataReader = Nothing
        Dim BandeiraEDIBOList As New List(Of BandeiraEDIBO)

        Try
            BDados.AbrirConexao()

            ' Rows from _consultar are read with the column names id_bandeira and nm_bandeira,
            ' which differ from the IdBandeira and NmBandeira names read from _obter, so each
            ' query's column aliases must stay in step with its reader.
            dr = BandeiraEDIDAL._consultar(BDados, IdBandeira, NmBandeira)

            Do While dr.Read()

                Dim BandeiraEDIBO As New BandeiraEDIBO(BDados)

                With BandeiraEDIBO

                    ' A DBNull column becomes 0 for the id, String.Empty for the name and Nothing
                    ' for the checksum, so callers never see DBNull on the BO.
                    If dr("id_bandeira") IsNot DBNull.Value Then
                        .IdBandeira = dr("id_bandeira")
                    Else
                        .IdBandeira = Nothing
                    End If

                    If dr("nm_bandeira") IsNot DBNull.Value Then
                        .NmBandeira = dr("nm_bandeira")
                    Else
                        .NmBandeira = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                BandeiraEDIBOList.Add(BandeiraEDIBO)


            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, so the connection is released even when a row
            ' mapping throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return BandeiraEDIBOList

    End Function

    ''' <summary>
    ''' Returns Nothing when the DAL query yields no row; when it yields several, only the first is
    ''' mapped.
    ''' </summary>
    Public Function Obter() As BandeiraEDIBO

        Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
        Dim dr As DbDataReader = Nothing
        Dim BandeiraEDIBO As BandeiraEDIBO = Nothing

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = BandeiraEDIDAL._obter(BDados)

            If dr.Read = True Then

                BandeiraEDIBO = New BandeiraEDIBO(BDados)

                With BandeiraEDIBO

                    ' This query exposes PascalCase column names, unlike the snake_case names read
                    ' in Consultar.
                    If dr("IdBandeira") IsNot DBNull.Value Then
                        .IdBandeira = dr("IdBandeira")
                    Else
                        .IdBandeira = Nothing
                    End If

                    If dr("NmBandeira") IsNot DBNull.Value Then
                        .NmBandeira = dr("NmBandeira")
                    Else
                        .NmBandeira = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With


            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return BandeiraEDIBO

    End Function


    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing BDados, so it can run inside a
    ''' caller's open connection or transaction; calling it on a closed connection depends on how
    ''' the DAL handles that.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdBandeira As Int32 = Nothing,
                                           Optional ByVal NmBandeira As String = "") As List(Of BandeiraEDIBO)

        Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
        Dim dr As DbDataReader = Nothing
        Dim BandeiraEDIBOList As New List(Of BandeiraEDIBO)

        Try
            If _acessoPermitido("Consultar") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = BandeiraEDIDAL._consultar(BDados, IdBandeira, NmBandeira)


            Do While dr.Read

                Dim BandeiraEDIBO As New BandeiraEDIBO(BDados)

                With BandeiraEDIBO

                    If dr("id_bandeira") IsNot DBNull.Value Then
                        .IdBandeira = dr("id_bandeira")
                    Else
                        .IdBandeira = Nothing
                    End If

                    If dr("nm_bandeira") IsNot DBNull.Value Then
                        .NmBandeira = dr("nm_bandeira")
                    Else
                        .NmBandeira = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                BandeiraEDIBOList.Add(BandeiraEDIBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller set it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return BandeiraEDIBOList
    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter for use by other code in the same assembly,
    ''' returning Nothing when no row is read.
    ''' </summary>
    Friend Function _obter() As BandeiraEDIBO

        Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
        Dim dr As DbDataReader = Nothing
        Dim BandeiraEDIBO As BandeiraEDIBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then _
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = BandeiraEDIDAL._obter(BDados)

            If dr.Read = True Then

                BandeiraEDIBO = New BandeiraEDIBO(BDados)

                With BandeiraEDIBO

                    If dr("IdBandeira") IsNot DBNull.Value Then
                        .IdBandeira = dr("IdBandeira")
                    Else
                        .IdBandeira = Nothing
                    End If

                    If dr("NmBandeira") IsNot DBNull.Value Then
                        .NmBandeira = dr("NmBandeira")
                    Else
                        .NmBandeira = String.Empty
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return BandeiraEDIBO
    End Function


#End Region

#Region "Gravação"

    ''' <summary>
    ''' Only items whose FoiAtualizado is True are written, so an unchanged item costs nothing; an
    ''' empty list, or one with no changed items, still completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef BandeiraEDIBO As List(Of BandeiraEDIBO))

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The permission check runs on a connection opened outside the scope; closing it here
            ' lets the reopen inside the scope take part in the new transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction that is independent of any ambient one, so this
            ' batch commits or rolls back by itself regardless of the caller's transaction.
            Using scope As TransactionScope =
                    New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each _BandeiraEDIBO As BandeiraEDIBO In BandeiraEDIBO

                    If _BandeiraEDIBO.FoiAtualizado = True Then

                        ' Rebinds the item to this controller's BDados, so _salvar writes through
                        ' the connection opened inside the scope even if the item was created by
                        ' another controller.
                        _BandeiraEDIBO.DefinirBDados(BDados)

                        _BandeiraEDIBO._salvar()

                    End If

                Next

                ' Without this call, disposing the scope rolls back every save made in the loop,
                ' for example when the third of five items throws.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Saves the single item whether or not FoiAtualizado is set, unlike the list overload.
    ''' </summary>
    Public Sub Salvar(ByRef BandeiraEDIBO As BandeiraEDIBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using scope As TransactionScope =
                    New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                BandeiraEDIBO.DefinirBDados(BDados)

                BandeiraEDIBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub


    ''' <summary>
    ''' The BO is created bound to BDados, but Finally closes the connection before the caller uses
    ''' it, so later calls on the BO must reopen it through a method such as Salvar or Incluir.
    ''' </summary>
    Public Function Novo() As BandeiraEDIBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")


            Return New BandeiraEDIBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever Int32 the BO's _incluir produces; this runs on the plain connection without
    ''' a TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef BandeiraEDI As BandeiraEDIBO) As Int32
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            BandeiraEDI.DefinirBDados(BDados)

            Return BandeiraEDI._incluir

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Alters one item directly on the open connection with no TransactionScope, so any partial
    ''' work inside _alterar is not rolled back by this method.
    ''' </summary>
    Public Sub Alterar(ByRef BandeiraEDI As BandeiraEDIBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            BandeiraEDI.DefinirBDados(BDados)

            BandeiraEDI._alterar()


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, and all deletes share one
    ''' new transaction, so a failure on any item undoes the ones before it.
    ''' </summary>
    Public Sub Excluir(ByRef BandeiraEDIBO As List(Of BandeiraEDIBO), Optional ByVal IcSincronizando As Boolean = False)

        Try


            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using scope As TransactionScope =
                    New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()


                For Each _BandeiraEDIBO As BandeiraEDIBO In BandeiraEDIBO

                    _BandeiraEDIBO.DefinirBDados(BDados)

                    _BandeiraEDIBO._excluir()

                Next


                scope.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the list overload for a single item: permission check outside the scope, then
    ''' the delete inside a new transaction.
    ''' </summary>
    Public Sub Excluir(ByRef BandeiraEDIBO As BandeiraEDIBO, Optional ByVal IcSincronizando As Boolean = False)

        Try


            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then _
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using scope As TransactionScope =
                    New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()


                BandeiraEDIBO.DefinirBDados(BDados)
                BandeiraEDIBO._excluir()


                scope.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Loads the user and the user's group through Contexto before deciding, which needs BDados to
    ''' be open, so every caller opens the connection first.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Validado As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, UsuarioBO.IdGrupoUsuario)

        ' The five names Consultar, Incluir, Alterar, Excluir and Imprimir each yield True; any
        ' other string throws instead of returning False, so a mistyped name such as "Salvar"
        ' surfaces as an ErroGenericoException.
        Select Case dsMetodo
            Case "Consultar"
                Validado = True
                Exit Select
            Case "Incluir"
                Validado = True
                Exit Select
            Case "Alterar"
                Validado = True
                Exit Select
            Case "Excluir"
                Validado = True
                Exit Select
            Case "Imprimir"
                Validado = True
                Exit Select
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Validado
    End Function

End Class
