' Sits between callers and the task data layer for the TarefaBD table. Each public operation opens
' this instance's own BancoDeDados, runs the permission gate, hands the SQL work to an
' ITarefaBDDAL or to the TarefaBDBO itself, and closes the connection in Finally. Reads turn each
' DbDataReader row into a TarefaBDBO or TarefaBDVO, replacing DBNull with zero, an empty string,
' Nothing or False. Salvar, Excluir and IncluirTarefaEmLote run inside a new TransactionScope, and
' the first two reopen the connection only after the permission check has closed it. The Friend
' _consultar and _obter variants leave the connection alone, so code that already holds it open
' can reuse them.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TarefaBDBP

    ''' <summary>
    ''' Created once per instance, so every method of one TarefaBDBP shares this connection holder
    ''' and opens and closes it around its own work. The business objects built by reads and by Novo
    ''' keep a reference to this same object, through their constructor or DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' Identity that _acessoPermitido uses to load the user and group on every call. It is set only
    ''' in the constructor.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' The UsuarioVO is only stored here. Because _acessoPermitido reads it on each call, a user
    ''' that cannot be loaded surfaces at the first operation, not at construction.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property UsuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Lists the task rows that match the filters. The defaults (0, Nothing, -1) are passed
    ''' unchanged to the DAL, which decides how each one filters. When no row matches, the result is
    ''' an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional IdTarefaBD As Integer = 0,
                              Optional DtConclusao As Date = Nothing,
                              Optional IcConcluido As Integer = -1,
                              Optional IdBD As Integer = 0,
                              Optional IdCliente As Integer = 0) As List(Of TarefaBDBO)
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL
        Dim _reader As DbDataReader = Nothing
        Dim _tarefaBD As TarefaBDBO = Nothing
        Dim _tarefaBDBO As New List(Of TarefaBDBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes this same
            ' BancoDeDados to the Contexto lookups.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _tarefaBDDAL._consultar(Me.BDados, IdTarefaBD, DtConclusao, IcConcluido, IdBD, IdCliente)

            ' Each row becomes a new TarefaBDBO bound to this BancoDeDados, with DBNull mapped to
            ' a neutral value. For example, a row with NULL IcConcluido and NULL DtConclusao
            ' yields IcConcluido = False and DtConclusao = Nothing.
            While _reader.Read
                _tarefaBD = New TarefaBDBO(Me.BDados)
                With _tarefaBD
                    If Not _reader.Item("IdTarefaBD") Is DBNull.Value Then .IdTarefaBD = _reader.Item("IdTarefaBD") Else .IdTarefaBD = 0
                    If Not _reader.Item("DsTarefaBD") Is DBNull.Value Then .DsTarefaBD = _reader.Item("DsTarefaBD") Else .DsTarefaBD = String.Empty
                    If Not _reader.Item("DsTituloTarefaBD") Is DBNull.Value Then .DsTituloTarefaBD = _reader.Item("DsTituloTarefaBD") Else .DsTituloTarefaBD = String.Empty
                    If Not _reader.Item("DtConclusao") Is DBNull.Value Then .DtConclusao = _reader.Item("DtConclusao") Else .DtConclusao = Nothing
                    If Not _reader.Item("IcConcluido") Is DBNull.Value Then .IcConcluido = _reader.Item("IcConcluido") Else .IcConcluido = False
                    If Not _reader.Item("IdBD") Is DBNull.Value Then .IdBD = _reader.Item("IdBD") Else .IdBD = 0
                    If Not _reader.Item("NmApelido") Is DBNull.Value Then .NmApelido = _reader.Item("NmApelido") Else .NmApelido = String.Empty
                    If Not _reader.Item("NoTipoTarefa") Is DBNull.Value Then .NoTipoTarefa = _reader.Item("NoTipoTarefa") Else .NoTipoTarefa = 0
                    ' The column is spelled No_CheckSum with an underscore, while the property is
                    ' NoCheckSum.
                    If Not _reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = _reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                _tarefaBDBO.Add(_tarefaBD)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after success and after failure alike, so the connection does not stay open
            ' once this call returns or throws.
            Me.BDados.FecharConexao()
            If Not _reader Is Nothing Then _reader.Close()
        End Try
        Return _tarefaBDBO
    End Function

    ''' <summary>
    ''' Fetches one task by key, and a key of zero is rejected before any connection is opened. Only
    ''' the first row the reader returns is mapped. When there is none, the result is Nothing, so
    ''' callers must check for it.
    ''' </summary>
    Public Function Obter(ByRef IdTarefaBD As Integer) As TarefaBDBO
        If IdTarefaBD = 0 Then
            Throw New Exception("Erro na consulta da TarefaBD, não foi informado o código para pesquisa")
        End If
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL
        Dim _reader As DbDataReader = Nothing

        Dim _TarefaBD As TarefaBDBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _tarefaBDDAL._obter(Me.BDados, IdTarefaBD)

            If _reader.Read Then
                _TarefaBD = New TarefaBDBO(Me.BDados)
                With _TarefaBD
                    If Not _reader.Item("IdTarefaBD") Is DBNull.Value Then .IdTarefaBD = _reader.Item("IdTarefaBD") Else .IdTarefaBD = 0
                    If Not _reader.Item("DsTarefaBD") Is DBNull.Value Then .DsTarefaBD = _reader.Item("DsTarefaBD") Else .DsTarefaBD = String.Empty
                    If Not _reader.Item("DsTituloTarefaBD") Is DBNull.Value Then .DsTituloTarefaBD = _reader.Item("DsTituloTarefaBD") Else .DsTituloTarefaBD = String.Empty
                    If Not _reader.Item("DtConclusao") Is DBNull.Value Then .DtConclusao = _reader.Item("DtConclusao") Else .DtConclusao = Nothing
                    If Not _reader.Item("IcConcluido") Is DBNull.Value Then .IcConcluido = _reader.Item("IcConcluido") Else .IcConcluido = False
                    If Not _reader.Item("IdBD") Is DBNull.Value Then .IdBD = _reader.Item("IdBD") Else .IdBD = 0
                    If Not _reader.Item("NmApelido") Is DBNull.Value Then .NmApelido = _reader.Item("NmApelido") Else .NmApelido = String.Empty
                    If Not _reader.Item("NoTipoTarefa") Is DBNull.Value Then .NoTipoTarefa = _reader.Item("NoTipoTarefa") Else .NoTipoTarefa = 0
                    If Not _reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = _reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not _reader Is Nothing Then _reader.Close()
        End Try
        Return _TarefaBD
    End Function

    '*****************************************************************************************
    '** Tabela: TarefaBD
    '*****************************************************************************************
    Friend Function _consultar(Optional IdTarefaBD As Integer = 0,
                               Optional DtConclusao As Date = Nothing,
                               Optional IcConcluido As Integer = -1,
                               Optional IdBD As Integer = 0,
                               Optional IdCliente As Integer = 0) As List(Of TarefaBDBO)

        ' Same mapping as the public Consultar, but it neither opens nor closes the connection.
        ' The caller must already hold BDados open, for example inside its own TransactionScope,
        ' and stays responsible for closing it.
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL
        Dim _reader As DbDataReader = Nothing
        Dim _tarefaBD As TarefaBDBO = Nothing
        Dim _tarefaBDBO As New List(Of TarefaBDBO)
        Try
            ' The permission gate also relies on the connection the caller already opened, since
            ' it reads through BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _tarefaBDDAL._consultar(Me.BDados, IdTarefaBD, DtConclusao, IcConcluido, IdBD, IdCliente)

            While _reader.Read
                _tarefaBD = New TarefaBDBO(Me.BDados)
                With _tarefaBD
                    If Not _reader.Item("IdTarefaBD") Is DBNull.Value Then .IdTarefaBD = _reader.Item("IdTarefaBD") Else .IdTarefaBD = 0
                    If Not _reader.Item("DsTarefaBD") Is DBNull.Value Then .DsTarefaBD = _reader.Item("DsTarefaBD") Else .DsTarefaBD = String.Empty
                    If Not _reader.Item("DsTituloTarefaBD") Is DBNull.Value Then .DsTituloTarefaBD = _reader.Item("DsTituloTarefaBD") Else .DsTituloTarefaBD = String.Empty
                    If Not _reader.Item("DtConclusao") Is DBNull.Value Then .DtConclusao = _reader.Item("DtConclusao") Else .DtConclusao = Nothing
                    If Not _reader.Item("IcConcluido") Is DBNull.Value Then .IcConcluido = _reader.Item("IcConcluido") Else .IcConcluido = False
                    If Not _reader.Item("IdBD") Is DBNull.Value Then .IdBD = _reader.Item("IdBD") Else .IdBD = 0
                    If Not _reader.Item("NmApelido") Is DBNull.Value Then .NmApelido = _reader.Item("NmApelido") Else .NmApelido = String.Empty
                    If Not _reader.Item("NoTipoTarefa") Is DBNull.Value Then .NoTipoTarefa = _reader.Item("NoTipoTarefa") Else .NoTipoTarefa = 0
                    If Not _reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = _reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                _tarefaBDBO.Add(_tarefaBD)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then _reader.Close()
        End Try
        Return _tarefaBDBO
    End Function

    '*****************************************************************************************
    '** Tabela: TarefaBD
    '*****************************************************************************************
    Friend Function _obter(ByRef IdTarefaBD As Integer) As TarefaBDBO
        ' Counterpart of Obter with the same zero check and first-row mapping, and without
        ' touching the connection state. It returns Nothing when no row matches.
        If IdTarefaBD = 0 Then
            Throw New Exception("Erro na consulta da TarefaBD, não foi informado o código para pesquisa")
        End If
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL
        Dim _reader As DbDataReader = Nothing

        Dim _TarefaBD As TarefaBDBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _reader = _tarefaBDDAL._obter(Me.BDados, IdTarefaBD)
            If _reader.Read Then
                _TarefaBD = New TarefaBDBO(Me.BDados)
                With _TarefaBD
                    If Not _reader.Item("IdTarefaBD") Is DBNull.Value Then .IdTarefaBD = _reader.Item("IdTarefaBD") Else .IdTarefaBD = 0
                    If Not _reader.Item("DsTarefaBD") Is DBNull.Value Then .DsTarefaBD = _reader.Item("DsTarefaBD") Else .DsTarefaBD = String.Empty
                    If Not _reader.Item("DsTituloTarefaBD") Is DBNull.Value Then .DsTituloTarefaBD = _reader.Item("DsTituloTarefaBD") Else .DsTituloTarefaBD = String.Empty
                    If Not _reader.Item("DtConclusao") Is DBNull.Value Then .DtConclusao = _reader.Item("DtConclusao") Else .DtConclusao = Nothing
                    If Not _reader.Item("IcConcluido") Is DBNull.Value Then .IcConcluido = _reader.Item("IcConcluido") Else .IcConcluido = False
                    If Not _reader.Item("IdBD") Is DBNull.Value Then .IdBD = _reader.Item("IdBD") Else .IdBD = 0
                    If Not _reader.Item("NmApelido") Is DBNull.Value Then .NmApelido = _reader.Item("NmApelido") Else .NmApelido = String.Empty
                    If Not _reader.Item("NoTipoTarefa") Is DBNull.Value Then .NoTipoTarefa = _reader.Item("NoTipoTarefa") Else .NoTipoTarefa = 0
                    If Not _reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = _reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left in whatever state the caller
            ' opened it.
            If Not _reader Is Nothing Then _reader.Close()
        End Try
        Return _TarefaBD
    End Function

    ''' <summary>
    ''' Saves a batch in one new transaction, writing only the items whose FoiAtualizado is True.
    ''' For example, with three items of which only the second was modified, only the second runs
    ''' _salvar; a list with no changes commits an empty transaction.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef TarefaBDBO As List(Of TarefaBDBO))
        Try
            ' The connection is opened just long enough for the permission check, then closed
            ' before the scope starts.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'não pode ficar com conexão aberta pois em outra classe pode estar usando o mesmo banco me dados
            Me.BDados.FecharConexao()
            'Se conseguir salvar até o fim ou seja não sair no catch vai faze o commit.  Se sair vai fazer rollback
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so the connection is opened while the new ambient
                ' transaction is active. RequiresNew keeps this work apart from any transaction
                ' the caller already has, so a rollback by the caller does not undo it.
                Me.BDados.AbrirConexao()
                For Each _tarefaBD As TarefaBDBO In TarefaBDBO
                    If _tarefaBD.FoiAtualizado Then
                        ' Rebinds each item to this instance's BancoDeDados before saving, because
                        ' an item may have been read earlier through a different TarefaBDBP.
                        _tarefaBD.DefinirBDados(Me.BDados)
                        _tarefaBD._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. If any item throws, this line
                ' is skipped and disposing the scope undoes the earlier items of the batch as
                ' well.
                escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            ' Closes the connection that was reopened inside the scope. It also runs when the
            ' permission check itself threw.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object variant: the item is saved inside its own RequiresNew scope, without the
    ''' FoiAtualizado check the list overload applies.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef TarefaBDBO As TarefaBDBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'não pode ficar com conexão aberta pois em outra classe pode estar usando o mesmo banco me dados
            Me.BDados.FecharConexao()
            'Se conseguir salvar até o fim ou seja não sair no catch vai faze o commit.  Se sair vai fazer rollback
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TarefaBDBO.DefinirBDados(Me.BDados)
                TarefaBDBO._salvar()
                escopo.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an unsaved TarefaBDBO bound to BDados after an Alterar permission check. The
    ''' connection is closed in Finally even though the returned object keeps the BancoDeDados
    ''' reference, so persisting it goes through methods such as Incluir or Salvar, which reopen the
    ''' connection.
    ''' </summary>
    Public Function Novo() As TarefaBDBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TarefaBDBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one task under the Incluir permission and returns whatever Integer _incluir
    ''' produces. Unlike Salvar and Excluir it opens no TransactionScope, so any grouping of
    ''' statements rests on _incluir.
    ''' </summary>
    Public Function Incluir(ByRef TarefaBD As TarefaBDBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TarefaBD.DefinirBDados(Me.BDados)
            Return TarefaBD._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one task under the Alterar permission, on the connection opened here and without a
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef TarefaBD As TarefaBDBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TarefaBD.DefinirBDados(Me.BDados)
            TarefaBD._alterar()
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclusão física do modelo</summary>
    Public Overloads Sub Excluir(ByRef TarefaBDBO As List(Of TarefaBDBO), Optional IcSincronizando As Boolean = False)
        ' Deletes every item in the list in one new transaction. If the third of five deletions
        ' throws, Complete is skipped and the first two are rolled back as well. Unlike the list
        ' Salvar, no FoiAtualizado filter applies.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using _escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _tarefaBD As TarefaBDBO In TarefaBDBO
                    _tarefaBD.DefinirBDados(Me.BDados)
                    _tarefaBD._excluir()
                Next

                _escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclusão física do modelo</summary>
    Public Overloads Sub Excluir(ByRef TarefaBDBO As TarefaBDBO, Optional IcSincronizando As Boolean = False)
        ' Same flow as the list overload for a single item: permission check, close, new scope,
        ' reopen, delete, then Complete.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using _escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                TarefaBDBO.DefinirBDados(Me.BDados)
                TarefaBDBO._excluir()

                _escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user for _usuarioVO and that user's group through Contexto on each call, then maps
    ''' the method name to a decision. The five names Consultar, Incluir, Alterar, Excluir and
    ''' Imprimir return True. Any other name, such as "Consulta", throws ErroGenericoException
    ''' naming the module, and an exception from the lookups reaches the caller before the Select
    ''' runs.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _autorizado As Boolean = False

        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados, Me._usuarioVO)
        Dim _grupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, _usuarioBO.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar"
                _autorizado = True 'Modifiquei para não validar
            Case "Incluir"
                _autorizado = True 'Modifiquei para não validar
            Case "Alterar"
                _autorizado = True 'Modifiquei para não validar
            Case "Excluir"
                _autorizado = True 'Modifiquei para não validar
            Case "Imprimir"
                _autorizado = True 'Modifiquei para não validar
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico" }")

        End Select
        Return _autorizado
    End Function

    ''' <summary>
    ''' Lighter overload that returns TarefaBDVO objects for one IdBD and completion flag. It skips
    ''' _acessoPermitido and does not map NmApelido or No_CheckSum. A call with two Integer
    ''' arguments binds here rather than to the filtered Consultar, because Integer has no
    ''' conversion to Date.
    ''' </summary>
    Public Function Consultar(ByVal IdBD As Integer, ByVal IcConcluido As Integer) As List(Of Comum.TarefaBDVO)
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL()
        Dim _reader As DbDataReader = Nothing

        Dim _TarefaVO As TarefaBDVO = Nothing
        Dim _listaTarefaVO As New List(Of Comum.TarefaBDVO)

        Try
            Me.BDados.AbrirConexao()
            ' The empty arguments take the DAL's optional defaults for IdTarefaBD and DtConclusao,
            ' and IdCliente is left out at the end so it defaults too.
            _reader = _tarefaBDDAL._consultar(Me.BDados, , , IcConcluido, IdBD)
            While _reader.Read
                _TarefaVO = New Comum.TarefaBDVO
                With _TarefaVO
                    If Not _reader.Item("IdTarefaBD") Is DBNull.Value Then .IdTarefaBD = _reader.Item("IdTarefaBD") Else .IdTarefaBD = 0
                    If Not _reader.Item("DsTarefaBD") Is DBNull.Value Then .DsTarefaBD = _reader.Item("DsTarefaBD") Else .DsTarefaBD = String.Empty
                    If Not _reader.Item("DsTituloTarefaBD") Is DBNull.Value Then .DsTituloTarefaBD = _reader.Item("DsTituloTarefaBD") Else .DsTituloTarefaBD = String.Empty
                    If Not _reader.Item("DtConclusao") Is DBNull.Value Then .DtConclusao = _reader.Item("DtConclusao") Else .DtConclusao = Nothing
                    If Not _reader.Item("IcConcluido") Is DBNull.Value Then .IcConcluido = _reader.Item("IcConcluido") Else .IcConcluido = False
                    If Not _reader.Item("IdBD") Is DBNull.Value Then .IdBD = _reader.Item("IdBD") Else .IdBD = 0
                    If Not _reader.Item("NoTipoTarefa") Is DBNull.Value Then .NoTipoTarefa = _reader.Item("NoTipoTarefa") Else .NoTipoTarefa = 0
                End With
                _listaTarefaVO.Add(_TarefaVO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not _reader Is Nothing Then _reader.Close()
        End Try
        Return _listaTarefaVO
    End Function

    Public Event AndamentoTarefaBD(ByVal DsAndamento As String)

    ''' <summary>
    ''' Marks the tasks of the given IdBD as completed with a single DAL call. There is no
    ''' permission check or TransactionScope here.
    ''' </summary>
    Public Sub AtualizaTarefaBDComoConcluido(ByVal IdBD As Integer)
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL()
        Try
            Me.BDados.AbrirConexao()
            _tarefaBDDAL._atualizaTarefaBDComoConcluido(Me.BDados, IdBD)
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Applies a batch change for an interface inside a new transaction, choosing the DAL routine
    ''' by NoTipoTarefa. A value of 1 calls the offline routine with QtMinutoOffLine; 2 calls the
    ''' online routine and ignores QtMinutoOffLine; any other value throws. For example,
    ''' NoTipoTarefa = 3 raises "Tipo tarefa invalida NoTipoTarefa : 3" inside the scope, so nothing
    ''' is committed.
    ''' </summary>
    Public Sub IncluirTarefaEmLote(ByVal NoInterface As Integer, NoTipoTarefa As Integer, QtMinutoOffLine As Integer)
        Dim _tarefaBDDAL As ITarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL()
        Try
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Here the scope is created before the connection is opened, since there is no
                ' separate permission step whose connection would need closing first.
                Me.BDados.AbrirConexao()
                If NoTipoTarefa = 1 Then
                    _tarefaBDDAL._colocarClienteParaEmitirNFCeOffLine(Me.BDados, NoInterface, QtMinutoOffLine)
                ElseIf NoTipoTarefa = 2 Then
                    _tarefaBDDAL._colocarClienteParaEmitirNFCeOnLine(Me.BDados, NoInterface)
                Else
                    Throw New Exception("Tipo tarefa invalida NoTipoTarefa : " + NoTipoTarefa.ToString())
                End If
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

End Class
