' Coordinates reading and writing of ContaAPagarDeDespesaBO records. Each public method opens the
' BancoDeDados held in _BDados, checks the action through _acessoPermitido, and then hands off:
' reads go to a DAL obtained from FabricaDeDados, and writes go to the BO's own _salvar, _incluir,
' _alterar or _excluir. The connection is closed in Finally. Reads map five reader columns onto a
' new BO per row, turning DBNull into Nothing. The Salvar and Excluir overloads run their writes
' inside a fresh TransactionScope, so one failure undoes the whole call. The Friend _consultar and
' _obter neither open nor close the connection, so they expect a caller that already holds it
' open.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ContaAPagarDeDespesaBP

  ''' <summary>
  ''' Connection wrapper used by every method. Public methods open and close it around each call,
  ''' and it is handed to each BO through its constructor or DefinirBDados.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Passed with BDados to Contexto._obterUsuario inside _acessoPermitido to resolve the current
  ''' user.
  ''' </summary>
  Private _usuarioVO As UsuarioVO

  Public Event AndamentoContaAPagarDeDespesa(ByVal DsAndamento As String)

  ''' <summary>
  ''' Always throws, so an instance can only be built from a module value or from an existing
  ''' BancoDeDados.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaAPagarDeDespesaBP sem informar o módulo do Sistema")
  End Sub

  Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

    ' Each listed module gets a BancoDeDados built for that same module. A module value not listed
    ' here leaves _BDados as Nothing.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.Cliente
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cliente, "")
      Case Enumerador.ModuloSistema.Servidor
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Servidor, "")
      Case Enumerador.ModuloSistema.ClienteHibrido
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ClienteHibrido, "")
      Case Enumerador.ModuloSistema.ClienteWeb
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ClienteWeb, "")
      Case Enumerador.ModuloSistema.Suporte
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Suporte, "")
      Case Enumerador.ModuloSistema.CteOs
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CteOs, "")
      Case Enumerador.ModuloSistema.ClienteWeb2
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ClienteWeb2, "")
      Case Enumerador.ModuloSistema.Boletos
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Boletos, "")
      Case Enumerador.ModuloSistema.Dfe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Dfe, "")
      Case Enumerador.ModuloSistema.Site
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Site, "")
      Case Enumerador.ModuloSistema.IntegracaoTotvs
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoTotvs, "")
      Case Enumerador.ModuloSistema.Financeiro
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
    End Select

    _usuarioVO = UsuarioVO

  End Sub

  ''' <summary>
  ''' Reuses a BancoDeDados supplied from inside the assembly instead of creating one, so this class
  ''' shares the caller's connection object.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    _BDados = BDados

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


  ''' <summary>
  ''' The optional Integer filters default to Nothing, which for Integer is 0. All three go to the
  ''' DAL unchanged, so the DAL decides what a 0 filter means. Returns an empty list when no row
  ''' matches.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoContasAPagar As Integer = Nothing, Optional ByVal NoDespesa As Integer = Nothing) As List(Of ContaAPagarDeDespesaBO)

    Dim _DAL As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
    Dim objResultado As System.Data.Common.DbDataReader = Nothing
    Dim LstObjContaAPagarDeDespesa As New List(Of ContaAPagarDeDespesaBO)

    Try
      ' Opened before the permission check, which resolves the user through BDados.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      objResultado = _DAL._consultar(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)

      Do While objResultado.Read()
        ' Each BO is created bound to BDados, so later writes through it start with this same
        ' connection wrapper.
        Dim ContaAPagarDeDespesa As New ContaAPagarDeDespesaBO(BDados)

        With ContaAPagarDeDespesa
          ' A DBNull column assigns Nothing, the default of the property's type. For example, a
          ' row whose No_CheckSum is DBNull yields a BO holding that default instead of failing in
          ' CInt.
          If Not IsDBNull(objResultado("Cd_PessoaUsuaria")) Then
            .CdPessoaUsuaria = CInt(objResultado("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not IsDBNull(objResultado("Ic_Sincronizado")) Then
            .IcSincronizado = CBool(objResultado("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not IsDBNull(objResultado("No_ContasAPagar")) Then
            .NoContasAPagar = CInt(objResultado("No_ContasAPagar"))
          Else
            .NoContasAPagar = Nothing
          End If
          If Not IsDBNull(objResultado("No_Despesa")) Then
            .NoDespesa = CInt(objResultado("No_Despesa"))
          Else
            .NoDespesa = Nothing
          End If
          If Not IsDBNull(objResultado("No_CheckSum")) Then
            .NoCheckSum = CInt(objResultado("No_CheckSum"))
          Else
            .NoCheckSum = Nothing
          End If
        End With
        LstObjContaAPagarDeDespesa.Add(ContaAPagarDeDespesa)

      Loop
    Catch ex As Exception
      Throw ex
    Finally
      ' Runs after success or any exception, so the connection is released whether the check, the
      ' query or the mapping failed.
      BDados.FecharConexao()
      If objResultado IsNot Nothing Then
        objResultado.Close()
      End If
    End Try


    Return LstObjContaAPagarDeDespesa

  End Function

  ''' <summary>
  ''' Needs at least one nonzero key. With Integer, Nothing is 0, so Obter(0, 0, 0) throws, while
  ''' Obter(7, 0, 0) goes on to the DAL. Returns Nothing when the reader has no row, and maps only
  ''' the first row.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer, ByRef NoDespesa As Integer) As ContaAPagarDeDespesaBO

    If CdPessoaUsuaria = Nothing And NoContasAPagar = Nothing And NoDespesa = Nothing Then
      Throw New Exception("Erro na consulta da ContaAPagarDeDespesa, não foi informado o código para pesquisa")
    End If

    Dim _DAL As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
    Dim objResultado As System.Data.Common.DbDataReader = Nothing
    Dim ContaAPagarDeDespesa As ContaAPagarDeDespesaBO = Nothing

    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      objResultado = _DAL._obter(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)

      If objResultado.Read() Then
        ContaAPagarDeDespesa = New ContaAPagarDeDespesaBO(BDados)

        With ContaAPagarDeDespesa
          If Not IsDBNull(objResultado("Cd_PessoaUsuaria")) Then
            .CdPessoaUsuaria = CInt(objResultado("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not IsDBNull(objResultado("Ic_Sincronizado")) Then
            .IcSincronizado = CBool(objResultado("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not IsDBNull(objResultado("No_ContasAPagar")) Then
            .NoContasAPagar = CInt(objResultado("No_ContasAPagar"))
          Else
            .NoContasAPagar = Nothing
          End If
          If Not IsDBNull(objResultado("No_Despesa")) Then
            .NoDespesa = CInt(objResultado("No_Despesa"))
          Else
            .NoDespesa = Nothing
          End If
          If Not IsDBNull(objResultado("No_CheckSum")) Then
            .NoCheckSum = CInt(objResultado("No_CheckSum"))
          Else
            .NoCheckSum = Nothing
          End If
        End With

      End If
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If objResultado IsNot Nothing Then
        objResultado.Close()
      End If
    End Try

    Return ContaAPagarDeDespesa
  End Function

  ''' <summary>
  ''' Same mapping as Consultar, but it never opens or closes BDados, so it can run on a connection
  ''' or inside a transaction the caller already opened.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoContasAPagar As Integer = Nothing, Optional ByVal NoDespesa As Integer = Nothing) As List(Of ContaAPagarDeDespesaBO)

    Dim _DAL As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
    Dim objResultado As System.Data.Common.DbDataReader = Nothing
    Dim LstObjContaAPagarDeDespesa As New List(Of ContaAPagarDeDespesaBO)

    Try
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      objResultado = _DAL._consultar(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)

      Do While objResultado.Read()
        Dim ContaAPagarDeDespesa As New ContaAPagarDeDespesaBO(BDados)

        With ContaAPagarDeDespesa
          If Not IsDBNull(objResultado("Cd_PessoaUsuaria")) Then
            .CdPessoaUsuaria = CInt(objResultado("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not IsDBNull(objResultado("Ic_Sincronizado")) Then
            .IcSincronizado = CBool(objResultado("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not IsDBNull(objResultado("No_ContasAPagar")) Then
            .NoContasAPagar = CInt(objResultado("No_ContasAPagar"))
          Else
            .NoContasAPagar = Nothing
          End If
          If Not IsDBNull(objResultado("No_Despesa")) Then
            .NoDespesa = CInt(objResultado("No_Despesa"))
          Else
            .NoDespesa = Nothing
          End If
          If Not IsDBNull(objResultado("No_CheckSum")) Then
            .NoCheckSum = CInt(objResultado("No_CheckSum"))
          Else
            .NoCheckSum = Nothing
          End If
        End With
        LstObjContaAPagarDeDespesa.Add(ContaAPagarDeDespesa)

      Loop
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here; the connection stays in whatever state the caller left it.
      If objResultado IsNot Nothing Then
        objResultado.Close()
      End If
    End Try


    Return LstObjContaAPagarDeDespesa

  End Function

  ''' <summary>
  ''' In-assembly counterpart of Obter. It has the same all-zero-key guard and first-row mapping,
  ''' with connection handling left to the caller.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer, ByRef NoDespesa As Integer) As ContaAPagarDeDespesaBO

    If CdPessoaUsuaria = Nothing And NoContasAPagar = Nothing And NoDespesa = Nothing Then
      Throw New Exception("Erro na consulta da ContaAPagarDeDespesa, não foi informado o código para pesquisa")
    End If

    Dim _DAL As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
    Dim objResultado As System.Data.Common.DbDataReader = Nothing
    Dim ContaAPagarDeDespesa As ContaAPagarDeDespesaBO = Nothing

    Try
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      objResultado = _DAL._obter(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)

      If objResultado.Read() Then
        ContaAPagarDeDespesa = New ContaAPagarDeDespesaBO(BDados)

        With ContaAPagarDeDespesa
          If Not IsDBNull(objResultado("Cd_PessoaUsuaria")) Then
            .CdPessoaUsuaria = CInt(objResultado("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not IsDBNull(objResultado("Ic_Sincronizado")) Then
            .IcSincronizado = CBool(objResultado("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not IsDBNull(objResultado("No_ContasAPagar")) Then
            .NoContasAPagar = CInt(objResultado("No_ContasAPagar"))
          Else
            .NoContasAPagar = Nothing
          End If
          If Not IsDBNull(objResultado("No_Despesa")) Then
            .NoDespesa = CInt(objResultado("No_Despesa"))
          Else
            .NoDespesa = Nothing
          End If
          If Not IsDBNull(objResultado("No_CheckSum")) Then
            .NoCheckSum = CInt(objResultado("No_CheckSum"))
          Else
            .NoCheckSum = Nothing
          End If
        End With

      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' As in _consultar, closing the reader does not touch the caller's open connection.
      If objResultado IsNot Nothing Then
        objResultado.Close()
      End If
    End Try

    Return ContaAPagarDeDespesa
  End Function


  ''' <summary>
  ''' Saves the changed items in the list as one unit of work.
  ''' </summary>
  Public Sub Salvar(ByRef ContaAPagarDeDespesaBO As List(Of ContaAPagarDeDespesaBO))

    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection is closed after the check and reopened inside the scope, so the writes run
      ' on a connection opened under the new ambient transaction.
      BDados.FecharConexao()
      ' RequiresNew always starts a separate transaction, even when the caller is already inside
      ' one. If any _salvar throws, Complete is skipped and disposing the scope rolls back every
      ' item saved so far.
      Using scope As _
                      New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        For Each ContaAPagarDeDespesa As ContaAPagarDeDespesaBO In ContaAPagarDeDespesaBO

          ' Items for which FoiAtualizado returns False are skipped, so a list with no changes
          ' completes a transaction that wrote nothing.
          If ContaAPagarDeDespesa.FoiAtualizado() Then
            ' Binds the BO to this class's connection before it writes, so its _salvar runs under
            ' the scope's transaction.
            ContaAPagarDeDespesa.DefinirBDados(BDados)
            ContaAPagarDeDespesa._salvar()
          End If

        Next

        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-item form of Salvar. The item is written whether or not FoiAtualizado reports changes.
  ''' </summary>
  Public Sub Salvar(ByRef ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()
      Using scope As _
                    New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ContaAPagarDeDespesaBO.DefinirBDados(BDados)

        ContaAPagarDeDespesaBO._salvar()

        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub


  ''' <summary>
  ''' Returns a fresh BO bound to BDados after checking the Incluir permission. Finally closes the
  ''' connection once the return value has been produced.
  ''' </summary>
  Public Function Novo() As ContaAPagarDeDespesaBO
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Return New ContaAPagarDeDespesaBO(BDados)

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Function

  ''' <summary>
  ''' Returns whatever the BO's _incluir returns. Unlike Salvar and Excluir, the insert runs
  ''' directly on the open connection without a TransactionScope.
  ''' </summary>
  Public Function Incluir(ByRef ContaAPagarDeDespesa As ContaAPagarDeDespesaBO) As Integer
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      ContaAPagarDeDespesa.DefinirBDados(BDados)
      Return ContaAPagarDeDespesa._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Function

  ''' <summary>
  ''' Updates through the BO's _alterar on the open connection, also without a TransactionScope.
  ''' </summary>
  Public Sub Alterar(ByRef ContaAPagarDeDespesa As ContaAPagarDeDespesaBO)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ContaAPagarDeDespesa.DefinirBDados(BDados)
      ContaAPagarDeDespesa._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every item in the list, with no change filter, inside one new transaction. A failure
  ''' on any item rolls back all deletions in the batch.
  ''' </summary>
  Public Sub Excluir(ByRef ContaAPagarDeDespesaBO As List(Of ContaAPagarDeDespesaBO), Optional ByVal IcSincronizando As Boolean = False)

    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      Using scope As _
             New TransactionScope(TransactionScopeOption.RequiresNew)

        ' Reopened under the scope for the same reason as in Salvar, so each _excluir joins the
        ' new transaction.
        BDados.AbrirConexao()

        For Each ContaAPagarDeDespesa As ContaAPagarDeDespesaBO In ContaAPagarDeDespesaBO
          ContaAPagarDeDespesa.DefinirBDados(BDados)
          ContaAPagarDeDespesa._excluir()
        Next

        scope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-item delete, also wrapped in its own RequiresNew scope.
  ''' </summary>
  Public Sub Excluir(ByRef ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO, Optional ByVal IcSincronizando As Boolean = False)

    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()

      Using scope As _
          New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()
        ContaAPagarDeDespesaBO.DefinirBDados(BDados)
        ContaAPagarDeDespesaBO._excluir()

        scope.Complete()

      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try


  End Sub

  ''' <summary>
  ''' Resolves the current user through Contexto from usuarioVO and BDados, then decides by the
  ''' method name the caller passes.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    Dim acessoPermitido As Boolean = False

    Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    ' Each of the five listed names returns True. Any other name, for example "Exportar", throws
    ' ErroGenericoException naming it instead of returning False.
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
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return acessoPermitido

  End Function

End Class
