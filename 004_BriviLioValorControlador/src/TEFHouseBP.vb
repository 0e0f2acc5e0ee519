' Business layer for TEF house records that checks the caller's permission, then reads rows
' through an ITEFHouseDAL from the factory or writes them by delegating to each TEFHouseBO's own
' _salvar, _incluir, _alterar and _excluir. The public data methods open the single BancoDeDados
' held in _BDados around their work and close it in Finally, and every TEFHouseBO they build or
' write is bound to that same object. The Friend _consultar and _obter skip opening and closing,
' so they run on whatever connection state the caller already set up. Both Salvar overloads and
' both Excluir overloads wrap their writes in a new TransactionScope, while Incluir and Alterar do
' not.
Imports BriviLio.Valor.Comum

Public Class TEFHouseBP

    Public Event AndamentoTEFHouse(ByVal DsAndamento As String)
    ''' <summary>
    ''' One BancoDeDados per TEFHouseBP instance, shared by every method here and handed to each
    ''' TEFHouseBO through its constructor or DefinirBDados, so the opening and closing done in this
    ''' class governs what those objects can reach.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' User given to the constructor; _acessoPermitido resolves it to a UsuarioBO through Contexto
    ''' on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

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
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, then turns every row of the DAL
    ''' reader into a TEFHouseBO bound to BDados. The 0 id and empty description defaults are passed
    ''' to the DAL unchanged, and the DAL decides how they filter. With no rows the result is an
    ''' empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdTefHouse As Integer = 0 _
                              , Optional ByVal DsTefHouse As String = "") As List(Of TEFHouseBO)

        Dim TEFHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lTEFHouseBO As New List(Of TEFHouseBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TEFHouseDAL._consultar(BDados, IdTefHouse, DsTefHouse)

            While dr.Read()
                Dim TEFHouseBO As New TEFHouseBO(BDados)
                With TEFHouseBO
                    ' Each column is tested for DBNull before conversion: a row whose DsTefHouse
                    ' is null gets String.Empty, and a null IdTefHouse or No_CheckSum gets 0, so
                    ' the object never holds a null from the reader.
                    If dr("DsTefHouse") IsNot DBNull.Value Then
                        .DsTefHouse = CStr(dr("DsTefHouse"))
                    Else
                        .DsTefHouse = String.Empty
                    End If
                    If dr("IdTefHouse") IsNot DBNull.Value Then
                        .IdTefHouse = CInt(dr("IdTefHouse"))
                    Else
                        .IdTefHouse = 0
                    End If
                    ' The reader column is No_CheckSum while the property is NoCheckSum; both
                    ' names must be changed together if either changes.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lTEFHouseBO.Add(TEFHouseBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and when the exception is rethrown, so the connection is released
            ' and the reader closed on both paths.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        Return lTEFHouseBO
    End Function
    ''' <summary>
    ''' Single-record read by id with the same permission check and column mapping as Consultar.
    ''' </summary>
    Public Function Obter(ByRef IdTefHouse As Integer) As TEFHouseBO

        ' Comparing an Integer with Nothing tests it against 0, so id 0 is rejected with a plain
        ' Exception before any connection is opened.
        If IdTefHouse = Nothing Then
            Throw New Exception("Erro na consulta da TEFHouse, não foi informado o código para pesquisa")
        End If

        Dim TEFHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim TEFHouseBO As TEFHouseBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TEFHouseDAL._obter(BDados, IdTefHouse)


            ' Only the first row is read; if the reader is empty TEFHouseBO stays Nothing and that
            ' is what is returned, so callers must test for Nothing.
            If dr.Read Then
                TEFHouseBO = New TEFHouseBO(BDados)
                With TEFHouseBO
                    If dr("DsTefHouse") IsNot DBNull.Value Then
                        .DsTefHouse = CStr(dr("DsTefHouse"))
                    Else
                        .DsTefHouse = String.Empty
                    End If
                    If dr("IdTefHouse") IsNot DBNull.Value Then
                        .IdTefHouse = CInt(dr("IdTefHouse"))
                    Else
                        .IdTefHouse = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        Return TEFHouseBO
    End Function

    ''' <summary>
    ''' Same permission check and row mapping as Consultar, but without AbrirConexao or
    ''' FecharConexao; only the reader is closed here, and the connection stays as the caller left
    ''' it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdTefHouse As Integer = 0, Optional ByVal DsTefHouse As String = "") As List(Of TEFHouseBO)

        Dim TEFHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lTEFHouseBO As New List(Of TEFHouseBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TEFHouseDAL._consultar(BDados, IdTefHouse, DsTefHouse)

            While dr.Read()
                Dim TEFHouseBO As New TEFHouseBO(BDados)
                With TEFHouseBO
                    If dr("DsTefHouse") IsNot DBNull.Value Then
                        .DsTefHouse = CStr(dr("DsTefHouse"))
                    Else
                        .DsTefHouse = String.Empty
                    End If
                    If dr("IdTefHouse") IsNot DBNull.Value Then
                        .IdTefHouse = CInt(dr("IdTefHouse"))
                    Else
                        .IdTefHouse = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lTEFHouseBO.Add(TEFHouseBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        Return lTEFHouseBO
    End Function
    ''' <summary>
    ''' Same check and mapping as Obter, including rejecting id 0, but it neither opens nor closes
    ''' the connection and only closes the reader it got.
    ''' </summary>
    Friend Function _obter(ByRef IdTefHouse As Integer) As TEFHouseBO

        If IdTefHouse = Nothing Then
            Throw New Exception("Erro na consulta da TEFHouse, não foi informado o código para pesquisa")
        End If

        Dim TEFHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim TEFHouseBO As TEFHouseBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TEFHouseDAL._obter(BDados, IdTefHouse)


            If dr.Read Then
                TEFHouseBO = New TEFHouseBO(BDados)
                With TEFHouseBO

                    If dr("DsTefHouse") IsNot DBNull.Value Then
                        .DsTefHouse = CStr(dr("DsTefHouse"))
                    Else
                        .DsTefHouse = String.Empty
                    End If
                    If dr("IdTefHouse") IsNot DBNull.Value Then
                        .IdTefHouse = CInt(dr("IdTefHouse"))
                    Else
                        .IdTefHouse = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        Return TEFHouseBO
    End Function

    ''' <summary>
    ''' Saves a batch under one new transaction. The permission check uses its own connection, which
    ''' is closed before the scope is created and reopened inside it, so the save work happens after
    ''' the transaction exists.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef TEFHouseBO As List(Of TEFHouseBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using vTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item In TEFHouseBO
                    ' Only items flagged by FoiAtualizado are bound to BDados and saved; the
                    ' others are skipped without being rebound. An empty list completes the scope
                    ' with no work.
                    If item.FoiAtualizado Then
                        With item
                            .DefinirBDados(BDados)
                            ._salvar()
                        End With
                    End If

                Next
                ' Reached only if every _salvar returned without throwing; leaving the Using block
                ' without Complete rolls the whole batch back.
                vTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object form of Salvar with the same close-and-reopen around the new TransactionScope.
    ''' Unlike the list form, it does not test FoiAtualizado, so _salvar always runs on the object
    ''' passed in.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef TEFHouseBO As TEFHouseBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using vTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                With TEFHouseBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With
                vTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new TEFHouseBO bound to BDados and not yet saved. It is gated by the "Alterar"
    ''' permission, not "Incluir". The Finally closes the connection after the return value is
    ''' built, so the object is handed back with BDados closed.
    ''' </summary>
    Public Function Novo() As TEFHouseBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TEFHouseBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer _incluir produces. There is no TransactionScope, so the insert runs
    ''' directly on the connection opened here.
    ''' </summary>
    Public Overloads Function Incluir(ByRef TEFHouse As TEFHouseBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            With TEFHouse
                .DefinirBDados(BDados)

                Return ._incluir
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Binds the object to BDados and calls _alterar on the open connection, without a
    ''' TransactionScope, unlike Salvar.
    ''' </summary>
    Public Overloads Sub Alterar(ByRef TEFHouse As TEFHouseBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            With TEFHouse
                .DefinirBDados(BDados)
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list under one new transaction, with no FoiAtualizado filter, so
    ''' any single failing _excluir rolls back the deletes already done in the batch.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef TEFHouseBO As List(Of TEFHouseBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using vTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each item In TEFHouseBO
                    With item
                        .DefinirBDados(BDados)
                        ._excluir()
                    End With
                Next
                vTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete with the same permission check, close-and-reopen and new
    ''' TransactionScope as the list form.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef TEFHouseBO As TEFHouseBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using vTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                With TEFHouseBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With
                vTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Maps an action name to a permission result. It first loads the user and the user's group
    ''' through Contexto with BDados, so those lookups run on whatever connection state the caller
    ''' set. Each of the five recognised names yields True, and any other name, such as a
    ''' misspelling, throws an ErroGenericoException naming it instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim lRetorno As Boolean = False
        Dim ousuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim lGrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, ousuario.IdGrupoUsuario)

        Select Case dsMetodo

            Case "Consultar"
                lRetorno = True
            Case "Incluir"
                lRetorno = True
            Case "Alterar"
                lRetorno = True
            Case "Excluir"
                lRetorno = True

            Case "Imprimir"
                lRetorno = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return lRetorno
    End Function
End Class
