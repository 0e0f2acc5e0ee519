' Exposes web-service records (URL, name, client, checksum) to callers acting for a given user. It
' reads them through an IServicoWebDAL obtained from FabricarServicoWebDAL and writes them by
' handing each ServicoWebBO to its own _salvar, _incluir, _alterar or _excluir. Each public method
' opens the shared BancoDeDados connection, checks the operation name through _acessoPermitido,
' and closes the connection in a Finally block. Saves and deletes check permission on one open
' connection, close it, then reopen it inside a new TransactionScope so the whole batch either
' completes or rolls back. The Friend _consultar and _obter do the same reads without opening or
' closing the connection.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ServicoWebBP
    ''' <summary>
    ''' Taken from FabricaDeDados when the instance is created; every read, write and permission
    ''' check in this class goes through this one BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio

    ''' <summary>
    ''' Identifies the caller; _acessoPermitido uses it to load the user and group before deciding
    ''' whether an operation may run.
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

    Public Event AndamentoServicoWeb(ByVal DsAndamento As String)

    ''' <summary>
    ''' Realiza uma consulta da informação no banco de dados e devolve o resultado em um List(Of)
    ''' </summary>
    ''' <return>List(Of ServicoWeb)</return> 
    Public Function Consultar(Optional ByVal IdServicoWeb As Integer = 0,
    Optional ByVal IdCliente As Integer = 0
    ) As List(Of ServicoWebBO)

        Dim DaoServicoWeb As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
        Dim rst As DbDataReader = Nothing
        ' Starts empty, so a query that matches no rows returns an empty list rather than Nothing.
        Dim ListaSaida As New List(Of ServicoWebBO)

        Try
            BDados.AbrirConexao()
            ' The permission check needs the connection already open, because _acessoPermitido
            ' loads the user and group through BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The zero defaults of IdServicoWeb and IdCliente are passed straight to the DAL,
            ' which decides how a zero filter is applied.
            rst = DaoServicoWeb._consultar(BDados, IdServicoWeb, IdCliente)

            Do While rst.Read
                ' Each object is bound to the same BDados as this controller, so it can later save
                ' or delete itself through it.
                Dim tempServicoWeb = New ServicoWebBO(BDados)
                With tempServicoWeb

                    ' Every column is tested for DBNull before assignment. A NULL text column
                    ' becomes String.Empty and a NULL numeric column becomes 0. For example, a row
                    ' whose NmCliente is NULL yields NmCliente = "" rather than an invalid-cast
                    ' error.
                    If rst("DsUrlServicoWeb") IsNot System.DBNull.Value Then
                        .DsUrlServicoWeb = rst("DsUrlServicoWeb")
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If rst("IdCliente") IsNot System.DBNull.Value Then
                        .IdCliente = rst("IdCliente")
                    Else
                        .IdCliente = 0
                    End If
                    If rst("IdServicoWeb") IsNot System.DBNull.Value Then
                        .IdServicoWeb = rst("IdServicoWeb")
                    Else
                        .IdServicoWeb = 0
                    End If
                    If rst("NmServicoWeb") IsNot System.DBNull.Value Then
                        .NmServicoWeb = rst("NmServicoWeb")
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If rst("NmCliente") IsNot System.DBNull.Value Then
                        .NmCliente = rst("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    ' The database column is No_CheckSum, while the object property is NoCheckSum.
                    If rst("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaSaida.Add(tempServicoWeb)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is never left open by
            ' this method.
            BDados.FecharConexao()
            If Not rst Is Nothing Then rst.Close()
        End Try

        Return ListaSaida
    End Function

    ''' <summary>
    ''' Consulta um objeto do banco e retorna um VO, ou seja, apenas os dados
    ''' necessários do banco.
    ''' Os valores são preenchidos pelo Id
    ''' </summary>
    ''' <returns>ServicoWeb</returns>
    Public Function Obter(ByRef IdServicoWeb As Integer) As ServicoWebBO

        ' For an Integer, Nothing compares equal to 0, so an Id of 0 is rejected before any
        ' connection is opened.
        If IdServicoWeb = Nothing Then Throw New Exception("Erro na consulta da ServicoWeb, não foi informado o código para pesquisa")
        Dim DaoServicoWeb As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
        Dim rst As DbDataReader = Nothing

        Dim ServicoWebBO As ServicoWebBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rst = DaoServicoWeb._obter(BDados, IdServicoWeb)

            ' Only the first row is read. When no row matches, ServicoWebBO stays Nothing, and
            ' that is what the caller receives.
            If rst.Read Then

                'Validar a existência de valores DbNull.
                'Se for nula encontrada, definirá o valor como vazio "",
                'pois futuramente, para o controle de alterações dos valores do objeto as
                'informações nao seráo consideradas como modificadas caso necessário consultar 
                'novamente em outro momento

                Dim tempServicoWeb = New ServicoWebBO(BDados)
                With tempServicoWeb

                    If rst("DsUrlServicoWeb") IsNot System.DBNull.Value Then
                        .DsUrlServicoWeb = rst("DsUrlServicoWeb")
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If rst("IdCliente") IsNot System.DBNull.Value Then
                        .IdCliente = rst("IdCliente")
                    Else
                        .IdCliente = 0
                    End If
                    If rst("IdServicoWeb") IsNot System.DBNull.Value Then
                        .IdServicoWeb = rst("IdServicoWeb")
                    Else
                        .IdServicoWeb = 0
                    End If
                    If rst("NmServicoWeb") IsNot System.DBNull.Value Then
                        .NmServicoWeb = rst("NmServicoWeb")
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If rst("NmCliente") IsNot System.DBNull.Value Then
                        .NmCliente = rst("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ServicoWebBO = tempServicoWeb
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not rst Is Nothing Then rst.Close()
        End Try

        ' Returns Nothing when no record has the given Id; callers must check for it before use.
        Return ServicoWebBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection. It runs on whatever
    ''' connection state BDados already has, so it can be used from inside another operation that
    ''' already holds the connection.
    ''' </summary>
    Friend Function _consultar(
   Optional ByVal IdServicoWeb As Integer = 0,
    Optional ByVal IdCliente As Integer = 0
    ) As List(Of ServicoWebBO)

        Dim DaoServicoWeb As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
        Dim rst As DbDataReader = Nothing
        Dim ListaSaida As New List(Of ServicoWebBO)

        Try
            ' Here the permission check runs on the caller's connection; if that connection is not
            ' open, the lookups inside _acessoPermitido depend on BDados' behaviour in that state.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rst = DaoServicoWeb._consultar(BDados, IdServicoWeb, IdCliente)

            Do While rst.Read
                Dim tempServicoWeb = New ServicoWebBO(BDados)
                With tempServicoWeb

                    If rst("DsUrlServicoWeb") IsNot System.DBNull.Value Then
                        .DsUrlServicoWeb = rst("DsUrlServicoWeb")
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If rst("IdCliente") IsNot System.DBNull.Value Then
                        .IdCliente = rst("IdCliente")
                    Else
                        .IdCliente = 0
                    End If
                    If rst("IdServicoWeb") IsNot System.DBNull.Value Then
                        .IdServicoWeb = rst("IdServicoWeb")
                    Else
                        .IdServicoWeb = 0
                    End If
                    If rst("NmServicoWeb") IsNot System.DBNull.Value Then
                        .NmServicoWeb = rst("NmServicoWeb")
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If rst("NmCliente") IsNot System.DBNull.Value Then
                        .NmCliente = rst("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaSaida.Add(tempServicoWeb)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; closing the connection is left to whoever opened it.
            If Not rst Is Nothing Then rst.Close()
        End Try

        Return ListaSaida
    End Function
    ''' <summary>
    ''' Consulta um objeto do banco e retorna um VO, ou seja, apenas os dados
    ''' necessários do banco.
    ''' Os valores são preenchidos pelo Id
    ''' </summary>
    ''' <returns>ServicoWeb</returns>
    Friend Function _obter(ByRef IdServicoWeb As Integer) As ServicoWebBO

        ' Same Id guard as Obter: an Id of 0 throws before the DAL is called.
        If IdServicoWeb = Nothing Then Throw New Exception("Erro na consulta da ServicoWeb, não foi informado o código para pesquisa")
        Dim DaoServicoWeb As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
        Dim rst As DbDataReader = Nothing

        Dim ServicoWebBO As ServicoWebBO = Nothing
        Try
            ' Like _consultar, this relies on the caller for connection handling and only closes
            ' the reader in its Finally block.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rst = DaoServicoWeb._obter(BDados, IdServicoWeb)

            If rst.Read Then

                'Validar a existência de valores DbNull.
                'Se for nula encontrada, definirá o valor como vazio "",
                'pois futuramente, para o controle de alterações dos valores do objeto as
                'informações nao seráo consideradas como modificadas caso necessário consultar 
                'novamente em outro momento

                Dim tempServicoWeb = New ServicoWebBO(BDados)
                With tempServicoWeb

                    If rst("DsUrlServicoWeb") IsNot System.DBNull.Value Then
                        .DsUrlServicoWeb = rst("DsUrlServicoWeb")
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If rst("IdCliente") IsNot System.DBNull.Value Then
                        .IdCliente = rst("IdCliente")
                    Else
                        .IdCliente = 0
                    End If
                    If rst("IdServicoWeb") IsNot System.DBNull.Value Then
                        .IdServicoWeb = rst("IdServicoWeb")
                    Else
                        .IdServicoWeb = 0
                    End If
                    If rst("NmServicoWeb") IsNot System.DBNull.Value Then
                        .NmServicoWeb = rst("NmServicoWeb")
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If rst("NmCliente") IsNot System.DBNull.Value Then
                        .NmCliente = rst("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ServicoWebBO = tempServicoWeb
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not rst Is Nothing Then rst.Close()
        End Try

        Return ServicoWebBO
    End Function

    ''' <summary>
    ''' Saves a batch of objects in a single new transaction. Either every changed object is
    ''' written, or none is.
    ''' </summary>
    Public Sub Salvar(ByRef ServicoWebBO As List(Of ServicoWebBO))

        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The permission check runs outside the transaction. The connection is closed before
            ' the scope starts so that the one opened inside the scope can take part in it.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller already has one, so this
            ' batch commits or rolls back on its own.
            Using newScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each obj In ServicoWebBO
                    ' Objects whose FoiAtualizado is false are skipped. An empty or fully
                    ' unchanged list completes the scope without writing anything.
                    If obj.FoiAtualizado Then
                        ' Binds each object to this controller's open connection before it saves
                        ' itself.
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next

                ' Marks the transaction for commit. If any _salvar throws, this line is skipped,
                ' and disposing the scope rolls everything back.
                newScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-object version of Salvar: same permission check, then one _salvar call inside its own
    ''' new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ServicoWebBO As ServicoWebBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using newScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ServicoWebBO.DefinirBDados(BDados)
                ServicoWebBO._salvar()
                newScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Only checks the Alterar permission and returns an unsaved ServicoWebBO bound to BDados.
    ''' Nothing is written to the database.
    ''' </summary>
    Public Function Novo() As ServicoWebBO
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ServicoWebBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the return value is built, so the connection is closed before the caller
            ' receives the new object.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Unlike Salvar and Excluir, no TransactionScope is created here, so the insert runs directly
    ''' on the connection opened above.
    ''' </summary>
    Public Function Incluir(ByRef ServicoWeb As ServicoWebBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ServicoWeb.DefinirBDados(BDados)

            ' Whatever integer _incluir produces is returned to the caller unchanged.
            Return ServicoWeb._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Like Incluir, this runs without a TransactionScope, and the object updates itself through
    ''' _alterar on this controller's connection.
    ''' </summary>
    Public Sub Alterar(ByRef ServicoWeb As ServicoWebBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ServicoWeb.DefinirBDados(BDados)

            ServicoWeb._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. If any _excluir throws, none of
    ''' the deletions are committed.
    ''' </summary>
    Public Sub Excluir(ByRef ServicoWebBO As List(Of ServicoWebBO),
      Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using newScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike the list form of Salvar, there is no FoiAtualizado filter: every object
                ' in the list is deleted.
                For Each obj In ServicoWebBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next
                newScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-object delete, using the same sequence: permission check, close, then reopen inside a
    ''' new TransactionScope before calling _excluir.
    ''' </summary>
    Public Sub Excluir(ByRef ServicoWebBO As ServicoWebBO,
                        Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using newScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ServicoWebBO.DefinirBDados(BDados)
                ServicoWebBO._excluir()

                newScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Decides whether the named operation may run. Callers throw their own permission exception
    ''' when it returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim autorizado As Boolean = False

        ' Loads the user for _usuarioVO and then the user's group, both through BDados, which is
        ' why callers open the connection first.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, UsuarioBO.IdGrupoUsuario)

        ' In this code each of the five names Consultar, Incluir, Alterar, Excluir and Imprimir
        ' sets autorizado to True. So for those names the result depends only on the two lookups
        ' above completing.
        Select Case dsMetodo
            Case "Consultar"
                autorizado = True
            Case "Incluir"
                autorizado = True
            Case "Alterar"
                autorizado = True
            Case "Excluir"
                autorizado = True
            Case "Imprimir"
                autorizado = True

            ' Any other name, including a misspelling such as "consultar" in lower case, throws
            ' instead of returning False, because Select Case compares the strings exactly.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select
        Return autorizado
    End Function


End Class
