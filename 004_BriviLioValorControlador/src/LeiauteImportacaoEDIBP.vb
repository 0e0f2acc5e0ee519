''' <summary>
''' Business layer for EDI import layout records. Each public method opens the shared BDados
''' connection, checks the operation name through _acessoPermitido, then calls
''' LeiauteImportacaoEDIDALSqlServer or the business object's own _salvar, _incluir, _alterar or
''' _excluir, and closes the connection in Finally. Reads turn each DbDataReader row into a
''' LeiauteImportacaoEDIBO, mapping database nulls to 0, an empty string or Nothing. Salvar and
''' Excluir check permission on one connection, close it, then reopen it inside a RequiresNew
''' TransactionScope that is completed only after every write returns. The Friend _consultar and
''' _obter do the same reads without opening or closing BDados, so their caller must already have
''' the connection open.
''' </summary>
Public Class LeiauteImportacaoEDIBP
    ''' <summary>
    ''' Created once per instance from FabricaDeDados and reused by every method, so every open and
    ''' close call in this class acts on the same object, which is also handed to each business
    ''' object.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio
    ''' <summary>
    ''' Set only by the constructor; _acessoPermitido passes it to Contexto to look up the current
    ''' user.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property UsuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Sub New(ByVal UsuarioVO As Comum.UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub

    Public Event AndamentoLeiauteImportacaoEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL yields, in reader order, each as a new business object bound to
    ''' BDados. An empty result gives an empty list, never Nothing. The three filter values go to
    ''' _da._consultar unchanged, with 0 and Nothing as defaults.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdAdministradoraCartao As Int32 = 0 _
															 , Optional ByVal NoLeiauteImportacaoEDI As Int32 = 0 _
															 , Optional ByVal DtInicioUtilizacao As Date = Nothing _
										) As List(Of LeiauteImportacaoEDIBO)

        Dim _da As New LeiauteImportacaoEDIDALSqlServer
        Dim drLeiauteImportacaoEDI As Common.DbDataReader = Nothing
        Dim listaObj As New List(Of LeiauteImportacaoEDIBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to the
            ' Contexto user and group lookups.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drLeiauteImportacaoEDI = _da._consultar(BDados, IdAdministradoraCartao, NoLeiauteImportacaoEDI, DtInicioUtilizacao)
            Do While drLeiauteImportacaoEDI.Read

                Dim LeiauteImportacaoEDIBO As New LeiauteImportacaoEDIBO(BDados)
                With LeiauteImportacaoEDIBO
                    ' Each column is null-checked on its own: DBNull becomes 0, String.Empty or
                    ' Nothing, which for Date is its default value. A row with
                    ' IdAdministradoraCartao 3, a NULL description and No_CheckSum 120 gives an
                    ' object with 3, an empty string and NoCheckSum 120.
                    If drLeiauteImportacaoEDI("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(drLeiauteImportacaoEDI("IdAdministradoraCartao")) Else .IdAdministradoraCartao = 0
                    If drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI") IsNot DBNull.Value Then .NoLeiauteImportacaoEDI = CInt(drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI")) Else .NoLeiauteImportacaoEDI = 0
                    If drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If drLeiauteImportacaoEDI("DtInicioUtilizacao") IsNot DBNull.Value Then .DtInicioUtilizacao = CDate(drLeiauteImportacaoEDI("DtInicioUtilizacao")) Else .DtInicioUtilizacao = Nothing
                    If drLeiauteImportacaoEDI("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drLeiauteImportacaoEDI("No_CheckSum")) Else .NoCheckSum = 0
                End With
                listaObj.Add(LeiauteImportacaoEDIBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the loop finishes or fails, so the connection is closed even when the
            ' permission check throws.
            BDados.FecharConexao()
            If drLeiauteImportacaoEDI IsNot Nothing Then drLeiauteImportacaoEDI.Close()
        End Try
        Return listaObj
    End Function

    ''' <summary>
    ''' Looks up a single layout by the pair of keys. Returns Nothing when the reader has no row,
    ''' and if more than one row comes back, only the first is read.
    ''' </summary>
    Public Function Obter(ByRef IdAdministradoraCartao As Int32 _
													   , ByRef NoLeiauteImportacaoEDI As Int32 _
						 ) As LeiauteImportacaoEDIBO

        ' Rejects only the case where both keys are 0; (5, 0) or (0, 2) still reach the DAL.
        If (IdAdministradoraCartao = 0 And NoLeiauteImportacaoEDI = 0) Then
            Throw New Exception("Erro na consulta da LeiauteImportacaoEDI, não foi informado o código para pesquisa")
        End If

        Dim _da As New LeiauteImportacaoEDIDALSqlServer
        Dim drLeiauteImportacaoEDI As Common.DbDataReader = Nothing
        Dim LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            drLeiauteImportacaoEDI = _da._obter(BDados, IdAdministradoraCartao, NoLeiauteImportacaoEDI)
            If drLeiauteImportacaoEDI.Read Then
                LeiauteImportacaoEDIBO = New LeiauteImportacaoEDIBO(BDados)

                With LeiauteImportacaoEDIBO
                    If drLeiauteImportacaoEDI("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(drLeiauteImportacaoEDI("IdAdministradoraCartao")) Else .IdAdministradoraCartao = 0
                    If drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI") IsNot DBNull.Value Then .NoLeiauteImportacaoEDI = CInt(drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI")) Else .NoLeiauteImportacaoEDI = 0
                    If drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If drLeiauteImportacaoEDI("DtInicioUtilizacao") IsNot DBNull.Value Then .DtInicioUtilizacao = CDate(drLeiauteImportacaoEDI("DtInicioUtilizacao")) Else .DtInicioUtilizacao = Nothing
                    If drLeiauteImportacaoEDI("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drLeiauteImportacaoEDI("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drLeiauteImportacaoEDI IsNot Nothing Then drLeiauteImportacaoEDI.Close()
        End Try

        Return LeiauteImportacaoEDIBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. It is meant for callers
    ''' in the same assembly that already hold the connection open, and it closes only its own
    ''' reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdAdministradoraCartao As Int32 = 0 _
															 , Optional ByVal NoLeiauteImportacaoEDI As Int32 = 0 _
															 , Optional ByVal DtInicioUtilizacao As Date = Nothing _
										) As List(Of LeiauteImportacaoEDIBO)

        Dim _da As New LeiauteImportacaoEDIDALSqlServer
        Dim drLeiauteImportacaoEDI As Common.DbDataReader = Nothing
        Dim listaObj As New List(Of LeiauteImportacaoEDIBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drLeiauteImportacaoEDI = _da._consultar(BDados, IdAdministradoraCartao, NoLeiauteImportacaoEDI, DtInicioUtilizacao)
            Do While drLeiauteImportacaoEDI.Read

                Dim LeiauteImportacaoEDIBO As New LeiauteImportacaoEDIBO(BDados)
                With LeiauteImportacaoEDIBO
                    If drLeiauteImportacaoEDI("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(drLeiauteImportacaoEDI("IdAdministradoraCartao")) Else .IdAdministradoraCartao = 0
                    If drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI") IsNot DBNull.Value Then .NoLeiauteImportacaoEDI = CInt(drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI")) Else .NoLeiauteImportacaoEDI = 0
                    If drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If drLeiauteImportacaoEDI("DtInicioUtilizacao") IsNot DBNull.Value Then .DtInicioUtilizacao = CDate(drLeiauteImportacaoEDI("DtInicioUtilizacao")) Else .DtInicioUtilizacao = Nothing
                    If drLeiauteImportacaoEDI("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drLeiauteImportacaoEDI("No_CheckSum")) Else .NoCheckSum = 0
                End With
                listaObj.Add(LeiauteImportacaoEDIBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drLeiauteImportacaoEDI IsNot Nothing Then drLeiauteImportacaoEDI.Close()
        End Try
        Return listaObj
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar. It keeps the same both-zero guard and leaves the
    ''' connection state entirely to the caller.
    ''' </summary>
    Friend Function _obter(ByRef IdAdministradoraCartao As Int32 _
												   , ByRef NoLeiauteImportacaoEDI As Int32 _
						 ) As LeiauteImportacaoEDIBO

        If (IdAdministradoraCartao = 0 And NoLeiauteImportacaoEDI = 0) Then
            Throw New Exception("Erro na consulta da LeiauteImportacaoEDI, não foi informado o código para pesquisa")
        End If

        Dim _da As New LeiauteImportacaoEDIDALSqlServer
        Dim drLeiauteImportacaoEDI As Common.DbDataReader = Nothing
        Dim LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            drLeiauteImportacaoEDI = _da._obter(BDados, IdAdministradoraCartao, NoLeiauteImportacaoEDI)
            If drLeiauteImportacaoEDI.Read Then
                LeiauteImportacaoEDIBO = New LeiauteImportacaoEDIBO(BDados)

                With LeiauteImportacaoEDIBO
                    If drLeiauteImportacaoEDI("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(drLeiauteImportacaoEDI("IdAdministradoraCartao")) Else .IdAdministradoraCartao = 0
                    If drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI") IsNot DBNull.Value Then .NoLeiauteImportacaoEDI = CInt(drLeiauteImportacaoEDI("NoLeiauteImportacaoEDI")) Else .NoLeiauteImportacaoEDI = 0
                    If drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(drLeiauteImportacaoEDI("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If drLeiauteImportacaoEDI("DtInicioUtilizacao") IsNot DBNull.Value Then .DtInicioUtilizacao = CDate(drLeiauteImportacaoEDI("DtInicioUtilizacao")) Else .DtInicioUtilizacao = Nothing
                    If drLeiauteImportacaoEDI("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drLeiauteImportacaoEDI("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drLeiauteImportacaoEDI IsNot Nothing Then drLeiauteImportacaoEDI.Close()
        End Try

        Return LeiauteImportacaoEDIBO
    End Function

    ''' <summary>
    ''' Permission is checked on a short-lived connection that is closed before the TransactionScope
    ''' starts. The connection is then reopened inside the scope, so the saves run while the
    ''' RequiresNew transaction is the ambient one.
    ''' </summary>
    Public Sub Salvar(ByRef LeiauteImportacaoEDIBO As List(Of LeiauteImportacaoEDIBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using txGT = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _obj As LeiauteImportacaoEDIBO In LeiauteImportacaoEDIBO
                    ' Items whose FoiAtualizado is False are skipped, so an empty or unchanged
                    ' list completes the scope without writing anything.
                    If _obj.FoiAtualizado() Then
                        ' Rebinding each object to this class's BDados makes its _salvar use the
                        ' connection opened inside the scope rather than whatever instance it was
                        ' created with.
                        _obj.DefinirBDados(BDados)
                        _obj._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned. An exception skips Complete, and
                ' disposing an incomplete scope rolls the transaction back.
                txGT.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same connection and transaction sequence as the list overload, but the object is saved
    ''' without the FoiAtualizado check.
    ''' </summary>
    Public Sub Salvar(ByRef LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using txGT = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LeiauteImportacaoEDIBO.DefinirBDados(BDados)
                LeiauteImportacaoEDIBO._salvar()
                txGT.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check. The Finally closes it after the new
    ''' object is built, so the returned object holds a reference to BDados in its closed state.
    ''' </summary>
    Public Function Novo() As LeiauteImportacaoEDIBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New LeiauteImportacaoEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Unlike Salvar, no TransactionScope is used. The object's _incluir runs on the connection
    ''' opened here, and its integer result goes back to the caller. Finally closes the connection
    ''' after that value has been computed.
    ''' </summary>
    Public Function Incluir(ByRef LeiauteImportacaoEDI As LeiauteImportacaoEDIBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            LeiauteImportacaoEDI.DefinirBDados(BDados)
            Return LeiauteImportacaoEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as Incluir but with no result: bind BDados, then call _alterar, with no
    ''' transaction scope.
    ''' </summary>
    Public Sub Alterar(ByRef LeiauteImportacaoEDI As LeiauteImportacaoEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            LeiauteImportacaoEDI.DefinirBDados(BDados)
            LeiauteImportacaoEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list under one RequiresNew scope. A failure in any _excluir
    ''' leaves Complete uncalled, so none of the deletes in the scope are completed.
    ''' </summary>
    Public Sub Excluir(ByRef LeiauteImportacaoEDIBO As List(Of LeiauteImportacaoEDIBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using txGT = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj As LeiauteImportacaoEDIBO In LeiauteImportacaoEDIBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next
                txGT.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the list delete, with the same sequence: check permission, close,
    ''' then reopen inside the scope.
    ''' </summary>
    Public Sub Excluir(ByRef LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using txGT = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LeiauteImportacaoEDIBO.DefinirBDados(BDados)
                LeiauteImportacaoEDIBO._excluir()
                txGT.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the user through Contexto, then the user's group by IdGrupoUsuario, both over
    ''' BDados, so it runs in whatever connection state the caller left. The result depends only on
    ''' dsMetodo. Consultar, Incluir, Alterar, Excluir and Imprimir return True, and any other
    ''' string, including a misspelled one, throws ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim isPermitido As Boolean = False
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim _grupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, _usuario.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar"
                isPermitido = True
            Case "Incluir"
                isPermitido = True
            Case "Alterar"
                isPermitido = True
            Case "Excluir"
                isPermitido = True
            Case "Imprimir"
                isPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return isPermitido
    End Function

End Class
