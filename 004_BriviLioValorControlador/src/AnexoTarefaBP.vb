' Runs the business rules for task attachments: it checks the caller's access, manages the shared
' database connection, gets SQL work from an IAnexoTarefaDAL built by FabricaDeDados, and leaves
' the writes to each AnexoTarefaBO. The public methods open BDados and then call _acessoPermitido.
' A read turns DbDataReader rows into AnexoTarefaBO objects; a write gives BDados to each BO
' through DefinirBDados and then calls its _salvar, _incluir, _alterar or _excluir. Salvar and
' Excluir close the connection after the permission check and reopen it inside a new
' TransactionScope, so the work runs while that scope is current. The Friend _consultar and _obter
' never open or close BDados, so the caller must have it open.
Imports BriviLio.Valor.Comum

Public Class AnexoTarefaBP

#Region "Classe de Conexão de BancoDeDados"
    ''' <summary>
    ''' Built once for each instance by the factory with an empty-string argument; every method
    ''' here, and every BO created or handed in, uses this same BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Usuário Logado"
    ''' <summary>
    ''' Set only by the constructor and passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Novo"
    ''' <summary>
    ''' The user is stored as given with no check; a Nothing value is first touched when
    ''' _acessoPermitido passes it to Contexto.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Delegates e Eventos"
    Public Event AndamentoAnexoTarefa(ByVal DsAndamento As String)
#End Region

#Region "Consulta"
    ''' <summary>
    ''' Consulta AnexoTarefa
    ''' </summary>
    ''' <param name="IdAnexoTarefa">Código do AnexoTarefa</param>
    ''' <remarks>Para 0 traz todos</remarks>
    Public Function Consultar(Optional ByVal IdAnexoTarefa As Integer = 0, Optional ByVal HrAnexoTarefaInicial As DateTime = Nothing, Optional ByVal HrAnexoTarefaFinal As DateTime = Nothing, Optional ByVal IdTarefa As Integer = 0) As List(Of AnexoTarefaBO)
        Dim DAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL()
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaRetorno As New List(Of AnexoTarefaBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user and the group through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The filters go to the DAL unchanged, and it alone decides how they combine; Nothing
            ' for either date is DateTime.MinValue.
            DR = DAL._consultar(BDados, IdAnexoTarefa, HrAnexoTarefaInicial, HrAnexoTarefaFinal, IdTarefa)
            Do While DR.Read()
                Dim AnexoTarefaBO As New AnexoTarefaBO(BDados)
                With AnexoTarefaBO
                    ' Each column has a DBNull fallback: text columns get String.Empty,
                    ' IdAnexoTarefa, IdTarefa and No_CheckSum get 0, and HrAnexoTarefa gets
                    ' Nothing, which is DateTime.MinValue. A row with only IdAnexoTarefa = 7 set
                    ' gives a BO with Id 7 and IdTarefa 0.
                    If DR("ByArquivo") IsNot DBNull.Value Then .ByArquivo = DR("ByArquivo") Else .ByArquivo = String.Empty
                    If DR("HrAnexoTarefa") IsNot DBNull.Value Then .HrAnexoTarefa = DR("HrAnexoTarefa") Else .HrAnexoTarefa = Nothing
                    If DR("IdAnexoTarefa") IsNot DBNull.Value Then .IdAnexoTarefa = DR("IdAnexoTarefa") Else .IdAnexoTarefa = 0
                    If DR("IdTarefa") IsNot DBNull.Value Then .IdTarefa = DR("IdTarefa") Else .IdTarefa = 0
                    If DR("NmArquivo") IsNot DBNull.Value Then .NmArquivo = DR("NmArquivo") Else .NmArquivo = String.Empty
                    If DR("NmCliente") IsNot DBNull.Value Then .NmCliente = DR("NmCliente") Else .NmCliente = String.Empty
                    If DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' Each BO keeps a reference to BDados, so later saves through it reuse this
                ' class's connection.
                ListaRetorno.Add(AnexoTarefaBO)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. Both run whether the loop ends normally
            ' or throws, and an empty result still returns an empty list, never Nothing.
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return ListaRetorno
    End Function

    ''' <summary>
    ''' Obter AnexoTarefa 
    ''' </summary>
    ''' <param name="IdAnexoTarefa">Código do AnexoTarefa</param>
    Public Function Obter(ByRef IdAnexoTarefa As Integer) As AnexoTarefaBO
        ' For an Integer, comparing with Nothing means comparing with 0, so id 0 is rejected with
        ' a plain Exception before any database work. The ByRef argument is never changed here.
        If IdAnexoTarefa = Nothing Then
            Throw New Exception("Erro na consulta da AnexoTarefa, não foi informado o código para pesquisa")
        End If
        Dim DAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL()
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim AnexoTarefaBORetorno As AnexoTarefaBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAL._obter(BDados, IdAnexoTarefa)
            ' Only the first row is read; if the DAL returns no row, the method returns Nothing
            ' instead of throwing.
            If DR.Read() Then
                Dim AnexoTarefaBO As New AnexoTarefaBO(BDados)
                With AnexoTarefaBO
                    If DR("ByArquivo") IsNot DBNull.Value Then .ByArquivo = DR("ByArquivo") Else .ByArquivo = String.Empty
                    If DR("HrAnexoTarefa") IsNot DBNull.Value Then .HrAnexoTarefa = DR("HrAnexoTarefa") Else .HrAnexoTarefa = Nothing
                    If DR("IdAnexoTarefa") IsNot DBNull.Value Then .IdAnexoTarefa = DR("IdAnexoTarefa") Else .IdAnexoTarefa = 0
                    If DR("IdTarefa") IsNot DBNull.Value Then .IdTarefa = DR("IdTarefa") Else .IdTarefa = 0
                    If DR("NmArquivo") IsNot DBNull.Value Then .NmArquivo = DR("NmArquivo") Else .NmArquivo = String.Empty
                    If DR("NmCliente") IsNot DBNull.Value Then .NmCliente = DR("NmCliente") Else .NmCliente = String.Empty
                    If DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
                AnexoTarefaBORetorno = AnexoTarefaBO
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try

        Return AnexoTarefaBORetorno
    End Function
    ''' <summary>
    ''' Consulta AnexoTarefa
    ''' </summary>
    ''' <param name="IdAnexoTarefa">Código do AnexoTarefa</param>
    ''' <remarks>Para 0 traz todos</remarks>
    Friend Function _consultar(Optional ByVal IdAnexoTarefa As Integer = 0, Optional ByVal HrAnexoTarefaInicial As DateTime = Nothing, Optional ByVal HrAnexoTarefaFinal As DateTime = Nothing, Optional ByVal IdTarefa As Integer = 0) As List(Of AnexoTarefaBO)
        ' Same mapping as Consultar, but without AbrirConexao or FecharConexao. This lets another
        ' business object call it inside a connection or transaction it has already opened; only
        ' the reader is closed here.
        Dim DAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL()
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaRetorno As New List(Of AnexoTarefaBO)
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAL._consultar(BDados, IdAnexoTarefa, HrAnexoTarefaInicial, HrAnexoTarefaFinal, IdTarefa)
            Do While DR.Read()
                Dim AnexoTarefaBO As New AnexoTarefaBO(BDados)
                With AnexoTarefaBO
                    If DR("ByArquivo") IsNot DBNull.Value Then .ByArquivo = DR("ByArquivo") Else .ByArquivo = String.Empty
                    If DR("HrAnexoTarefa") IsNot DBNull.Value Then .HrAnexoTarefa = DR("HrAnexoTarefa") Else .HrAnexoTarefa = Nothing
                    If DR("IdAnexoTarefa") IsNot DBNull.Value Then .IdAnexoTarefa = DR("IdAnexoTarefa") Else .IdAnexoTarefa = 0
                    If DR("IdTarefa") IsNot DBNull.Value Then .IdTarefa = DR("IdTarefa") Else .IdTarefa = 0
                    If DR("NmArquivo") IsNot DBNull.Value Then .NmArquivo = DR("NmArquivo") Else .NmArquivo = String.Empty
                    If DR("NmCliente") IsNot DBNull.Value Then .NmCliente = DR("NmCliente") Else .NmCliente = String.Empty
                    If DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
                ListaRetorno.Add(AnexoTarefaBO)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return ListaRetorno
    End Function

    ''' <summary>
    ''' Obter AnexoTarefa 
    ''' </summary>
    ''' <param name="IdAnexoTarefa">Código do AnexoTarefa</param>
    Friend Function _obter(ByRef IdAnexoTarefa As Integer) As AnexoTarefaBO
        ' Same id-0 rejection and first-row-only rule as Obter, and the connection state is left
        ' to the caller.
        If IdAnexoTarefa = Nothing Then
            Throw New Exception("Erro na consulta da AnexoTarefa, não foi informado o código para pesquisa")
        End If
        Dim DAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL()
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim AnexoTarefaBORetorno As AnexoTarefaBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAL._obter(BDados, IdAnexoTarefa)
            If DR.Read() Then
                Dim AnexoTarefaBO As New AnexoTarefaBO(BDados)
                With AnexoTarefaBO
                    If DR("ByArquivo") IsNot DBNull.Value Then .ByArquivo = DR("ByArquivo") Else .ByArquivo = String.Empty
                    If DR("HrAnexoTarefa") IsNot DBNull.Value Then .HrAnexoTarefa = DR("HrAnexoTarefa") Else .HrAnexoTarefa = Nothing
                    If DR("IdAnexoTarefa") IsNot DBNull.Value Then .IdAnexoTarefa = DR("IdAnexoTarefa") Else .IdAnexoTarefa = 0
                    If DR("IdTarefa") IsNot DBNull.Value Then .IdTarefa = DR("IdTarefa") Else .IdTarefa = 0
                    If DR("NmArquivo") IsNot DBNull.Value Then .NmArquivo = DR("NmArquivo") Else .NmArquivo = String.Empty
                    If DR("NmCliente") IsNot DBNull.Value Then .NmCliente = DR("NmCliente") Else .NmCliente = String.Empty
                    If DR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
                AnexoTarefaBORetorno = AnexoTarefaBO
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try

        Return AnexoTarefaBORetorno
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Only items whose FoiAtualizado returns True are saved. For a list of three items where one
    ''' changed, _salvar runs once and the other two are skipped.
    ''' </summary>
    Public Sub Salvar(ByRef AnexoTarefaBO As List(Of AnexoTarefaBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check uses its own short-lived connection. It is closed here so the
            ' reopen below happens while the new transaction scope is current.
            BDados.FecharConexao()
            ' RequiresNew makes this transaction independent of any transaction the caller already
            ' has, so an outer rollback does not undo these saves.
            Using Escopo As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AnexoTarefaBO1 As AnexoTarefaBO In AnexoTarefaBO
                    If AnexoTarefaBO1.FoiAtualizado() Then
                        AnexoTarefaBO1.DefinirBDados(BDados)
                        AnexoTarefaBO1._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeds. If any one throws, disposing
                ' the scope rolls back all the saves made in this call.
                Escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, also when the check or a save has
            ' thrown.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the item without checking FoiAtualizado, inside its own
    ''' new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AnexoTarefaBO As AnexoTarefaBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Escopo As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AnexoTarefaBO.DefinirBDados(BDados)
                AnexoTarefaBO._salvar()
                Escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Inserir"
    Public Function Novo() As AnexoTarefaBO
        Try
            BDados.AbrirConexao()
            ' Creating a blank BO is checked against the "Alterar" permission, not "Incluir".
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The returned BO holds BDados, but the Finally block closes the connection before the
            ' caller gets it, so a later write must go through a method that opens it again.
            Dim Retorno As New AnexoTarefaBO(BDados)
            Return Retorno
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function Incluir(ByRef AnexoTarefa As AnexoTarefaBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The BO is bound to the open connection just before _incluir. There is no
            ' TransactionScope here, so the insert commits on whatever terms _incluir and the
            ' connection use, and its Integer result is passed back unchanged.
            AnexoTarefa.DefinirBDados(BDados)
            Return AnexoTarefa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Sub Alterar(ByRef AnexoTarefa As AnexoTarefaBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Same pattern as Incluir: the connection is bound first and no transaction wraps
            ' _alterar.
            AnexoTarefa.DefinirBDados(BDados)
            AnexoTarefa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Every item in the list is deleted, with no filter. Since all of them share one RequiresNew
    ''' scope, a failure on any item rolls back the deletes already done for the earlier ones.
    ''' </summary>
    Public Sub Excluir(ByRef AnexoTarefaBO As List(Of AnexoTarefaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Escopo As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AnexoTarefaAExcluir As AnexoTarefaBO In AnexoTarefaBO
                    AnexoTarefaAExcluir.DefinirBDados(BDados)
                    AnexoTarefaAExcluir._excluir()
                Next
                Escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single item in its own new transaction, with the same close-then-reopen order as
    ''' the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef AnexoTarefaBO As AnexoTarefaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Escopo As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AnexoTarefaBO.DefinirBDados(BDados)
                AnexoTarefaBO._excluir()
                Escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Verificar Permissões"
    ''' <summary>
    ''' Called after BDados is opened, because it loads the user through Contexto._obterUsuario and
    ''' then that user's group by IdGrupoUsuario. A failure in either lookup reaches the caller as
    ''' that exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        Dim UsuarioBORotina As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuarioBORotina As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, UsuarioBORotina.IdGrupoUsuario)

        ' Each listed method name returns True. Any other name throws ErroGenericoException
        ' instead of returning False; for example, "Imprimir" gives True, while "Apagar" throws
        ' with a message that names "Apagar".
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo &
                            " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function
#End Region

End Class
