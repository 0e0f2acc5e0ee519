' Business-process layer for portal-client account records (ContaPortalClienteBO) over one
' BancoDeDados taken from FabricaDeDados, run on behalf of a given UsuarioVO. Each public method
' opens the connection, passes an access check, calls the DAL or the record's own
' _incluir/_alterar/_salvar/_excluir, and closes the connection in Finally. Batch saves and
' deletes reopen the connection inside a fresh TransactionScope so that their writes commit or
' roll back together. The Friend _consultar/_obter variants skip the open/close and expect the
' caller to hold the connection open. SalvarContaPortalClientePeloGerencial chains Consultar, Novo
' and an insert or update into an upsert keyed by client, connection and user.
Imports System.Transactions

Public Class ContaPortalClienteBP
  ''' <summary>
  ''' Shared by every method and handed to each BO through its constructor or DefinirBDados, so all
  ''' records work over this one connection.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Passed to Contexto._obterUsuario in _acessoPermitido each time an access check runs.
  ''' </summary>
  Dim _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
#Region " Propriedades de Instância "

  ''' <summary>
  ''' Read-only; the instance is fixed in the constructor and never replaced.
  ''' </summary>
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property

  Public ReadOnly Property UsuarioVO() As BriviLio.Valor.Comum.UsuarioVO
    Get
      Return Me._usuarioVO
    End Get
  End Property

#End Region

#Region " Construtores "

  ''' <summary>
  ''' Takes the database from FabricaDeDados rather than from the caller, so only the user identity
  ''' varies between instances.
  ''' </summary>
  Public Sub New(ByVal UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

    Me._BDados = FabricaDeDados.BancoDeDadosBriviLio
    Me._usuarioVO = UsuarioVO

  End Sub

#End Region

#Region " Métodos de Instância "

  ' DataReader
  Public Event AndamentoContaPortalCliente(ByVal DsAndamento As String)
  ''' <summary>
  ''' Filters default to 0 or the empty string and go unchanged to the DAL. The result is never
  ''' Nothing: no matching rows gives an empty list. Each BO is built over Me.BDados, so it can be
  ''' saved later through this class.
  ''' </summary>
  Public Function Consultar(Optional ByVal IdContaPortalCliente As Integer = 0,Optional ByVal CdClienteNoPosto As Integer = 0,Optional ByVal DsContaPortalCliente As String = "",Optional ByVal IdConexao As Integer = 0,Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Collections.Generic.List(Of ContaPortalClienteBO)
    Dim DAL As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL
    Dim DbDataReader As System.Data.Common.DbDataReader = Nothing
    Dim lista As New System.Collections.Generic.List(Of ContaPortalClienteBO)
    Try
      Me.BDados.AbrirConexao()
      ' The check runs after the connection opens because _acessoPermitido reads the user and
      ' group through Me.BDados.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDataReader = DAL._consultar(Me.BDados,IdContaPortalCliente,CdClienteNoPosto,DsContaPortalCliente,IdConexao,CdPessoaUsuaria)
      While DbDataReader.Read
        Dim ContaPortalClienteBO As New ContaPortalClienteBO(Me.BDados)
        With ContaPortalClienteBO
          ' Each NULL column becomes a neutral value (0, or String.Empty for the description), so
          ' callers never see DBNull. A row with NULL CdClienteNoPosto therefore reads as client
          ' 0.
          If DbDataReader("IdContaPortalCliente") IsNot DBNull.Value Then
            .IdContaPortalCliente = DbDataReader("IdContaPortalCliente")
          Else
             .IdContaPortalCliente = 0
          End If
          If DbDataReader("CdClienteNoPosto") IsNot DBNull.Value Then
            .CdClienteNoPosto = DbDataReader("CdClienteNoPosto")
          Else
             .CdClienteNoPosto = 0
          End If
          If DbDataReader("DsContaPortalCliente") IsNot DBNull.Value Then
            .DsContaPortalCliente = DbDataReader("DsContaPortalCliente")
          Else
             .DsContaPortalCliente = String.Empty
          End If
          If DbDataReader("IdConexao") IsNot DBNull.Value Then
            .IdConexao = DbDataReader("IdConexao")
          Else
             .IdConexao = 0
          End If
          If DbDataReader("CdPessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = DbDataReader("CdPessoaUsuaria")
          Else
             .CdPessoaUsuaria = 0
          End If
          If DbDataReader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDataReader("No_CheckSum")
          Else
             .NoCheckSum = 0
          End If
        End With
        lista.Add(ContaPortalClienteBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
		' The Finally runs on success and on error, so the connection is closed even when the
		' permission check or a column read throws.
		Me.BDados.FecharConexao()
		If DbDataReader IsNot Nothing Then
			DbDataReader.Close()
		End If
    End Try
    Return lista
  End Function
  ''' <summary>
  ''' Unlike Consultar, this returns Nothing when no row matches. Only the first row read is used.
  ''' An id of 0 is rejected before any connection is opened.
  ''' </summary>
  Public Function Obter(ByRef IdContaPortalCliente As Integer) As ContaPortalClienteBO
    If IdContaPortalCliente = 0 Then
      Throw New System.Exception("Erro na consulta da ContaPortalCliente, não foi informado o código para pesquisa")
    End If
    Dim DAL As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL
    Dim DbDataReader As System.Data.Common.DbDataReader = Nothing
    Dim ContaPortalClienteBO As ContaPortalClienteBO = Nothing

    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDataReader = DAL._obter(Me.BDados,IdContaPortalCliente)
      ' Read is called once, so if the DAL returned several rows for this id, every row after the
      ' first is ignored.
      If DbDataReader.Read Then
        ContaPortalClienteBO = New ContaPortalClienteBO(Me.BDados)
        With ContaPortalClienteBO
          If DbDataReader("IdContaPortalCliente") IsNot DBNull.Value Then
            .IdContaPortalCliente = DbDataReader("IdContaPortalCliente")
          Else
             .IdContaPortalCliente = 0
          End If
          If DbDataReader("CdClienteNoPosto") IsNot DBNull.Value Then
            .CdClienteNoPosto = DbDataReader("CdClienteNoPosto")
          Else
             .CdClienteNoPosto = 0
          End If
          If DbDataReader("DsContaPortalCliente") IsNot DBNull.Value Then
            .DsContaPortalCliente = DbDataReader("DsContaPortalCliente")
          Else
             .DsContaPortalCliente = String.Empty
          End If
          If DbDataReader("IdConexao") IsNot DBNull.Value Then
            .IdConexao = DbDataReader("IdConexao")
          Else
             .IdConexao = 0
          End If
          If DbDataReader("CdPessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = DbDataReader("CdPessoaUsuaria")
          Else
             .CdPessoaUsuaria = 0
          End If
          If DbDataReader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDataReader("No_CheckSum")
          Else
             .NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
      If DbDataReader IsNot Nothing Then
        DbDataReader.Close()
      End If
    End Try
    Return ContaPortalClienteBO
  End Function
  ' DataReader
  Friend Function _consultar(Optional ByVal IdContaPortalCliente As Integer = 0,Optional ByVal CdClienteNoPosto As Integer = 0,Optional ByVal DsContaPortalCliente As String = "",Optional ByVal IdConexao As Integer = 0,Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Collections.Generic.List(Of ContaPortalClienteBO)
    Dim DAL As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL
    Dim DbDataReader As System.Data.Common.DbDataReader = Nothing
    Dim lista As New System.Collections.Generic.List(Of ContaPortalClienteBO)
    Try
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDataReader = DAL._consultar(Me.BDados,IdContaPortalCliente,CdClienteNoPosto,DsContaPortalCliente,IdConexao,CdPessoaUsuaria)
      While DbDataReader.Read
        Dim ContaPortalClienteBO As New ContaPortalClienteBO(Me.BDados)
        With ContaPortalClienteBO
          If DbDataReader("IdContaPortalCliente") IsNot DBNull.Value Then
            .IdContaPortalCliente = DbDataReader("IdContaPortalCliente")
          Else
             .IdContaPortalCliente = 0
          End If
          If DbDataReader("CdClienteNoPosto") IsNot DBNull.Value Then
            .CdClienteNoPosto = DbDataReader("CdClienteNoPosto")
          Else
             .CdClienteNoPosto = 0
          End If
          If DbDataReader("DsContaPortalCliente") IsNot DBNull.Value Then
            .DsContaPortalCliente = DbDataReader("DsContaPortalCliente")
          Else
             .DsContaPortalCliente = String.Empty
          End If
          If DbDataReader("IdConexao") IsNot DBNull.Value Then
            .IdConexao = DbDataReader("IdConexao")
          Else
             .IdConexao = 0
          End If
          If DbDataReader("CdPessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = DbDataReader("CdPessoaUsuaria")
          Else
             .CdPessoaUsuaria = 0
          End If
          If DbDataReader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDataReader("No_CheckSum")
          Else
             .NoCheckSum = 0
          End If
        End With
        lista.Add(ContaPortalClienteBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
    If DbDataReader IsNot Nothing Then
      DbDataReader.Close()
    End If
    End Try
    Return lista
  End Function
  ''' <summary>
  ''' Connection-free counterpart of Obter: the caller owns the open connection, and a missing row
  ''' returns Nothing.
  ''' </summary>
  Friend Function _obter(ByRef IdContaPortalCliente As Integer) As ContaPortalClienteBO
    If IdContaPortalCliente = 0 Then
      Throw New System.Exception("Erro na consulta da ContaPortalCliente, não foi informado o código para pesquisa")
    End If
    Dim DAL As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL
    Dim DbDataReader As System.Data.Common.DbDataReader = Nothing
    Dim ContaPortalClienteBO As ContaPortalClienteBO = Nothing

    Try
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDataReader = DAL._obter(Me.BDados,IdContaPortalCliente)
      If DbDataReader.Read Then
        ContaPortalClienteBO = New ContaPortalClienteBO(Me.BDados)
        With ContaPortalClienteBO
          If DbDataReader("IdContaPortalCliente") IsNot DBNull.Value Then
            .IdContaPortalCliente = DbDataReader("IdContaPortalCliente")
          Else
             .IdContaPortalCliente = 0
          End If
          If DbDataReader("CdClienteNoPosto") IsNot DBNull.Value Then
            .CdClienteNoPosto = DbDataReader("CdClienteNoPosto")
          Else
             .CdClienteNoPosto = 0
          End If
          If DbDataReader("DsContaPortalCliente") IsNot DBNull.Value Then
            .DsContaPortalCliente = DbDataReader("DsContaPortalCliente")
          Else
             .DsContaPortalCliente = String.Empty
          End If
          If DbDataReader("IdConexao") IsNot DBNull.Value Then
            .IdConexao = DbDataReader("IdConexao")
          Else
             .IdConexao = 0
          End If
          If DbDataReader("CdPessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = DbDataReader("CdPessoaUsuaria")
          Else
             .CdPessoaUsuaria = 0
          End If
          If DbDataReader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDataReader("No_CheckSum")
          Else
             .NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
    If DbDataReader IsNot Nothing Then
      DbDataReader.Close()
    End If
    End Try
    Return ContaPortalClienteBO
  End Function
  ''' <summary>
  ''' Only records whose FoiAtualizado is set are written. All writes in one call share one
  ''' transaction, so if any _salvar throws, Complete is never reached and every save in the batch
  ''' rolls back.
  ''' </summary>
  Public Sub Salvar(ByRef ContaPortalClienteBO As System.Collections.Generic.List(Of ContaPortalClienteBO))
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection used for the access check is closed first, then reopened inside the scope,
      ' so that the writes run on a connection opened under the new transaction.
      Me.BDados.FecharConexao()
      ' RequiresNew gives this batch its own transaction even when the caller already has an
      ' ambient one, so it commits independently of the caller.
      Using scope As New TransactionScope(TransactionScopeOption.requiresNew)
        Me.BDados.AbrirConexao()
        For Each _ContaPortalClienteBO In ContaPortalClienteBO
          If _ContaPortalClienteBO.FoiAtualizado Then
            With _ContaPortalClienteBO
              ' Rebinds each record to this class's database before saving, whichever instance
              ' created it.
              .DefinirBDados(Me.BDados)
              ._salvar()
            End With
          End If
        Next
        scope.complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Single-record save. Unlike the list overload it does not check FoiAtualizado: _salvar is
  ''' always called.
  ''' </summary>
  Public Sub Salvar(ByRef ContaPortalClienteBO As ContaPortalClienteBO)
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      Me.BDados.FecharConexao()
      Using scope As New TransactionScope(TransactionScopeOption.requiresNew)
        Me.BDados.AbrirConexao()
        With ContaPortalClienteBO
          .DefinirBDados(Me.BDados)
          ._salvar()
        End With
        scope.complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Guarded by the "Alterar" permission, not "Incluir". The returned record is bound to Me.BDados,
  ''' but the connection is closed again on return, so it must be saved through a method that
  ''' reopens it.
  ''' </summary>
  Public Function Novo() As ContaPortalClienteBO
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      Return New ContaPortalClienteBO(Me.BDados)
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function
  ''' <summary>
  ''' Returns whatever _incluir returns. No TransactionScope is opened here, so the insert runs as a
  ''' single operation on the plain connection.
  ''' </summary>
  Public Function Incluir(ByRef ContaPortalCliente As ContaPortalClienteBO) As Integer
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      With ContaPortalCliente
        .DefinirBDados(Me.BDados)
        ' The Return inside Try still lets Finally close the connection before the value reaches
        ' the caller.
        Return ContaPortalCliente._incluir()
      End With

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function
  ''' <summary>
  ''' Single update without a TransactionScope; any failure in _alterar propagates after the
  ''' connection is closed.
  ''' </summary>
  Public Sub Alterar(ByRef ContaPortalCliente As ContaPortalClienteBO)
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      With ContaPortalCliente
        .DefinirBDados(Me.BDados)
        ContaPortalCliente._alterar()
      End With
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Every record in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew
  ''' transaction. One failed _excluir rolls back all of them.
  ''' </summary>
  Public Sub Excluir(ByRef ContaPortalClienteBO As System.Collections.Generic.List(Of ContaPortalClienteBO), Optional ByVal IcSincronizando As Boolean = False)
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()
      Using scope As New TransactionScope(TransactionScopeOption.requiresNew)
        Me.BDados.AbrirConexao()
        For Each _ContaPortalClienteBO In ContaPortalClienteBO
          With _ContaPortalClienteBO
            .DefinirBDados(Me.BDados)
            _ContaPortalClienteBO._excluir()
          End With
        Next
        scope.complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Single-record delete, still wrapped in its own RequiresNew transaction, with the same
  ''' close-then-reopen sequence as the batch overload.
  ''' </summary>
  Public Sub Excluir(ByRef ContaPortalClienteBO As ContaPortalClienteBO, Optional ByVal IcSincronizando As Boolean = False)
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()
      Using scope As New TransactionScope(TransactionScopeOption.requiresNew)
        Me.BDados.AbrirConexao()
        With ContaPortalClienteBO
          .DefinirBDados(Me.BDados)
          ContaPortalClienteBO._excluir()
        End With
        scope.complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
  ' Verificação de Acesso
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim ret As Boolean = False
    ' Loads the user and then that user's group through Me.BDados, so the connection must already
    ' be open when this is called.
    Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados,Me._usuarioVO)
    Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados,UsuarioBO.IdGrupoUsuario)
    Select Case dsMetodo
      Case "Consultar"
        ret = True
      Case "Incluir"
        ret = True
      Case "Alterar"
        ret = True
      Case "Excluir"
        ret = True
      Case "Imprimir"
        ret = True
      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return ret

  End Function
#End Region

  ''' <summary>
  ''' Upsert keyed by client code, connection id and user. No match inserts a new record with the
  ''' nickname as its description. Exactly one match updates only its description. Two or more
  ''' matches throw. For example, with CdCliente 15 and IdConexao 2, finding two rows raises the
  ''' "mais de cadastro" error and nothing is written.
  ''' </summary>
  Public Sub SalvarContaPortalClientePeloGerencial(CdPessoaUsuaria as integer,CdCliente As integer,IdConexao As integer,NmApelidoPortalCliente As String)
    Try

      Dim listaContaPortalCliente As List(Of ContaPortalClienteBO)
      ' Consultar opens and closes the connection itself, and Novo does the same, which is why the
      ' connection has to be opened again before the insert or update.
      listaContaPortalCliente = Me.Consultar(0,CdCliente,"",IdConexao,CdPessoaUsuaria)

      ' A blank record is created up front even when a match exists; in that case it is replaced
      ' by the existing record and discarded.
      Dim ContaPortalCliente As ContaPortalClienteBO = Me.Novo()
      Me.BDados.AbrirConexao()
      If listaContaPortalCliente.Count = 0 Then
        With ContaPortalCliente
          .DsContaPortalCliente = NmApelidoPortalCliente
          .CdClienteNoPosto = CdCliente
          .IdConexao = IdConexao
          .CdPessoaUsuaria = CdPessoaUsuaria
          ' The insert and the updates run on the reopened connection without a TransactionScope.
          ._incluir()
        End With
      Else
        If listaContaPortalCliente.Count = 1 Then
          ' The record from Consultar was built over Me.BDados, so _alterar can use the connection
          ' reopened above without calling DefinirBDados.
          ContaPortalCliente = listaContaPortalCliente.Item(0)
          With ContaPortalCliente
            .DsContaPortalCliente = NmApelidoPortalCliente
            ._alterar()
          End With
        Else
           Throw New System.Exception("Foi encontrado mais de cadastro para o Código Cliente : " & CdCliente.ToString & ",IdConexão :" & IdConexao.ToString & " no controlador na tabela Conta Porta Cliente")
        End If
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection reopened before the insert or update; any failure is rethrown after
      ' it closes.
      Me.BDados.FecharConexao()
    End Try
  End Sub
End Class
