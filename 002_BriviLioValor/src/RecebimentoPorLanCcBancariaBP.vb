' Implements the business layer for records keyed by CdPessoaUsuaria, NoLanCcBancaria and
' NoRecebimento, which also carry IcSincronizado and NoCheckSum. Public methods open the shared
' BancoDeDados, run _acessoPermitido, then either read rows through the DAL from FabricaDeDados
' into RecebimentoPorLanCcBancariaBO objects or hand a BO to its own _salvar, _incluir, _alterar
' or _excluir after DefinirBDados. Every public method closes the connection in Finally. The
' Friend _consultar and _obter never open or close it, so the caller owns that connection. Batch
' saves and deletes close the connection after the permission check and reopen it inside a
' RequiresNew TransactionScope so that all writes commit or roll back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class RecebimentoPorLanCcBancariaBP

#Region "Atributos"

  ''' <summary>
  ''' Single database object shared by every method; each DAL call and each BO this class creates or
  ''' rebinds works through it.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Identity that _acessoPermitido passes to Contexto._obterUsuario together with BDados.
  ''' </summary>
  Private _usuarioVO As UsuarioVO
#End Region 'Atributos

#Region "Propriedades"
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property
  Public ReadOnly Property usuarioVO As UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property

#End Region 'Propriedades

#Region "--Eventos--"

  Public Event AndamentoRecebimentoPorLanCcBancaria(ByVal DsAndamento As String)

#End Region

#Region "Construtores"

  ''' <summary>
  ''' Always throws, so an instance can only be built with a module (or an existing BancoDeDados)
  ''' and a user.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoPorLanCcBancariaBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Each of the eleven listed modules builds a BancoDeDados for that same module with an empty
  ''' second argument; a module value not listed leaves _BDados as Nothing while the user is still
  ''' stored.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    Select Case NoModuloSistema
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Acad
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Acad, "")
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FT
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.FT, "")
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabil
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RH
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.RH, "")
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ADM
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EmissorFiscal
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.EmissorFiscal, "")
      Case Enumerador.ModuloSistema.Servicos
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Servicos, "")
      Case Enumerador.ModuloSistema.EmpresaCloud
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.EmpresaCloud, "")
      Case Enumerador.ModuloSistema.AcessoCloud
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.AcessoCloud, "")
      Case Enumerador.ModuloSistema.Agenda
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Agenda, "")
    End Select
    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Reuses a BancoDeDados owned by other code in the same assembly, so this class, its BOs and the
  ''' Friend _consultar/_obter run on that caller's connection and inside any transaction it has
  ''' open.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

#End Region 'Construtores

#Region "Metodos"

#Region "Consultar"
  ''' <summary>
  ''' Passes the three optional arguments unchanged to the DAL, with 0 as each default, and returns
  ''' one BO per row read; if no rows come back the list is empty, never Nothing.
  ''' </summary>
  Public Function Consultar(Optional CdPessoaUsuaria As Int32 = 0, Optional NoLanCcBancaria As Int32 = 0, Optional NoRecebimento As Int32 = 0) As List(Of RecebimentoPorLanCcBancariaBO)

    Dim RecebimentoPorLanCcBancariaDAL As IRecebimentoPorLanCcBancariaDAL
    RecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
    Dim Dr As Common.DbDataReader = Nothing
    Dim ListaRecebimentoPorLanCcBancariaBO As New List(Of RecebimentoPorLanCcBancariaBO)

    Try
      BDados.AbrirConexao()
      ' The check runs after AbrirConexao because _acessoPermitido loads the user through BDados.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      Dr = RecebimentoPorLanCcBancariaDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)

      ' Each row becomes a new BO bound to the same BDados. A NULL column maps to 0, or to False
      ' for Ic_Sincronizado. For example, a row with Cd_PessoaUsuaria NULL and No_Recebimento 42
      ' yields CdPessoaUsuaria 0 and NoRecebimento 42.
      While Dr.Read
        Dim RecebimentoPorLanCcBancaria As New RecebimentoPorLanCcBancariaBO(BDados)
        With RecebimentoPorLanCcBancaria

          If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If

          If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then
            .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria"))
          Else
            .NoLanCcBancaria = 0
          End If

          If Not Dr.Item("No_Recebimento") Is DBNull.Value Then
            .NoRecebimento = CInt(Dr.Item("No_Recebimento"))
          Else
            .NoRecebimento = 0
          End If

          If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = CInt(Dr.Item("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If
        End With
        ListaRecebimentoPorLanCcBancariaBO.Add(RecebimentoPorLanCcBancaria)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Finally runs after both success and failure. Dr is still Nothing when the failure happened
      ' before the DAL call, which is why it is tested before Close.
      BDados.FecharConexao()
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return ListaRecebimentoPorLanCcBancariaBO
  End Function
#End Region 'Consultar

#Region "Obter"

  ''' <summary>
  ''' Looks up one record and returns Nothing when the DAL returns no row. A non-zero value in any
  ''' one key is enough to pass the guard; for example, (0, 7, 0) reaches the DAL while (0, 0, 0)
  ''' throws.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32, ByRef NoRecebimento As Int32) As RecebimentoPorLanCcBancariaBO

    ' The guard throws before any connection is opened. And evaluates all three comparisons, which
    ' has no side effect here.
    If (CdPessoaUsuaria = 0 And NoLanCcBancaria = 0 And NoRecebimento = 0) Then Throw New Exception("Erro na consulta da RecebimentoPorLanCcBancaria, não foi informado o código para pesquisa")

    Dim RecebimentoPorLanCcBancariaDAL As IRecebimentoPorLanCcBancariaDAL
    RecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
    ' VB initialises the local to Nothing, so the Finally test stays valid when AbrirConexao or
    ' the permission check throws first.
    Dim Dr As Common.DbDataReader
    Dim RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO = Nothing

    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      Dr = RecebimentoPorLanCcBancariaDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)

      ' Only the first row is read. Any further rows the DAL returns are ignored and discarded
      ' when the reader closes.
      If Dr.Read Then

        Dim RecebimentoPorLanCcBancaria As New RecebimentoPorLanCcBancariaBO(BDados)

        With RecebimentoPorLanCcBancaria

          If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If

          If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then
            .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria"))
          Else
            .NoLanCcBancaria = 0
          End If

          If Not Dr.Item("No_Recebimento") Is DBNull.Value Then
            .NoRecebimento = CInt(Dr.Item("No_Recebimento"))
          Else
            .NoRecebimento = 0
          End If

          If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = CInt(Dr.Item("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If
        End With

        RecebimentoPorLanCcBancariaBO = RecebimentoPorLanCcBancaria

      End If

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return RecebimentoPorLanCcBancariaBO

  End Function
#End Region 'Obter

#Region "Consultar/Obter Transaction Scope"

#Region "Transaction Scope Consultar"
  ''' <summary>
  ''' Same row mapping as Consultar, but it assumes BDados is already open and leaves it open. That
  ''' lets code inside another operation's transaction read without closing the connection that
  ''' operation relies on.
  ''' </summary>
  Friend Function _consultar(Optional CdPessoaUsuaria As Int32 = 0, Optional NoLanCcBancaria As Int32 = 0, Optional NoRecebimento As Int32 = 0) As List(Of RecebimentoPorLanCcBancariaBO)
    Dim RecebimentoPorLanCcBancariaDAL As IRecebimentoPorLanCcBancariaDAL
    RecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
    Dim Dr As Common.DbDataReader = Nothing
    Dim ListaRecebimentoPorLanCcBancariaBO As New List(Of RecebimentoPorLanCcBancariaBO)

    Try
      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      Dr = RecebimentoPorLanCcBancariaDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)

      While Dr.Read
        Dim RecebimentoPorLanCcBancaria As New RecebimentoPorLanCcBancariaBO(BDados)
        With RecebimentoPorLanCcBancaria

          If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If

          If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then
            .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria"))
          Else
            .NoLanCcBancaria = 0
          End If

          If Not Dr.Item("No_Recebimento") Is DBNull.Value Then
            .NoRecebimento = CInt(Dr.Item("No_Recebimento"))
          Else
            .NoRecebimento = 0
          End If

          If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = CInt(Dr.Item("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If
        End With
        ListaRecebimentoPorLanCcBancariaBO.Add(RecebimentoPorLanCcBancaria)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here; the connection stays with the caller.
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return ListaRecebimentoPorLanCcBancariaBO
  End Function

#End Region 'Transaction Scope Consultar

#Region "Transaction Scope Obter"

  ''' <summary>
  ''' Same behaviour as Obter, including the all-zero guard and the Nothing result, but it neither
  ''' opens nor closes BDados, so the caller must have opened it.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32, ByRef NoRecebimento As Int32) As RecebimentoPorLanCcBancariaBO

    If (CdPessoaUsuaria = 0 And NoLanCcBancaria = 0 And NoRecebimento = 0) Then Throw New Exception("Erro na consulta da RecebimentoPorLanCcBancaria, não foi informado o código para pesquisa")

    Dim RecebimentoPorLanCcBancariaDAL As IRecebimentoPorLanCcBancariaDAL
    RecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
    Dim Dr As Common.DbDataReader
    Dim RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO = Nothing

    Try

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      Dr = RecebimentoPorLanCcBancariaDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)

      If Dr.Read Then

        Dim RecebimentoPorLanCcBancaria As New RecebimentoPorLanCcBancariaBO(BDados)

        With RecebimentoPorLanCcBancaria

          If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If

          If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then
            .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria"))
          Else
            .NoLanCcBancaria = 0
          End If

          If Not Dr.Item("No_Recebimento") Is DBNull.Value Then
            .NoRecebimento = CInt(Dr.Item("No_Recebimento"))
          Else
            .NoRecebimento = 0
          End If

          If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = CInt(Dr.Item("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If
        End With

        RecebimentoPorLanCcBancariaBO = RecebimentoPorLanCcBancaria

      End If

    Catch ex As Exception
      Throw ex
    Finally
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return RecebimentoPorLanCcBancariaBO

  End Function

#End Region 'Transaction Scope Obter

#End Region 'Consultar/Obter Transaction Scope

#Region "Salvar"

  ''' <summary>
  ''' Saves a list as one unit. RequiresNew starts a transaction of its own rather than joining one
  ''' the caller may have open, so a caller's rollback does not undo these writes once Complete has
  ''' run.
  ''' </summary>
  Public Sub Salvar(ByRef RecebimentoPorLanCcBancariaBO As List(Of RecebimentoPorLanCcBancariaBO))
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection is closed here and reopened inside the scope at the next step, so that the
      ' connection used for writing is opened under the new transaction.
      BDados.FecharConexao()

      Using TransScope = New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each RecebimentoPorLanCcBancaria As RecebimentoPorLanCcBancariaBO In RecebimentoPorLanCcBancariaBO
          ' Items whose FoiAtualizado is False are skipped. A list with no changed items, or an
          ' empty list, still completes the scope without writing anything.
          If RecebimentoPorLanCcBancaria.FoiAtualizado Then
            ' Rebinds the BO to this class's connection, so a BO loaded or built through another
            ' connection writes through the one opened inside the scope.
            RecebimentoPorLanCcBancaria.DefinirBDados(BDados)
            RecebimentoPorLanCcBancaria._salvar()
          End If
        Next

        ' Reached only if every _salvar returned without throwing. An exception skips Complete,
        ' and disposing the scope then rolls back every write made in the loop.
        TransScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

#End Region 'Salvar

#Region "Salvar Overload"

  ''' <summary>
  ''' Unlike the list version, this calls _salvar without checking FoiAtualizado, still inside its
  ''' own RequiresNew scope.
  ''' </summary>
  Public Sub Salvar(ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()

      Using TransScope = New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        RecebimentoPorLanCcBancariaBO.DefinirBDados(BDados)
        RecebimentoPorLanCcBancariaBO._salvar()


        TransScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

#End Region 'Salvar Overload

#Region "Novo"

  ''' <summary>
  ''' Requires the "Alterar" permission. The returned BO is bound to BDados, but Finally has already
  ''' closed the connection by the time the caller receives it.
  ''' </summary>
  Public Function Novo() As RecebimentoPorLanCcBancariaBO
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Return New RecebimentoPorLanCcBancariaBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region 'Novo

#Region "Incluir"

  ''' <summary>
  ''' Uses no TransactionScope. The Int32 returned is whatever the BO's _incluir returns, passed
  ''' back unchanged.
  ''' </summary>
  Public Function Incluir(ByRef RecebimentoPorLanCcBancaria As RecebimentoPorLanCcBancariaBO) As Int32

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      RecebimentoPorLanCcBancaria.DefinirBDados(BDados)
      Return RecebimentoPorLanCcBancaria._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region 'Incluir

#Region "Alterar"

  ''' <summary>
  ''' Calls the BO's _alterar directly, not _salvar, with no TransactionScope and no FoiAtualizado
  ''' check.
  ''' </summary>
  Public Sub Alterar(ByRef RecebimentoPorLanCcBancaria As RecebimentoPorLanCcBancariaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      RecebimentoPorLanCcBancaria.DefinirBDados(BDados)


      RecebimentoPorLanCcBancaria._alterar()


    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region 'Alterar

#Region "Excluir"
  ''' <summary>
  ''' Deletes every item in the list regardless of FoiAtualizado, following the same close, reopen
  ''' and RequiresNew pattern as the list Salvar. Either all deletions commit or none do.
  ''' </summary>
  Public Sub Excluir(ByRef RecebimentoPorLanCcBancariaBO As List(Of RecebimentoPorLanCcBancariaBO), Optional IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()

      Using TransScope = New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each RecebimentoPorLanCcBancaria As RecebimentoPorLanCcBancariaBO In RecebimentoPorLanCcBancariaBO
          RecebimentoPorLanCcBancaria.DefinirBDados(BDados)
          RecebimentoPorLanCcBancaria._excluir()
        Next
        TransScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub
#End Region 'Excluir

#Region "Excluir Overload"

  ''' <summary>
  ''' Deletes a single BO under its own RequiresNew scope, using the same sequence as the list
  ''' overload.
  ''' </summary>
  Public Sub Excluir(ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO, Optional IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()

      Using TransScope = New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        RecebimentoPorLanCcBancariaBO.DefinirBDados(BDados)
        RecebimentoPorLanCcBancariaBO._excluir()


        TransScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region ' Excluir Overload

#Region "Metodos Privados"

  ''' <summary>
  ''' Fetches the user through Contexto using the current BDados, then decides from the method name
  ''' alone. Each of the five listed names returns True. Any other name throws instead of returning
  ''' False, and names must match exactly as written in the Case labels.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim acessoPermitido As Boolean = False
    'Verifica regra para acesso ao método 
    Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)


    Select Case dsMetodo

      Case "Consultar"
        acessoPermitido = True

      Case "Incluir"
        acessoPermitido = True

      Case "Alterar"
        acessoPermitido = True

      Case "Excluir"
        acessoPermitido = True

      Case "Impremir"
        acessoPermitido = True

      Case Else
        ' The message puts the requested method name first and the support instruction after it,
        ' in the single format argument.
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return acessoPermitido


  End Function

#End Region 'Metodos Privado

#End Region 'Metodos

End Class
