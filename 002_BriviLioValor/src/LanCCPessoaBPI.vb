' Reads and writes LanCCPessoaBO records through the ILanCCPessoaDAL made by FabricaDeDados, and
' every operation first passes a check in _acessoPermitido. Public methods open BDados themselves
' and close it in Finally. The Friend _consultar and _obter do the same reads without touching the
' connection, so their caller must already have BDados open. Reads copy each reader row into a new
' LanCCPessoaBO bound to BDados. Salvar and Excluir check permission on a short-lived connection,
' then reopen it inside a new TransactionScope so that all items commit together or none do.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

Partial Public Class LanCCPessoaBP


  ''' <summary>
  ''' Returns every row that the DAL's _Consultar yields for the two keys, passing Nothing, Nothing
  ''' and 0 for its remaining arguments. With no rows the result is an empty list, not Nothing.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLancamentoCcPessoa As Integer = 0) As List(Of LanCCPessoaBO)
    Dim LanCCPessoaDAL As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL
    Dim Dr As DbDataReader = Nothing
    Dim LanCCPessoaBO As New List(Of LanCCPessoaBO)
    Try
      ' The connection is opened before the permission check because _acessoPermitido loads the
      ' user through BDados.
      BDados.AbrirConexao()
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      Dr = LanCCPessoaDAL._Consultar(BDados, CdPessoaUsuaria, NoLancamentoCcPessoa, Nothing, Nothing, 0)
      While Dr.Read
        Dim LanCCPessoa As New LanCCPessoaBO(BDados)
        With LanCCPessoa
          ' Each column is tested for DBNull before CType, since converting DBNull to Integer,
          ' Decimal, Boolean or DateTime would throw. A null column falls back to 0, String.Empty,
          ' False or Nothing.
          If Dr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = CType(Dr("Cd_Pessoa"), Integer) Else .CdPessoa = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
          If Dr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = CType(Dr("Ds_Historico"), String) Else .DsHistorico = String.Empty
          If Dr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CType(Dr("Dt_Lancamento"), DateTime) Else .DtLancamento = Nothing
          If Dr("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = CType(Dr("Fl_Digitado"), Boolean) Else .FlDigitado = False
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
          If Dr("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = CType(Dr("No_LancamentoCcPessoa"), Integer) Else .NoLancamentoCcPessoa = 0
          If Dr("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = CType(Dr("Tp_Lancamento"), Byte) Else .TpLancamento = 0
          If Dr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = CType(Dr("Vl_Lancamento"), Decimal) Else .VlLancamento = 0
          If Dr("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = CType(Dr("Vl_Saldo"), Decimal) Else .VlSaldo = 0
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
        End With
        LanCCPessoaBO.Add(LanCCPessoa)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on error alike, so the connection is closed even when the permission
      ' check throws.
      BDados.FecharConexao()
      If Dr IsNot Nothing Then Dr.Close()
    End Try
    Return LanCCPessoaBO
  End Function

  ''' <summary>
  ''' Fetches a single record: only the first row read is mapped, and Nothing is returned when the
  ''' DAL finds no row.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As LanCCPessoaBO
    ' Rejects only the case where both keys are zero; Obter(5, 0) or Obter(0, 12) pass this check
    ' and go on to the DAL.
    If CdPessoaUsuaria = 0 And NoLancamentoCcPessoa = 0 Then
      Throw New Exception("Erro na consulta da LanCCPessoa, não foi informado o código para pesquisa")
    End If
    Dim LanCCPessoaDAL As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL
    Dim Dr As DbDataReader
    Dim LanCCPessoa As LanCCPessoaBO = Nothing
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      Dr = LanCCPessoaDAL._Obter(BDados, CdPessoaUsuaria, NoLancamentoCcPessoa)
      ' Reads once, so any further rows the reader holds are ignored.
      If Dr.Read Then
        LanCCPessoa = New LanCCPessoaBO(BDados)
        With LanCCPessoa
          If Dr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = CType(Dr("Cd_Pessoa"), Integer) Else .CdPessoa = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
          If Dr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = CType(Dr("Ds_Historico"), String) Else .DsHistorico = String.Empty
          If Dr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CType(Dr("Dt_Lancamento"), DateTime) Else .DtLancamento = Nothing
          If Dr("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = CType(Dr("Fl_Digitado"), Boolean) Else .FlDigitado = False
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
          If Dr("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = CType(Dr("No_LancamentoCcPessoa"), Integer) Else .NoLancamentoCcPessoa = 0
          If Dr("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = CType(Dr("Tp_Lancamento"), Byte) Else .TpLancamento = 0
          If Dr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = CType(Dr("Vl_Lancamento"), Decimal) Else .VlLancamento = 0
          If Dr("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = CType(Dr("Vl_Saldo"), Decimal) Else .VlSaldo = 0
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If Dr IsNot Nothing Then Dr.Close()
    End Try
    Return LanCCPessoa
  End Function

  ''' <summary>
  ''' Does the same read as Consultar but leaves BDados as it is, so it can run inside a caller's
  ''' open connection or transaction; the caller opens and closes the connection.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLancamentoCcPessoa As Integer = 0) As List(Of LanCCPessoaBO)
    Dim LanCCPessoaDAL As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL
    Dim Dr As DbDataReader = Nothing
    Dim LanCCPessoaBO As New List(Of LanCCPessoaBO)
    Try
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      Dr = LanCCPessoaDAL._Consultar(BDados, CdPessoaUsuaria, NoLancamentoCcPessoa, Nothing, Nothing, 0)
      While Dr.Read
        Dim LanCCPessoa As New LanCCPessoaBO(BDados)
        With LanCCPessoa
          If Dr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = CType(Dr("Cd_Pessoa"), Integer) Else .CdPessoa = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
          If Dr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = CType(Dr("Ds_Historico"), String) Else .DsHistorico = String.Empty
          If Dr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CType(Dr("Dt_Lancamento"), DateTime) Else .DtLancamento = Nothing
          If Dr("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = CType(Dr("Fl_Digitado"), Boolean) Else .FlDigitado = False
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
          If Dr("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = CType(Dr("No_LancamentoCcPessoa"), Integer) Else .NoLancamentoCcPessoa = 0
          If Dr("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = CType(Dr("Tp_Lancamento"), Byte) Else .TpLancamento = 0
          If Dr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = CType(Dr("Vl_Lancamento"), Decimal) Else .VlLancamento = 0
          If Dr("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = CType(Dr("Vl_Saldo"), Decimal) Else .VlSaldo = 0
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
        End With
        LanCCPessoaBO.Add(LanCCPessoa)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here; the connection stays open for the caller.
      If Dr IsNot Nothing Then Dr.Close()
    End Try
    Return LanCCPessoaBO
  End Function

  ''' <summary>
  ''' Works like Obter, with the same zero-key check and single-row mapping, but BDados is opened
  ''' and closed by the caller.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As LanCCPessoaBO
    If CdPessoaUsuaria = 0 And NoLancamentoCcPessoa = 0 Then
      Throw New Exception("Erro na consulta da LanCCPessoa, não foi informado o código para pesquisa")
    End If
    Dim LanCCPessoaDAL As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL
    Dim Dr As DbDataReader
    Dim LanCCPessoa As LanCCPessoaBO = Nothing
    Try
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      Dr = LanCCPessoaDAL._Obter(BDados, CdPessoaUsuaria, NoLancamentoCcPessoa)
      If Dr.Read Then
        LanCCPessoa = New LanCCPessoaBO(BDados)
        With LanCCPessoa
          If Dr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = CType(Dr("Cd_Pessoa"), Integer) Else .CdPessoa = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
          If Dr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = CType(Dr("Ds_Historico"), String) Else .DsHistorico = String.Empty
          If Dr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CType(Dr("Dt_Lancamento"), DateTime) Else .DtLancamento = Nothing
          If Dr("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = CType(Dr("Fl_Digitado"), Boolean) Else .FlDigitado = False
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
          If Dr("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = CType(Dr("No_LancamentoCcPessoa"), Integer) Else .NoLancamentoCcPessoa = 0
          If Dr("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = CType(Dr("Tp_Lancamento"), Byte) Else .TpLancamento = 0
          If Dr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = CType(Dr("Vl_Lancamento"), Decimal) Else .VlLancamento = 0
          If Dr("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = CType(Dr("Vl_Saldo"), Decimal) Else .VlSaldo = 0
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      If Dr IsNot Nothing Then Dr.Close()
    End Try
    Return LanCCPessoa
  End Function

  ''' <summary>
  ''' Saves a list in one transaction and skips any item whose FoiAtualizado is False. If any
  ''' _Salvar throws, tscope.Complete is not reached, and the whole batch rolls back when the scope
  ''' is disposed.
  ''' </summary>
  Public Sub Salvar(ByRef LanCCPessoaBO As List(Of LanCCPessoaBO))
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection used for the permission check is closed before the scope starts, so the
      ' connection reopened inside the Using is opened under the new ambient transaction.
      BDados.FecharConexao()
      ' RequiresNew gives this batch its own transaction even when the caller already has one, so
      ' the batch commits or rolls back independently of the caller.
      Using tscope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each LanCCPessoa As LanCCPessoaBO In LanCCPessoaBO
          If LanCCPessoa.FoiAtualizado Then
            ' Each item is bound to this object's BDados before saving, so all writes use the
            ' connection opened inside the scope.
            LanCCPessoa.DefinirBDados(BDados)
            LanCCPessoa._Salvar()
          End If
        Next
        tscope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Single-record form of Salvar; it saves the item without looking at FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef LanCCPessoaBO As LanCCPessoaBO)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()
      Using tscope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        LanCCPessoaBO.DefinirBDados(BDados)
        LanCCPessoaBO._Salvar()
        tscope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Returns a blank LanCCPessoaBO tied to BDados after a check under the Alterar name. Finally
  ''' still closes the connection after the return value is built.
  ''' </summary>
  Public Function Novo() As LanCCPessoaBO
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      Return New LanCCPessoaBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Inserts outside any TransactionScope and returns the Integer that _Incluir gives back.
  ''' </summary>
  Public Function Incluir(ByRef LanCCPessoa As LanCCPessoaBO) As Integer
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Incluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      LanCCPessoa.DefinirBDados(BDados)
      Return LanCCPessoa._Incluir()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Updates through _Alterar on the connection opened here, without a TransactionScope.
  ''' </summary>
  Public Sub Alterar(ByRef LanCCPessoa As LanCCPessoaBO)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      LanCCPessoa.DefinirBDados(BDados)
      LanCCPessoa._Alterar()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every item in the list inside one RequiresNew transaction. If any item fails, Complete
  ''' is never called, so none of the deletions persist.
  ''' </summary>
  Public Sub Excluir(ByRef LanCCPessoaBO As List(Of LanCCPessoaBO), Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Excluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      Using tscope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each LanCCPessoa As LanCCPessoaBO In LanCCPessoaBO
          LanCCPessoa.DefinirBDados(BDados)
          LanCCPessoa._Excluir()
        Next
        tscope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Single-record delete, run in its own RequiresNew transaction like the list form.
  ''' </summary>
  Public Sub Excluir(ByRef LanCCPessoaBO As LanCCPessoaBO, Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Excluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      Using tscope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        LanCCPessoaBO.DefinirBDados(BDados)
        LanCCPessoaBO._Excluir()
        tscope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Loads the user through Contexto._ObterUsuario on BDados, then maps an operation name to a
  ''' Boolean. Each recognised name yields True, and any other string throws ErroGenericoException
  ''' instead of returning False.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim AcessoPermitido As Boolean = False
    Dim Usuario As UsuarioBO = Contexto._ObterUsuario(usuarioVO, BDados)
    Select Case dsMetodo
      Case "Consultar"
        '**********************************************************
        'Todas as regras para permissão de acesso para a Consulta
        '**********************************************************
        AcessoPermitido = True
      Case "Incluir"
        '**********************************************************
        'Todas as regras para permissão de acesso para a Inclusão
        '**********************************************************
        AcessoPermitido = True
      Case "Alterar"
        '**********************************************************
        'Todas as regras para permissão de acesso para a Alteração
        '**********************************************************
        AcessoPermitido = True
      Case "Excluir"
        '**********************************************************
        'Todas as regras para permissão de acesso para a Exclusão
        '**********************************************************
        AcessoPermitido = True
      Case "Impremir"
        '**********************************************************
        'Todas as regras para permissão de acesso para a Impressão
        '**********************************************************
        AcessoPermitido = True
      ' An unknown name is raised as an error rather than returned as a denial, so callers never
      ' receive False for it.
      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select
    Return AcessoPermitido
  End Function

End Class
