' Provides the business-layer entry point for reading and writing ProcessoContaGerencialBO records
' over one BancoDeDados instance chosen at construction. Reads obtain a DbDataReader from the DAL
' returned by FabricaDeDados and copy four columns into new business objects, replacing database
' nulls with defaults. Writes hand the BancoDeDados to each object through DefinirBDados and let
' the object persist itself. The list and single Salvar and Excluir overloads wrap that work in a
' new TransactionScope. Public methods open the connection, run _acessoPermitido and close the
' connection in Finally, while the Friend _consultar and _obter leave the connection to the
' caller.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ProcessoContaGerencialBP
  ''' <summary>
  ''' Shared by the business objects this class creates or saves, which receive it through their
  ''' constructor or DefinirBDados, so they all work on the same connection object.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Passed with BDados to Contexto._obterUsuario on each permission check.
  ''' </summary>
  Private _usuarioVO As UsuarioVO


#Region " Construtores "
  Public Sub New()
    ' Always throws, so an instance can be built only by naming a system module or by supplying an
    ' existing BancoDeDados.
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProcessoContaGerencialBP sem informar o módulo do Sistema")
  End Sub
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    ' Each listed module gets a BancoDeDados for that same module. A value not listed here leaves
    ' _BDados as Nothing, while _usuarioVO is still stored below.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.ModuloTrackerECommerce
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloTrackerECommerce, "")
      Case Enumerador.ModuloSistema.ModuloTrackerRevenda
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloTrackerRevenda, "")
      Case Enumerador.ModuloSistema.ModuloTrackerOperador
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloTrackerOperador, "")
      Case Enumerador.ModuloSistema.ModuloTrackerEmpresas
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloTrackerEmpresas, "")
      Case Enumerador.ModuloSistema.ModuloCliente
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloCliente, "")
      Case Enumerador.ModuloSistema.Mobile
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Mobile, "")
      Case Enumerador.ModuloSistema.ControlNowWindows
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ControlNowWindows, "")
      Case Enumerador.ModuloSistema.ControlNowWeb
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ControlNowWeb, "")
      Case Enumerador.ModuloSistema.ControlNowWebPrincipal
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ControlNowWebPrincipal, "")
      Case Enumerador.ModuloSistema.TrackerWebEmpresas
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.TrackerWebEmpresas, "")
      Case Enumerador.ModuloSistema.TrackerWebOperador
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.TrackerWebOperador, "")
    End Select
    Me._usuarioVO = UsuarioVO
  End Sub
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    ' Reuses the caller's BancoDeDados instead of creating one, so this instance and the caller
    ' share one connection object.
    Me._BDados = BDados
    Me._usuarioVO = UsuarioVO
  End Sub
#End Region

#Region " Propriedades "

  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO() As UsuarioVO
    Get
      Return Me._usuarioVO
    End Get
  End Property

#End Region

#Region " Eventos "
  Public Event AndamentoProcessoContaGerencial(ByVal DsAndamento As String)
#End Region

#Region " Métodos "
  Public Function Consultar(Optional ByVal CdProcessoContaGerencial As Integer = 0) As List(Of ProcessoContaGerencialBO)
    ' Opens the connection, checks the Consultar permission, then reads each row the DAL returns
    ' into a new list. With no rows the list comes back empty rather than Nothing. The default
    ' code 0 is passed to the DAL unchanged.
    Dim IProcessoContaGerencialDAL As IProcessoContaGerencialDAL = FabricaDeDados.FabricarProcessoContaGerencialDAL
    Dim DbDReader As Common.DbDataReader = Nothing
    Dim ListaProcessoContaGerencial As New List(Of ProcessoContaGerencialBO)
    Try
      Me.BDados.AbrirConexao()
      ' The check runs after AbrirConexao because _acessoPermitido passes BDados to
      ' Contexto._obterUsuario, which may need the open connection.
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDReader = IProcessoContaGerencialDAL._consultar(Me.BDados, CdProcessoContaGerencial)

      While DbDReader.Read
        Dim ProcessoContaGerencialBO As New ProcessoContaGerencialBO(Me.BDados)
        With ProcessoContaGerencialBO
          ' Each column is tested against DBNull before assignment. A null
          ' Ds_ProcessoContaGerencial becomes String.Empty, Ic_Sincronizado becomes False and
          ' No_CheckSum becomes 0, so a row whose columns are all null still yields an object
          ' holding these defaults.
          If DbDReader.Item("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
            .CdProcessoContaGerencial = DbDReader.Item("Cd_ProcessoContaGerencial")
          Else
            .CdProcessoContaGerencial = Nothing
          End If
          If DbDReader.Item("Ds_ProcessoContaGerencial") IsNot DBNull.Value Then
            .DsProcessoContaGerencial = DbDReader.Item("Ds_ProcessoContaGerencial")
          Else
            .DsProcessoContaGerencial = String.Empty
          End If
          If DbDReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = DbDReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If DbDReader.Item("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ListaProcessoContaGerencial.Add(ProcessoContaGerencialBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Finally runs on success and on failure, including a failed permission check, so the
      ' connection opened at the top is closed on each exit path.
      Me.BDados.FecharConexao()
      If DbDReader IsNot Nothing Then DbDReader.Close()
    End Try
    Return ListaProcessoContaGerencial
  End Function

  Public Function Obter(ByRef CdProcessoContaGerencial As Integer) As ProcessoContaGerencialBO
    ' For an Integer, comparing with Nothing is the same as comparing with 0, so both tests reject
    ' only code 0, and they do so before any connection is opened.
    If CdProcessoContaGerencial = Nothing OrElse CdProcessoContaGerencial = 0 Then Throw New Exception("Erro na consulta da ProcessoContaGerencial, não foi informado o código para pesquisa")
    Dim IProcessoContaGerencialDAL As IProcessoContaGerencialDAL = FabricaDeDados.FabricarProcessoContaGerencialDAL
    Dim DbDReader As Common.DbDataReader
    Dim ProcessoContaGerencialBO As ProcessoContaGerencialBO = Nothing
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDReader = IProcessoContaGerencialDAL._obter(Me.BDados, CdProcessoContaGerencial)
      ' Only the first row is read. For a nonzero code such as 7 with no matching row, Read
      ' returns False and the method returns Nothing instead of throwing.
      If DbDReader.Read Then
        ProcessoContaGerencialBO = New ProcessoContaGerencialBO(Me.BDados)
        With ProcessoContaGerencialBO
          If DbDReader.Item("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
            .CdProcessoContaGerencial = DbDReader.Item("Cd_ProcessoContaGerencial")
          Else
            .CdProcessoContaGerencial = Nothing
          End If
          If DbDReader.Item("Ds_ProcessoContaGerencial") IsNot DBNull.Value Then
            .DsProcessoContaGerencial = DbDReader.Item("Ds_ProcessoContaGerencial")
          Else
            .DsProcessoContaGerencial = String.Empty
          End If
          If DbDReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = DbDReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If DbDReader.Item("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
      If DbDReader IsNot Nothing Then DbDReader.Close()
    End Try

    Return ProcessoContaGerencialBO

  End Function

#End Region

#Region " Métodos Internos/Privados "
  ''' <summary>
  ''' Faz a Consulta sem validação adicional
  ''' </summary>
  ''' <param name="CdProcessoContaGerencial">
  '''   Código para Consulta.
  ''' </param>
  ''' <returns>
  '''   A função retorna uma Lista de objetos do tipo ProcessoContaGerencialBO
  ''' </returns>
  Friend Function _consultar(Optional ByVal CdProcessoContaGerencial As Integer = 0) As List(Of ProcessoContaGerencialBO)
    ' Uses the same row mapping as Consultar, but it neither opens nor closes the connection, so
    ' BDados must already be open when it is called. The reader is still closed in Finally.
    Dim IProcessoContaGerencialDAL As IProcessoContaGerencialDAL = FabricaDeDados.FabricarProcessoContaGerencialDAL
    Dim DbDReader As Common.DbDataReader = Nothing
    Dim ListaProcessoContaGerencial As New List(Of ProcessoContaGerencialBO)
    Try
      ' The permission check still runs here, on whatever connection state the caller left.
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDReader = IProcessoContaGerencialDAL._consultar(Me.BDados, CdProcessoContaGerencial)

      While DbDReader.Read
        Dim ProcessoContaGerencialBO As New ProcessoContaGerencialBO(Me.BDados)
        With ProcessoContaGerencialBO
          If DbDReader.Item("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
            .CdProcessoContaGerencial = DbDReader.Item("Cd_ProcessoContaGerencial")
          Else
            .CdProcessoContaGerencial = Nothing
          End If
          If DbDReader.Item("Ds_ProcessoContaGerencial") IsNot DBNull.Value Then
            .DsProcessoContaGerencial = DbDReader.Item("Ds_ProcessoContaGerencial")
          Else
            .DsProcessoContaGerencial = String.Empty
          End If
          If DbDReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = DbDReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If DbDReader.Item("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ListaProcessoContaGerencial.Add(ProcessoContaGerencialBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      If DbDReader IsNot Nothing Then DbDReader.Close()
    End Try
    Return ListaProcessoContaGerencial
  End Function

  ''' <summary>
  ''' Retorna um objeto do tipo ProcessoContaGerencialBO
  ''' </summary>
  ''' <param name="CdProcessoContaGerencial">Inteiro com chave primária</param>
  ''' <returns>
  ''' A função retorna um objeto do tipo ProcessoContaGerencialBO
  ''' </returns>
  Friend Function _obter(ByRef CdProcessoContaGerencial As Integer) As ProcessoContaGerencialBO
    If CdProcessoContaGerencial = Nothing OrElse CdProcessoContaGerencial = 0 Then Throw New Exception("Erro na consulta da ProcessoContaGerencial, não foi informado o código para pesquisa")
    ' Applies the same zero-code rule and row mapping as Obter. Like _consultar, it leaves opening
    ' and closing the connection to the caller.
    Dim IProcessoContaGerencialDAL As IProcessoContaGerencialDAL = FabricaDeDados.FabricarProcessoContaGerencialDAL
    Dim DbDReader As Common.DbDataReader
    Dim ProcessoContaGerencialBO As ProcessoContaGerencialBO = Nothing
    Try
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DbDReader = IProcessoContaGerencialDAL._obter(Me.BDados, CdProcessoContaGerencial)
      If DbDReader.Read Then
        ProcessoContaGerencialBO = New ProcessoContaGerencialBO(Me.BDados)
        With ProcessoContaGerencialBO
          If DbDReader.Item("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
            .CdProcessoContaGerencial = DbDReader.Item("Cd_ProcessoContaGerencial")
          Else
            .CdProcessoContaGerencial = Nothing
          End If
          If DbDReader.Item("Ds_ProcessoContaGerencial") IsNot DBNull.Value Then
            .DsProcessoContaGerencial = DbDReader.Item("Ds_ProcessoContaGerencial")
          Else
            .DsProcessoContaGerencial = String.Empty
          End If
          If DbDReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = DbDReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If DbDReader.Item("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = DbDReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      If DbDReader IsNot Nothing Then DbDReader.Close()
    End Try

    Return ProcessoContaGerencialBO

  End Function


  Public Sub Salvar(ByRef ProcessoContaGerencialBO As List(Of ProcessoContaGerencialBO))
    ' Saves only the items whose FoiAtualizado is True. For a list of three where one was changed,
    ' _salvar runs once. An empty list still passes the permission check and opens the scope,
    ' which then completes with no writes.
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection used for the permission check is closed here so that it is reopened after
      ' the TransactionScope exists and can take part in its transaction.
      Me.BDados.FecharConexao()
      ' RequiresNew starts a transaction independent of any ambient one. If any _salvar throws,
      ' Complete is skipped and disposing the scope rolls back the saves made in this loop.
      Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        For Each item In ProcessoContaGerencialBO
          If item.FoiAtualizado Then
            ' Each item is pointed at this class's BancoDeDados before saving, so each save uses
            ' the connection opened inside the scope.
            item.DefinirBDados(Me.BDados)
            item._salvar()
          End If
        Next
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  Public Sub Salvar(ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO)
    ' This single-object form of Salvar uses the same permission check and new transaction, but it
    ' saves the object without testing FoiAtualizado.
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      Me.BDados.FecharConexao()
      Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        ProcessoContaGerencialBO.DefinirBDados(Me.BDados)
        ProcessoContaGerencialBO._salvar()
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  Public Function Novo() As ProcessoContaGerencialBO
    ' Opens the connection only to check the Alterar permission. The returned object is bound to
    ' BDados, and Finally closes the connection after the return value is built.
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      Return New ProcessoContaGerencialBO(Me.BDados)
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  Public Function Incluir(ByRef ProcessoContaGerencial As ProcessoContaGerencialBO) As Integer
    ' Returns whatever Integer the object's _incluir produces. Unlike Salvar and Excluir, no
    ' TransactionScope is created, so the insert runs on the connection as opened here.
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      ProcessoContaGerencial.DefinirBDados(Me.BDados)
      Return ProcessoContaGerencial._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  Public Sub Alterar(ByRef ProcessoContaGerencial As ProcessoContaGerencialBO)
    ' Follows the same shape as Incluir: the permission check runs on the open connection, then
    ' the object updates itself through _alterar without a new TransactionScope.
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ProcessoContaGerencial.DefinirBDados(Me.BDados)
      ProcessoContaGerencial._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub


  Public Sub Excluir(ByRef ProcessoContaGerencialBO As List(Of ProcessoContaGerencialBO), Optional ByVal IcSincronizando As Boolean = False)
    ' Deletes each item in the list inside one new transaction, with no FoiAtualizado filter. A
    ' failure on any item skips Complete, so none of the deletions made in this call are
    ' committed.
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()
      Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        For Each item In ProcessoContaGerencialBO
          item.DefinirBDados(Me.BDados)
          item._excluir()
        Next
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  Public Sub Excluir(ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO, Optional ByVal IcSincronizando As Boolean = False)
    ' This single-object delete follows the same order as the list overload: check permission,
    ' close the connection, reopen it inside the new scope, then call Complete.
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()
      Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        ProcessoContaGerencialBO.DefinirBDados(Me.BDados)
        ProcessoContaGerencialBO._excluir()
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    ' Calls Contexto._obterUsuario with the stored UsuarioVO and BDados before deciding. Each of
    ' the five known names sets True and any other name throws, so "Consultar" returns True while
    ' an unknown name like "Listar" throws, and no path returns False.
    Dim acessoPermitido As Boolean = False
    Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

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
        ' The message embeds the requested method name, so an unexpected name passed by a caller
        ' shows up in the error text.
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return acessoPermitido

  End Function

#End Region

End Class
