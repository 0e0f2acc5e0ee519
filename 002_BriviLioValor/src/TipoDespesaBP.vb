' Business layer for expense types (TipoDespesaBO), placed between callers and the data access
' object obtained from FabricaDeDados. Each public method opens the connection held in
' BancoDeDados and passes a method name to _acessoPermitido. It then either maps the DAL's data
' reader rows into TipoDespesaBO objects, or hands its BancoDeDados to the business object and
' calls that object's Friend _salvar, _incluir, _alterar or _excluir. Salvar and Excluir close the
' connection after the permission check and reopen it inside a new TransactionScope, so each call
' succeeds or fails as a whole. The Friend _consultar and _obter do no opening or closing, leaving
' the connection state to a caller that shares the same BancoDeDados.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Public Class TipoDespesaBP
  ''' <summary>
  ''' Database handle that every TipoDespesaBO built or saved here receives. The public constructor
  ''' leaves it Nothing when the module is not one of its listed cases.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User identity, read only by _acessoPermitido when it loads the user through Contexto.
  ''' </summary>
  Private _usuarioVO As UsuarioVO

  ''' <summary>
  ''' Always throws, so an instance can only be built with a module (public) or with an existing
  ''' BancoDeDados (Friend).
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoDespesaBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Each listed module builds a BancoDeDados for that same module with an empty second argument. A
  ''' module value outside these cases leaves _BDados as Nothing.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.DCNegocio
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DCNegocio, "")
      Case Enumerador.ModuloSistema.DCOrcamento
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DCOrcamento, "")
      Case Enumerador.ModuloSistema.Contabilidade
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade, "")
      Case Enumerador.ModuloSistema.Financeiro
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
      Case Enumerador.ModuloSistema.Fiscal
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
      Case Enumerador.ModuloSistema.OrdemProducao
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.OrdemProducao, "")
      Case Enumerador.ModuloSistema.Estoque
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
      Case Enumerador.ModuloSistema.GestaoEquipe
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoEquipe, "")
      Case Enumerador.ModuloSistema.Pedido
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Pedido, "")
      Case Enumerador.ModuloSistema.GEDNegocio
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GEDNegocio, "")
      Case Enumerador.ModuloSistema.GEDDcn
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GEDDcn, "")
    End Select
    Me._usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Reuses a BancoDeDados owned by another object, so the Friend _consultar and _obter can run on
  ''' whatever connection and transaction that owner has already opened.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    Me._BDados = BDados
    Me._usuarioVO = UsuarioVO
  End Sub

#Region "Propriedades"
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

#End Region

#Region "Eventos"
  Public Event AndamentoTipoDespesa(ByVal DsAndamento As String)
#End Region

#Region "Métodos"
#Region "Consultar"
  ''' <summary>
  ''' Returns one TipoDespesaBO per row the DAL reader yields, or an empty list when no row comes
  ''' back. CdDespesa defaults to 0 and is passed to the DAL unchanged. The connection is opened
  ''' before the permission check because _acessoPermitido passes BDados to the user lookup.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdDespesa As Int32 = 0) As List(Of TipoDespesaBO)
    Dim _TipoDespesaDal As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL
    Dim drTipoDespesa As Common.DbDataReader = Nothing
    Dim _TipoDespesa As New List(Of TipoDespesaBO)

    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      drTipoDespesa = _TipoDespesaDal._consultar(Me.BDados, CdDespesa)
      ' Each new TipoDespesaBO gets the same BDados, so a later save through the object uses this
      ' class's handle unless DefinirBDados replaces it.
      While drTipoDespesa.Read()
        Dim _eTipoDespesa As New TipoDespesaBO(Me.BDados)
        With _eTipoDespesa
          ' Each column is tested for DBNull before assignment: a NULL number becomes 0 and a NULL
          ' text becomes String.Empty. For example, a row with a NULL Nm_Despesa yields NmDespesa
          ' = "" instead of failing on the conversion. The same twelve columns are mapped
          ' identically in Obter, _consultar and _obter.
          If Not drTipoDespesa("Cd_Despesa") Is DBNull.Value Then .CdDespesa = drTipoDespesa("Cd_Despesa") Else .CdDespesa = 0
          If Not drTipoDespesa("Fl_DigFornecedor") Is DBNull.Value Then .FlDigFornecedor = drTipoDespesa("Fl_DigFornecedor") Else .FlDigFornecedor = 0
          If Not drTipoDespesa("Fl_DigNotaFiscal") Is DBNull.Value Then .FlDigNotaFiscal = drTipoDespesa("Fl_DigNotaFiscal") Else .FlDigNotaFiscal = 0
          If Not drTipoDespesa("Fl_HabContaPagar") Is DBNull.Value Then .FlHabContaPagar = drTipoDespesa("Fl_HabContaPagar") Else .FlHabContaPagar = 0
          If Not drTipoDespesa("Fl_HabLanBan") Is DBNull.Value Then .FlHabLanBan = drTipoDespesa("Fl_HabLanBan") Else .FlHabLanBan = 0
          If Not drTipoDespesa("Fl_HabLanCCFuncionario") Is DBNull.Value Then .FlHabLanCCFuncionario = drTipoDespesa("Fl_HabLanCCFuncionario") Else .FlHabLanCCFuncionario = 0
          If Not drTipoDespesa("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTipoDespesa("Ic_Sincronizado") Else .IcSincronizado = 0
          If Not drTipoDespesa("Nm_Despesa") Is DBNull.Value Then .NmDespesa = drTipoDespesa("Nm_Despesa") Else .NmDespesa = String.Empty
          If Not drTipoDespesa("Te_HistoricoComplementar") Is DBNull.Value Then .TeHistoricoComplementar = drTipoDespesa("Te_HistoricoComplementar") Else .TeHistoricoComplementar = String.Empty
          If Not drTipoDespesa("Tx_Provisao13") Is DBNull.Value Then .TxProvisao13 = drTipoDespesa("Tx_Provisao13") Else .TxProvisao13 = 0
          If Not drTipoDespesa("Tx_ProvisaoFerias") Is DBNull.Value Then .TxProvisaoFerias = drTipoDespesa("Tx_ProvisaoFerias") Else .TxProvisaoFerias = 0
          If Not drTipoDespesa("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTipoDespesa("No_CheckSum") Else .NoCheckSum = 0
        End With
        _TipoDespesa.Add(_eTipoDespesa)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Finally also runs when the permission check or the DAL throws, so the connection is closed
      ' on every path. The reader is closed only if the DAL actually returned one.
      Me.BDados.FecharConexao()
      If drTipoDespesa IsNot Nothing Then drTipoDespesa.Close()
    End Try

    Return _TipoDespesa
  End Function
#End Region
#Region "Obter"
  ''' <summary>
  ''' Rejects a code of 0 before any database work. It then returns the first matching row as a
  ''' TipoDespesaBO, or Nothing when the reader has no row.
  ''' </summary>
  Public Function Obter(ByRef CdDespesa As Int32) As TipoDespesaBO
    If CdDespesa = 0 Then
      Throw New Exception("Erro na consulta da TipoDespesa, não foi informado o código para pesquisa")
    End If
    Dim _TipoDespesaDal As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL
    Dim drTipoDespesa As Common.DbDataReader
    Dim _TipoDespesa As TipoDespesaBO = Nothing
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      drTipoDespesa = _TipoDespesaDal._obter(Me.BDados, CdDespesa)

      ' Only the first row is read; any further rows the DAL returns are ignored.
      If drTipoDespesa.Read() Then
        Dim _eTipoDespesa As New TipoDespesaBO(Me.BDados)
        With _eTipoDespesa

          If Not drTipoDespesa("Cd_Despesa") Is DBNull.Value Then .CdDespesa = drTipoDespesa("Cd_Despesa") Else .CdDespesa = 0
          If Not drTipoDespesa("Fl_DigFornecedor") Is DBNull.Value Then .FlDigFornecedor = drTipoDespesa("Fl_DigFornecedor") Else .FlDigFornecedor = 0
          If Not drTipoDespesa("Fl_DigNotaFiscal") Is DBNull.Value Then .FlDigNotaFiscal = drTipoDespesa("Fl_DigNotaFiscal") Else .FlDigNotaFiscal = 0
          If Not drTipoDespesa("Fl_HabContaPagar") Is DBNull.Value Then .FlHabContaPagar = drTipoDespesa("Fl_HabContaPagar") Else .FlHabContaPagar = 0
          If Not drTipoDespesa("Fl_HabLanBan") Is DBNull.Value Then .FlHabLanBan = drTipoDespesa("Fl_HabLanBan") Else .FlHabLanBan = 0
          If Not drTipoDespesa("Fl_HabLanCCFuncionario") Is DBNull.Value Then .FlHabLanCCFuncionario = drTipoDespesa("Fl_HabLanCCFuncionario") Else .FlHabLanCCFuncionario = 0
          If Not drTipoDespesa("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTipoDespesa("Ic_Sincronizado") Else .IcSincronizado = 0
          If Not drTipoDespesa("Nm_Despesa") Is DBNull.Value Then .NmDespesa = drTipoDespesa("Nm_Despesa") Else .NmDespesa = String.Empty
          If Not drTipoDespesa("Te_HistoricoComplementar") Is DBNull.Value Then .TeHistoricoComplementar = drTipoDespesa("Te_HistoricoComplementar") Else .TeHistoricoComplementar = String.Empty
          If Not drTipoDespesa("Tx_Provisao13") Is DBNull.Value Then .TxProvisao13 = drTipoDespesa("Tx_Provisao13") Else .TxProvisao13 = 0
          If Not drTipoDespesa("Tx_ProvisaoFerias") Is DBNull.Value Then .TxProvisaoFerias = drTipoDespesa("Tx_ProvisaoFerias") Else .TxProvisaoFerias = 0
          If Not drTipoDespesa("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTipoDespesa("No_CheckSum") Else .NoCheckSum = 0

        End With
        _TipoDespesa = _eTipoDespesa
      End If

    Catch ex As Exception
      ' The caught exception is rethrown, so callers see the same exception type, including the
      ' permission and zero-code errors.
      Throw ex
    Finally
      Me.BDados.FecharConexao()
      If drTipoDespesa IsNot Nothing Then drTipoDespesa.Close()
    End Try

    Return _TipoDespesa
  End Function
#End Region
  ''' <summary>
  ''' Same mapping as Consultar, but without AbrirConexao or FecharConexao. The caller must already
  ''' have BDados open, typically through the Friend constructor with a shared handle. The
  ''' permission check still runs and is given BDados.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdDespesa As Int32 = 0) As List(Of TipoDespesaBO)
    Dim _TipoDespesaDal As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL
    Dim drTipoDespesa As Common.DbDataReader = Nothing
    Dim _TipoDespesa As New List(Of TipoDespesaBO)

    Try

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      drTipoDespesa = _TipoDespesaDal._consultar(Me.BDados, CdDespesa)
      While drTipoDespesa.Read()
        Dim _eTipoDespesa As New TipoDespesaBO(Me.BDados)
        With _eTipoDespesa
          If Not drTipoDespesa("Cd_Despesa") Is DBNull.Value Then .CdDespesa = drTipoDespesa("Cd_Despesa") Else .CdDespesa = 0
          If Not drTipoDespesa("Fl_DigFornecedor") Is DBNull.Value Then .FlDigFornecedor = drTipoDespesa("Fl_DigFornecedor") Else .FlDigFornecedor = 0
          If Not drTipoDespesa("Fl_DigNotaFiscal") Is DBNull.Value Then .FlDigNotaFiscal = drTipoDespesa("Fl_DigNotaFiscal") Else .FlDigNotaFiscal = 0
          If Not drTipoDespesa("Fl_HabContaPagar") Is DBNull.Value Then .FlHabContaPagar = drTipoDespesa("Fl_HabContaPagar") Else .FlHabContaPagar = 0
          If Not drTipoDespesa("Fl_HabLanBan") Is DBNull.Value Then .FlHabLanBan = drTipoDespesa("Fl_HabLanBan") Else .FlHabLanBan = 0
          If Not drTipoDespesa("Fl_HabLanCCFuncionario") Is DBNull.Value Then .FlHabLanCCFuncionario = drTipoDespesa("Fl_HabLanCCFuncionario") Else .FlHabLanCCFuncionario = 0
          If Not drTipoDespesa("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTipoDespesa("Ic_Sincronizado") Else .IcSincronizado = 0
          If Not drTipoDespesa("Nm_Despesa") Is DBNull.Value Then .NmDespesa = drTipoDespesa("Nm_Despesa") Else .NmDespesa = String.Empty
          If Not drTipoDespesa("Te_HistoricoComplementar") Is DBNull.Value Then .TeHistoricoComplementar = drTipoDespesa("Te_HistoricoComplementar") Else .TeHistoricoComplementar = String.Empty
          If Not drTipoDespesa("Tx_Provisao13") Is DBNull.Value Then .TxProvisao13 = drTipoDespesa("Tx_Provisao13") Else .TxProvisao13 = 0
          If Not drTipoDespesa("Tx_ProvisaoFerias") Is DBNull.Value Then .TxProvisaoFerias = drTipoDespesa("Tx_ProvisaoFerias") Else .TxProvisaoFerias = 0
          If Not drTipoDespesa("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTipoDespesa("No_CheckSum") Else .NoCheckSum = 0
        End With
        _TipoDespesa.Add(_eTipoDespesa)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed, so the shared connection stays in the state the caller left it.
      If drTipoDespesa IsNot Nothing Then drTipoDespesa.Close()
    End Try

    Return _TipoDespesa
  End Function
  ''' <summary>
  ''' Same as Obter, including rejecting code 0 and returning Nothing when there is no row, but the
  ''' connection is left to the caller.
  ''' </summary>
  Friend Function _obter(ByRef CdDespesa As Int32) As TipoDespesaBO
    If CdDespesa = 0 Then
      Throw New Exception("Erro na consulta da TipoDespesa, não foi informado o código para pesquisa")
    End If
    Dim _TipoDespesaDal As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL
    Dim drTipoDespesa As Common.DbDataReader
    Dim _TipoDespesa As TipoDespesaBO = Nothing
    Try

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      drTipoDespesa = _TipoDespesaDal._obter(Me.BDados, CdDespesa)

      If drTipoDespesa.Read() Then
        Dim _eTipoDespesa As New TipoDespesaBO(Me.BDados)
        With _eTipoDespesa

          If Not drTipoDespesa("Cd_Despesa") Is DBNull.Value Then .CdDespesa = drTipoDespesa("Cd_Despesa") Else .CdDespesa = 0
          If Not drTipoDespesa("Fl_DigFornecedor") Is DBNull.Value Then .FlDigFornecedor = drTipoDespesa("Fl_DigFornecedor") Else .FlDigFornecedor = 0
          If Not drTipoDespesa("Fl_DigNotaFiscal") Is DBNull.Value Then .FlDigNotaFiscal = drTipoDespesa("Fl_DigNotaFiscal") Else .FlDigNotaFiscal = 0
          If Not drTipoDespesa("Fl_HabContaPagar") Is DBNull.Value Then .FlHabContaPagar = drTipoDespesa("Fl_HabContaPagar") Else .FlHabContaPagar = 0
          If Not drTipoDespesa("Fl_HabLanBan") Is DBNull.Value Then .FlHabLanBan = drTipoDespesa("Fl_HabLanBan") Else .FlHabLanBan = 0
          If Not drTipoDespesa("Fl_HabLanCCFuncionario") Is DBNull.Value Then .FlHabLanCCFuncionario = drTipoDespesa("Fl_HabLanCCFuncionario") Else .FlHabLanCCFuncionario = 0
          If Not drTipoDespesa("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTipoDespesa("Ic_Sincronizado") Else .IcSincronizado = 0
          If Not drTipoDespesa("Nm_Despesa") Is DBNull.Value Then .NmDespesa = drTipoDespesa("Nm_Despesa") Else .NmDespesa = String.Empty
          If Not drTipoDespesa("Te_HistoricoComplementar") Is DBNull.Value Then .TeHistoricoComplementar = drTipoDespesa("Te_HistoricoComplementar") Else .TeHistoricoComplementar = String.Empty
          If Not drTipoDespesa("Tx_Provisao13") Is DBNull.Value Then .TxProvisao13 = drTipoDespesa("Tx_Provisao13") Else .TxProvisao13 = 0
          If Not drTipoDespesa("Tx_ProvisaoFerias") Is DBNull.Value Then .TxProvisaoFerias = drTipoDespesa("Tx_ProvisaoFerias") Else .TxProvisaoFerias = 0
          If Not drTipoDespesa("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTipoDespesa("No_CheckSum") Else .NoCheckSum = 0

        End With
        _TipoDespesa = _eTipoDespesa
      End If

    Catch ex As Exception
      Throw ex
    Finally
      If drTipoDespesa IsNot Nothing Then drTipoDespesa.Close()
    End Try

    Return _TipoDespesa
  End Function

#Region "Salvar"
  ''' <summary>
  ''' Saves, in one transaction, only the items whose FoiAtualizado returns True. If any _salvar
  ''' throws, t.Complete is skipped and disposing the scope rolls back every save made in this call.
  ''' An empty list commits nothing.
  ''' </summary>
  Public Sub Salvar(ByRef TipoDespesaBO As List(Of TipoDespesaBO))
    Dim _eTipoDespesa As TipoDespesaBO
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

      ' The connection is closed here and reopened inside the scope, so it is opened while the
      ' ambient transaction exists. ADO.NET providers enlist a connection in System.Transactions
      ' when it is opened.
      Me.BDados.FecharConexao()

      ' RequiresNew starts a transaction independent of any ambient one the caller may have. A
      ' caller's own rollback therefore does not undo these saves once this scope completes.
      Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        For Each _eTipoDespesa In TipoDespesaBO
          If _eTipoDespesa.FoiAtualizado() Then
            ' The BDados must be set before _salvar so the object writes through the connection
            ' opened inside this scope.
            _eTipoDespesa.DefinirBDados(Me.BDados)
            _eTipoDespesa._salvar()
          End If
        Next

        ' Marks the transaction to commit when the Using block disposes the scope. It must stay
        ' after the last write, or a failing write could still be committed.
        t.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the list overload, this one saves the object without checking FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef TipoDespesaBO As TipoDespesaBO)
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

      Me.BDados.FecharConexao()

      Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        TipoDespesaBO.DefinirBDados(Me.BDados)
        TipoDespesaBO._salvar()

        t.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
#End Region
  ''' <summary>
  ''' Opens the connection only to run the "Alterar" check, not "Incluir". The Return value is built
  ''' before Finally runs, so the returned object holds BDados after the connection has been closed
  ''' again.
  ''' </summary>
  Public Function Novo() As TipoDespesaBO
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

      Return New TipoDespesaBO(Me.BDados)
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Returns whatever Int32 TipoDespesaBO._incluir produces. No TransactionScope is created here,
  ''' so the insert joins any ambient transaction the caller has rather than a new one.
  ''' </summary>
  Public Function Incluir(ByRef TipoDespesa As TipoDespesaBO) As Int32
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

      TipoDespesa.DefinirBDados(Me.BDados)
      Return TipoDespesa._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Same flow as Incluir with the "Alterar" permission and _alterar. It also runs without its own
  ''' TransactionScope.
  ''' </summary>
  Public Sub Alterar(ByRef TipoDespesa As TipoDespesaBO)
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

      TipoDespesa.DefinirBDados(Me.BDados)
      TipoDespesa._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
#Region "Excluir"
  ''' <summary>
  ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. A
  ''' failure on any item leaves t.Complete unreached, so all deletions from this call roll back.
  ''' </summary>
  Public Sub Excluir(ByRef TipoDespesaBO As List(Of TipoDespesaBO), Optional IcSincronizando As Boolean = False)
    Dim _eTipoDespesaBO As TipoDespesaBO
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

      Me.BDados.FecharConexao()

      Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        ' Each item gets this BDados before _excluir, so every deletion runs on the connection
        ' opened inside the scope.
        For Each _eTipoDespesaBO In TipoDespesaBO
          _eTipoDespesaBO.DefinirBDados(Me.BDados)
          _eTipoDespesaBO._excluir()
        Next

        t.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Single-object form of the list Excluir, with the same close, reopen and commit order.
  ''' </summary>
  Public Sub Excluir(ByRef TipoDespesaBO As TipoDespesaBO, Optional IcSincronizando As Boolean = False)
    Try
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

      Me.BDados.FecharConexao()

      Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        TipoDespesaBO.DefinirBDados(Me.BDados)
        TipoDespesaBO._excluir()

        t.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
#End Region
  ''' <summary>
  ''' Loads the user through Contexto._obterUsuario, which is given BDados, so each public caller
  ''' opens the connection first. Each of the five listed names ("Impremir" included, spelled as it
  ''' stands) returns True. Any other name throws ErroGenericoException, so a misspelled dsMetodo in
  ''' a caller fails at run time instead of returning False.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim _retorno As Boolean = False
    Dim objUsuario As UsuarioBO
    objUsuario = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
    Select Case dsMetodo
      Case "Consultar"
        _retorno = True
      Case "Incluir"
        _retorno = True
      Case "Alterar"
        _retorno = True
      Case "Excluir"
        _retorno = True
      Case "Impremir"
        _retorno = True
      Case Else
        ' The message joins dsMetodo with the support hint before formatting. For example,
        ' "Listar" yields "O usuário não tem permissão para modulo  : Listar procure o suporte
        ' técnico".
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
    End Select
    Return _retorno
  End Function
#End Region
End Class
