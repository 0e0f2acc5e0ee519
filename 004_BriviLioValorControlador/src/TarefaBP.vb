' Loads task rows into TarefaBO objects and sends saves, inserts, updates and deletes through each
' object's own routines. Each public method opens the instance's shared BancoDeDados connection
' first, because the permission check loads the current user and group through it. Each closes the
' connection in Finally, whether it succeeds or fails. Batch writes and deletes reopen the
' connection inside a new TransactionScope so that all items commit together or none do. The
' Friend read variants neither open nor close the connection, so the caller must already have it
' open.
Imports BriviLio.Valor.Dados
Imports BriviLio.Valor.Comum
Public Class TarefaBP

    ''' <summary>
    ''' Built once per TarefaBP instance by the factory. Every method of the instance uses this one
    ''' BancoDeDados, and it is handed to each TarefaBO the instance creates or writes, so all of
    ''' them share one connection object.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")

    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' The stored user is passed to Contexto on every permission check, so each operation re-reads
    ''' that user's record.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub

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
#Region "Propriedades"

    'VariaveisLocais
    Public Event AndamentoTarefa As AndamentoTarefaEventHandler
    Public Delegate Sub AndamentoTarefaEventHandler(DsAndamento As String)


#End Region

    ''' <summary>
    ''' The three optional arguments are passed unchanged to the DAL query. With the defaults, the
    ''' DAL receives 0 and two empty strings.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdTarefa As Int32 = 0,
                              Optional ByVal DsTarefa As String = "",
                              Optional ByVal DsTituloTarefa As String = "") As List(Of TarefaBO)

        Dim reader As Data.Common.DbDataReader = Nothing
        Dim tarefaCollVO As New List(Of TarefaBO)
        Dim TarefaDAL As ITarefaDAL = FabricaDeDados.FabricarTarefaDAL()

        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()


            ' This check has to follow AbrirConexao, since _acessoPermitido queries the user and
            ' group through BDados. A denied or failed check still reaches Finally, which closes
            ' the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            reader = TarefaDAL._consultar(BDados,
                                          IdTarefa,
                                          DsTarefa,
                                          DsTituloTarefa)
            ' Each row becomes a new TarefaBO bound to BDados. A NULL column maps to String.Empty
            ' or 0, so a row with DsTarefa NULL and IdTarefa 7 yields DsTarefa "" and IdTarefa 7.
            Do While reader.Read
                Dim tarefaVO As New TarefaBO(BDados)

                With tarefaVO
                    If reader.Item("DsTarefa") IsNot DBNull.Value Then
                        .DsTarefa = CStr(reader.Item("DsTarefa"))
                    Else
                        .DsTarefa = String.Empty
                    End If
                    If reader.Item("DsTituloTarefa") IsNot DBNull.Value Then
                        .DsTituloTarefa = CStr(reader.Item("DsTituloTarefa"))
                    Else
                        .DsTituloTarefa = String.Empty
                    End If
                    If reader.Item("IdTarefa") IsNot DBNull.Value Then
                        .IdTarefa = CInt(reader.Item("IdTarefa"))
                    Else
                        .IdTarefa = 0
                    End If
                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                tarefaCollVO.Add(tarefaVO)
            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs on success and on any thrown error, so a failed query does not leave the shared
            ' connection open.
            BDados.FecharConexao()

            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        ' When no rows match, this is an empty list, not Nothing.
        Return tarefaCollVO

    End Function

    ''' <summary>
    ''' Rejects 0 before any connection is opened. Any other id goes to the DAL's _obter query.
    ''' </summary>
    Public Function Obter(ByRef IdTarefa As Int32) As TarefaBO
        If IdTarefa = 0 Then
            Throw New Exception("Erro na consulta da Tarefa, não foi informado o código para pesquisa")
        End If

        Dim reader As Data.Common.DbDataReader = Nothing
        Dim armazenadorVO As TarefaBO = Nothing
        Dim TarefaDAL As ITarefaDAL = FabricaDeDados.FabricarTarefaDAL()

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            reader = TarefaDAL._obter(BDados,
                                      IdTarefa)

            ' Reads only the first row. When the query returns nothing, the method returns
            ' Nothing, so callers must test for it.
            If reader.Read() Then
                armazenadorVO = New TarefaBO(BDados)

                With armazenadorVO
                    If reader.Item("DsTarefa") IsNot DBNull.Value Then
                        .DsTarefa = CStr(reader.Item("DsTarefa"))
                    Else
                        .DsTarefa = String.Empty
                    End If
                    If reader.Item("DsTituloTarefa") IsNot DBNull.Value Then
                        .DsTituloTarefa = CStr(reader.Item("DsTituloTarefa"))
                    Else
                        .DsTituloTarefa = String.Empty
                    End If
                    If reader.Item("IdTarefa") IsNot DBNull.Value Then
                        .IdTarefa = CInt(reader.Item("IdTarefa"))
                    Else
                        .IdTarefa = 0
                    End If
                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        Return armazenadorVO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but without AbrirConexao or FecharConexao. The caller must have
    ''' BDados open, because both the permission check and the DAL query use it. The connection
    ''' stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdTarefa As Int32 = 0,
                               Optional ByVal DsTarefa As String = "",
                               Optional ByVal DsTituloTarefa As String = "") As List(Of TarefaBO)

        Dim reader As Data.Common.DbDataReader = Nothing
        Dim tarefaCollVO As New List(Of TarefaBO)
        Dim TarefaDAL As ITarefaDAL = FabricaDeDados.FabricarTarefaDAL()

        Try
            ' Works only if BDados is already open, since the user and group lookups go through
            ' it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            reader = TarefaDAL._consultar(BDados,
                                          IdTarefa,
                                          DsTarefa,
                                          DsTituloTarefa)
            Do While reader.Read
                Dim tarefaVO As New TarefaBO(BDados)

                With tarefaVO
                    If reader.Item("DsTarefa") IsNot DBNull.Value Then
                        .DsTarefa = CStr(reader.Item("DsTarefa"))
                    Else
                        .DsTarefa = String.Empty
                    End If
                    If reader.Item("DsTituloTarefa") IsNot DBNull.Value Then
                        .DsTituloTarefa = CStr(reader.Item("DsTituloTarefa"))
                    Else
                        .DsTituloTarefa = String.Empty
                    End If
                    If reader.Item("IdTarefa") IsNot DBNull.Value Then
                        .IdTarefa = CInt(reader.Item("IdTarefa"))
                    Else
                        .IdTarefa = 0
                    End If
                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                tarefaCollVO.Add(tarefaVO)
            Loop

        Catch ex As Exception
            Throw ex

        Finally

            ' Only the reader is closed here. The connection is left as the caller set it.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        Return tarefaCollVO

    End Function

    ''' <summary>
    ''' Same as Obter, but it relies on the caller's open connection and leaves it open. An id of 0
    ''' throws, and a missing row returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef IdTarefa As Int32) As TarefaBO
        If IdTarefa = 0 Then
            Throw New Exception("Erro na consulta da Tarefa, não foi informado o código para pesquisa")
        End If

        Dim reader As Data.Common.DbDataReader = Nothing
        Dim armazenadorVO As TarefaBO = Nothing
        Dim TarefaDAL As ITarefaDAL = FabricaDeDados.FabricarTarefaDAL()

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            reader = TarefaDAL._obter(BDados,
                                      IdTarefa)

            If reader.Read() Then
                armazenadorVO = New TarefaBO(BDados)

                With armazenadorVO
                    If reader.Item("DsTarefa") IsNot DBNull.Value Then
                        .DsTarefa = CStr(reader.Item("DsTarefa"))
                    Else
                        .DsTarefa = String.Empty
                    End If
                    If reader.Item("DsTituloTarefa") IsNot DBNull.Value Then
                        .DsTituloTarefa = CStr(reader.Item("DsTituloTarefa"))
                    Else
                        .DsTituloTarefa = String.Empty
                    End If
                    If reader.Item("IdTarefa") IsNot DBNull.Value Then
                        .IdTarefa = CInt(reader.Item("IdTarefa"))
                    Else
                        .IdTarefa = 0
                    End If
                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally

            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        Return armazenadorVO
    End Function

    ''' <summary>
    ''' Saves only the items flagged FoiAtualizado, all inside one new transaction. If three items
    ''' are passed and the second is unflagged, the first and third are saved. If the third's
    ''' _salvar throws, Complete is never reached and the first save is rolled back too.
    ''' </summary>
    Public Sub Salvar(ByRef TarefaBO As List(Of TarefaBO))
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'fecha conexão para abrir conexão transacional
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has one.
            ' The connection is opened inside the scope so the writes run under it.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Tarefa As TarefaBO In TarefaBO
                    ' Before _salvar, each saved item is rebound to this instance's connection,
                    ' whichever BancoDeDados it held before.
                    If Tarefa.FoiAtualizado Then
                        Tarefa.DefinirBDados(BDados)
                        Tarefa._salvar()
                    End If
                Next

                ' Commits only if the loop finished without throwing. An empty list completes the
                ' scope with no writes.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one calls _salvar whatever the value of FoiAtualizado, in its
    ''' own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TarefaBO As TarefaBO)
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'fecha conexão para abrir conexão transacional
            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TarefaBO.DefinirBDados(BDados)

                TarefaBO._salvar()

                transacao.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Needs the "Alterar" permission. The new TarefaBO is built while the connection is open, but
    ''' Finally closes that connection before the caller receives the object. Salvar, Incluir and
    ''' Alterar rebind it with DefinirBDados before writing.
    ''' </summary>
    Public Function Novo() As TarefaBO
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Obrigatório settar dados de conexões apois abrir conexão
            Return New TarefaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Int32 _incluir produces. The insert runs on the plain connection, with no
    ''' TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef Tarefa As TarefaBO) As Int32
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Obrigatório settar dados de conexões apois abrir conexão
            Tarefa.DefinirBDados(BDados)

            ' executar  rotina de banco de dados
            Return Tarefa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' A single update on the plain connection, with no TransactionScope. The connection is closed
    ''' afterwards, even if _alterar throws.
    ''' </summary>
    Public Sub Alterar(ByRef Tarefa As TarefaBO)
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Obrigatório settar dados de conexões apois abrir conexão
            Tarefa.DefinirBDados(BDados)

            ' executar  rotina de banco de dados
            Tarefa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in list order, whatever its FoiAtualizado flag. If any _excluir throws,
    ''' Complete is skipped and the deletes already done are rolled back with the scope.
    ''' </summary>
    Public Sub Excluir(ByRef TarefaBO As List(Of TarefaBO), Optional IcSincronizando As Boolean = False)
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'fecha conexão para abrir conexão transacional
            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Tarefa As TarefaBO In TarefaBO
                    ' Each item is rebound to the transactional connection before its delete.
                    Tarefa.DefinirBDados(BDados)
                    Tarefa._excluir()
                Next

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one item in its own new transaction. The item is first rebound to this instance's
    ''' connection.
    ''' </summary>
    Public Sub Excluir(ByRef TarefaBO As TarefaBO, Optional IcSincronizando As Boolean = False)
        Try
            'Obrigatório abrir conexão antes de setar os dados de conexões
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'fecha conexão para abrir conexão transacional
            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()


                TarefaBO.DefinirBDados(BDados)

                TarefaBO._excluir()


                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires BDados to be open, because it loads the current user and then that user's group
    ''' through Contexto. Every name handled by the Select returns True, so "Imprimir" also passes.
    ''' Any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False

        'Obtendo o usuário corrente da aplicação
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        ' Uses the group id from the user just loaded, so the user lookup must succeed first.
        Dim grupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, usuarioBO.IdGrupoUsuario)

        'Obtendo a permissão do grupo de usuário por módulo
        Select Case dsMetodo
            ' The callers in this class pass only "Consultar", "Incluir", "Alterar" and "Excluir".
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
                ' An unknown name such as "Listar" raises an error naming the method and pointing
                ' the user to technical support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))
        End Select


        Return acessoPermitido
    End Function
End Class
