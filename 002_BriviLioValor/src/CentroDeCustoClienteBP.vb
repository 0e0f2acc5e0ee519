''' -----------------------------------------------------------------------------
''' <summary>
'''   Classe de Negócio para objeto CentroDeCustoCliente
''' </summary>
''' <remarks>
'''   Classe gerada automaticamente em: 27/08/2010 15:58:00
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class CentroDeCustoClienteBP
  ''' <summary>
  ''' Database handle used by every query, save and delete in this class. Each public method opens
  ''' and closes it around its own work, while the Friend methods expect it to already be open.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User whose credentials are passed with the handle when _acessoPermitido loads the user through
  ''' Contexto._obterUsuario.
  ''' </summary>
  Private _usuarioVO As Comum.UsuarioVO

  ''' <summary>
  ''' A parameterless instance cannot be created, because there would be no module from which to
  ''' build the database handle.
  ''' </summary>
  Public Sub New()
    ' Throws on every call, so callers must use one of the constructors that receive a module or
    ' an existing BancoDeDados.
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CentroDeCustoClienteBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Builds a private BancoDeDados for the given module, so connections opened by this instance are
  ''' not shared with other business classes.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
    ' Each listed module gets a BancoDeDados for that same module with an empty second argument. A
    ' module value outside these seven cases leaves _BDados as Nothing, and the first AbrirConexao
    ' call then raises a NullReferenceException.
    Select Case NoModuloSistema
      Case Comum.Enumerador.ModuloSistema.Web
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Web, "")
      Case Comum.Enumerador.ModuloSistema.NFe
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
      Case Comum.Enumerador.ModuloSistema.OFX
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
      Case Comum.Enumerador.ModuloSistema.PostoLiquido
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PostoLiquido, "")
      Case Comum.Enumerador.ModuloSistema.AbastecimentoMA
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AbastecimentoMA, "")
      Case Comum.Enumerador.ModuloSistema.CTe
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
      Case Comum.Enumerador.ModuloSistema.Servicos
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servicos, "")

    End Select
    ' The user is stored whatever the module, because the access check needs it on every
    ' operation.
    _usuarioVO = UsuarioVO

  End Sub

  ''' <summary>
  ''' Reuses a handle that another business class already owns, so the Friend methods _consultar and
  ''' _obter run on that caller's connection and inside any transaction it has open.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' All methods go through this property rather than the field, so the handle chosen by whichever
  ''' constructor ran is the one used everywhere.
  ''' </summary>
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property

  ''' <summary>
  ''' Delegate para o evento AndamentoCentroDeCustoCliente
  ''' </summary>		
  ''' <param name="DsAndamento"></param>		
  Public Delegate Sub AndamentoCentroDeCustoClienteEventHandler(ByVal DsAndamento As String)

  ''' <summary>
  '''   Evento de andamento do CentroDeCustoCliente
  ''' </summary>
  Public Event AndamentoCentroDeCustoCliente As AndamentoCentroDeCustoClienteEventHandler

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Consultar a classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Function Consultar _
      (
      Optional ByVal CdCentroDeCustoCliente As Integer = 0,
      Optional ByVal CdCliente As Integer = 0,
      Optional ByVal CdPessoaUsuaria As Integer = 0,
      Optional ByVal NmCentroDeCustoCliente As String = "",
      Optional ByVal NoModoControleFornecimento As Integer = 0) As List(Of CentroDeCustoClienteBO)

    ' The DAL comes from the factory on each call, and the reader it returns is tied to the
    ' connection opened just below.
    Dim Dados As ICentroDeCustoClienteDAL = FabricaDeDados.FabricarCentroDeCustoClienteDAL
    ' Starts as Nothing so the Finally block can tell whether the query was ever reached before
    ' closing the reader.
    Dim readerCentroDeCustoCliente As Common.DbDataReader = Nothing
    ' Created before the Try so an empty result set returns an empty list rather than Nothing.
    Dim ListaRetorno As New List(Of CentroDeCustoClienteBO)
    Try
      ' The connection is opened before the access check, because _acessoPermitido passes BDados
      ' to Contexto._obterUsuario to load the user.
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      ' Zero and empty-string arguments are passed unchanged. How they narrow the search is
      ' decided by the DAL query, not here.
      readerCentroDeCustoCliente = Dados._consultar(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, NmCentroDeCustoCliente, NoModoControleFornecimento)

      ' Each row read becomes one CentroDeCustoClienteBO, so the list keeps the order in which the
      ' reader returns the rows.
      While readerCentroDeCustoCliente.Read
        ' Each object is bound to the same BDados, so later saves made through the object use this
        ' instance's handle.
        Dim objCentroDeCustoClienteBO As New CentroDeCustoClienteBO(BDados)
        With objCentroDeCustoClienteBO
          ' Each column is checked for DBNull before conversion, because CInt on DBNull.Value
          ' would throw. A NULL Cd_CentroDeCustoCliente therefore becomes 0.
          If Not readerCentroDeCustoCliente("Cd_CentroDeCustoCliente") Is System.DBNull.Value Then
            .CdCentroDeCustoCliente = CInt(readerCentroDeCustoCliente("Cd_CentroDeCustoCliente"))
          Else
            .CdCentroDeCustoCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_Cliente") Is System.DBNull.Value Then
            .CdCliente = CInt(readerCentroDeCustoCliente("Cd_Cliente"))
          Else
            .CdCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_PessoaUsuaria") Is System.DBNull.Value Then
            .CdPessoaUsuaria = CInt(readerCentroDeCustoCliente("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          ' CBool maps a bit or nonzero numeric column to True and 0 to False, while NULL falls
          ' back to False.
          If Not readerCentroDeCustoCliente("Ic_Sincronizado") Is System.DBNull.Value Then
            .IcSincronizado = CBool(readerCentroDeCustoCliente("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If

          ' A NULL name becomes String.Empty. For example, a row with Nm_CentroDeCustoCliente NULL
          ' and Cd_Cliente 7 yields NmCentroDeCustoCliente "" and CdCliente 7.
          If Not readerCentroDeCustoCliente("Nm_CentroDeCustoCliente") Is System.DBNull.Value Then
            .NmCentroDeCustoCliente = CStr(readerCentroDeCustoCliente("Nm_CentroDeCustoCliente"))
          Else
            .NmCentroDeCustoCliente = String.Empty
          End If

          If Not readerCentroDeCustoCliente("No_ModoControleFornecimento") Is System.DBNull.Value Then
            .NoModoControleFornecimento = CInt(readerCentroDeCustoCliente("No_ModoControleFornecimento"))
          Else
            .NoModoControleFornecimento = 0
          End If

          ' NoCheckSum is copied from the row like the other fields, with 0 when the column is
          ' NULL.
          If Not readerCentroDeCustoCliente("No_CheckSum") Is System.DBNull.Value Then
            .NoCheckSum = CInt(readerCentroDeCustoCliente("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If
        End With

        ' The object is only added after every field is filled. A conversion error on any column
        ' ends the loop and discards the partial list.
        ListaRetorno.Add(objCentroDeCustoClienteBO)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on failure, so the connection opened above is released even when the
      ' access check or the query throws.
      BDados.FecharConexao()
      ' The reader is Nothing when the failure happened before the DAL call, for example in the
      ' access check.
      If Not readerCentroDeCustoCliente Is Nothing Then
        readerCentroDeCustoCliente.Close()
      End If
    End Try
    Return ListaRetorno
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Obtê uma classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Function Obter _
      (
      ByRef CdCentroDeCustoCliente As Integer,
      ByRef CdCliente As Integer,
      ByRef CdPessoaUsuaria As Integer) As CentroDeCustoClienteBO

    ' At least one of the three keys must be nonzero. For example, (0, 5, 0) proceeds, while (0,
    ' 0, 0) throws here before any connection is opened. The And operator evaluates all three
    ' comparisons.
    If (CdCentroDeCustoCliente = 0 And _
        CdCliente = 0 And _
        CdPessoaUsuaria = 0) Then
      Throw New Exception("Erro na consulta da CentroDeCustoCliente, não foi informado o código para pesquisa")
    End If

    ' Same flow as Consultar, but it uses the DAL's _obter lookup and builds at most one object.
    Dim Dados As ICentroDeCustoClienteDAL = FabricaDeDados.FabricarCentroDeCustoClienteDAL
    Dim readerCentroDeCustoCliente As Common.DbDataReader
    Dim objRetorno As CentroDeCustoClienteBO = Nothing

    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The ByRef keys are handed to the DAL as they are, so only the DAL decides how the three
      ' codes are combined.
      readerCentroDeCustoCliente = Dados._obter(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)

      ' Only the first row is read. If the query returns none, objRetorno stays Nothing and the
      ' caller receives Nothing instead of an exception.
      If readerCentroDeCustoCliente.Read Then
        Dim objCentroDeCustoClienteBORetorno As New CentroDeCustoClienteBO(BDados)
        With objCentroDeCustoClienteBORetorno
          If Not readerCentroDeCustoCliente("Cd_CentroDeCustoCliente") Is System.DBNull.Value Then
            .CdCentroDeCustoCliente = CInt(readerCentroDeCustoCliente("Cd_CentroDeCustoCliente"))
          Else
            .CdCentroDeCustoCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_Cliente") Is System.DBNull.Value Then
            .CdCliente = CInt(readerCentroDeCustoCliente("Cd_Cliente"))
          Else
            .CdCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_PessoaUsuaria") Is System.DBNull.Value Then
            .CdPessoaUsuaria = CInt(readerCentroDeCustoCliente("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not readerCentroDeCustoCliente("Ic_Sincronizado") Is System.DBNull.Value Then
            .IcSincronizado = CBool(readerCentroDeCustoCliente("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If


          If Not readerCentroDeCustoCliente("Nm_CentroDeCustoCliente") Is System.DBNull.Value Then
            .NmCentroDeCustoCliente = CStr(readerCentroDeCustoCliente("Nm_CentroDeCustoCliente"))
          Else
            .NmCentroDeCustoCliente = String.Empty
          End If


          If Not readerCentroDeCustoCliente("No_ModoControleFornecimento") Is System.DBNull.Value Then
            .NoModoControleFornecimento = CInt(readerCentroDeCustoCliente("No_ModoControleFornecimento"))
          Else
            .NoModoControleFornecimento = 0
          End If


          If Not readerCentroDeCustoCliente("No_CheckSum") Is System.DBNull.Value Then
            .NoCheckSum = CInt(readerCentroDeCustoCliente("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If

        End With
        ' Assigned only after all columns are mapped, so a failed conversion never returns a
        ' half-filled object.
        objRetorno = objCentroDeCustoClienteBORetorno
      End If

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If Not readerCentroDeCustoCliente Is Nothing Then
        readerCentroDeCustoCliente.Close()
      End If
    End Try
    ' Returns Nothing when no row matched the keys.
    Return objRetorno
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Consultar a classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Friend Function _consultar _
      (
      Optional ByVal CdCentroDeCustoCliente As Integer = 0,
      Optional ByVal CdCliente As Integer = 0,
      Optional ByVal CdPessoaUsuaria As Integer = 0,
      Optional ByVal NmCentroDeCustoCliente As String = "",
      Optional ByVal NoModoControleFornecimento As Integer = 0) As List(Of CentroDeCustoClienteBO)

    ' Friend version of Consultar. It neither opens nor closes BDados, so the caller must already
    ' hold an open connection on the shared handle, typically one passed to the Friend
    ' constructor.
    Dim Dados As ICentroDeCustoClienteDAL = FabricaDeDados.FabricarCentroDeCustoClienteDAL
    Dim readerCentroDeCustoCliente As Common.DbDataReader = Nothing
    Dim ListaRetorno As New List(Of CentroDeCustoClienteBO)
    Try
      ' The access check still runs and still loads the user through the caller's open connection.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The mapping below is the same as in Consultar, with the same NULL defaults.
      readerCentroDeCustoCliente = Dados._consultar(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, NmCentroDeCustoCliente, NoModoControleFornecimento)

      While readerCentroDeCustoCliente.Read
        Dim objCentroDeCustoClienteBO As New CentroDeCustoClienteBO(BDados)
        With objCentroDeCustoClienteBO
          If Not readerCentroDeCustoCliente("Cd_CentroDeCustoCliente") Is System.DBNull.Value Then
            .CdCentroDeCustoCliente = CInt(readerCentroDeCustoCliente("Cd_CentroDeCustoCliente"))
          Else
            .CdCentroDeCustoCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_Cliente") Is System.DBNull.Value Then
            .CdCliente = CInt(readerCentroDeCustoCliente("Cd_Cliente"))
          Else
            .CdCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_PessoaUsuaria") Is System.DBNull.Value Then
            .CdPessoaUsuaria = CInt(readerCentroDeCustoCliente("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not readerCentroDeCustoCliente("Ic_Sincronizado") Is System.DBNull.Value Then
            .IcSincronizado = CBool(readerCentroDeCustoCliente("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If


          If Not readerCentroDeCustoCliente("Nm_CentroDeCustoCliente") Is System.DBNull.Value Then
            .NmCentroDeCustoCliente = CStr(readerCentroDeCustoCliente("Nm_CentroDeCustoCliente"))
          Else
            .NmCentroDeCustoCliente = String.Empty
          End If

          If Not readerCentroDeCustoCliente("No_ModoControleFornecimento") Is System.DBNull.Value Then
            .NoModoControleFornecimento = CInt(readerCentroDeCustoCliente("No_ModoControleFornecimento"))
          Else
            .NoModoControleFornecimento = 0
          End If

          If Not readerCentroDeCustoCliente("No_CheckSum") Is System.DBNull.Value Then
            .NoCheckSum = CInt(readerCentroDeCustoCliente("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If
        End With

        ListaRetorno.Add(objCentroDeCustoClienteBO)
      End While

    Catch ex As Exception
      Throw ex
    Finally

      ' Only the reader is closed here. The connection stays open for the caller that owns it.
      If Not readerCentroDeCustoCliente Is Nothing Then
        readerCentroDeCustoCliente.Close()
      End If
    End Try
    Return ListaRetorno
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Obtê uma classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Friend Function _obter _
      (
      ByRef CdCentroDeCustoCliente As Integer,
      ByRef CdCliente As Integer,
      ByRef CdPessoaUsuaria As Integer) As CentroDeCustoClienteBO

    ' Same key rule as Obter: all three codes at zero is rejected before any database work.
    If (CdCentroDeCustoCliente = 0 And _
        CdCliente = 0 And _
        CdPessoaUsuaria = 0) Then
      Throw New Exception("Erro na consulta da CentroDeCustoCliente, não foi informado o código para pesquisa")
    End If

    Dim Dados As ICentroDeCustoClienteDAL = FabricaDeDados.FabricarCentroDeCustoClienteDAL
    Dim readerCentroDeCustoCliente As Common.DbDataReader
    Dim objRetorno As CentroDeCustoClienteBO = Nothing

    Try
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' Runs on the caller's already-open connection, so it can see rows written earlier in that
      ' caller's transaction.
      readerCentroDeCustoCliente = Dados._obter(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)

      ' Only the first matching row is turned into an object. No row leaves the result as Nothing.
      If readerCentroDeCustoCliente.Read Then
        Dim objCentroDeCustoClienteBORetorno As New CentroDeCustoClienteBO(BDados)
        With objCentroDeCustoClienteBORetorno
          If Not readerCentroDeCustoCliente("Cd_CentroDeCustoCliente") Is System.DBNull.Value Then
            .CdCentroDeCustoCliente = CInt(readerCentroDeCustoCliente("Cd_CentroDeCustoCliente"))
          Else
            .CdCentroDeCustoCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_Cliente") Is System.DBNull.Value Then
            .CdCliente = CInt(readerCentroDeCustoCliente("Cd_Cliente"))
          Else
            .CdCliente = 0
          End If

          If Not readerCentroDeCustoCliente("Cd_PessoaUsuaria") Is System.DBNull.Value Then
            .CdPessoaUsuaria = CInt(readerCentroDeCustoCliente("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not readerCentroDeCustoCliente("Ic_Sincronizado") Is System.DBNull.Value Then
            .IcSincronizado = CBool(readerCentroDeCustoCliente("Ic_Sincronizado"))
          Else
            .IcSincronizado = False
          End If


          If Not readerCentroDeCustoCliente("Nm_CentroDeCustoCliente") Is System.DBNull.Value Then
            .NmCentroDeCustoCliente = CStr(readerCentroDeCustoCliente("Nm_CentroDeCustoCliente"))
          Else
            .NmCentroDeCustoCliente = String.Empty
          End If


          If Not readerCentroDeCustoCliente("No_ModoControleFornecimento") Is System.DBNull.Value Then
            .NoModoControleFornecimento = CInt(readerCentroDeCustoCliente("No_ModoControleFornecimento"))
          Else
            .NoModoControleFornecimento = 0
          End If


          If Not readerCentroDeCustoCliente("No_CheckSum") Is System.DBNull.Value Then
            .NoCheckSum = CInt(readerCentroDeCustoCliente("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If

        End With
        objRetorno = objCentroDeCustoClienteBORetorno
      End If

    Catch ex As Exception
      Throw ex
    Finally

      If Not readerCentroDeCustoCliente Is Nothing Then
        readerCentroDeCustoCliente.Close()
      End If
    End Try
    ' Nothing means no row matched.
    Return objRetorno
  End Function


  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Salva uma lista de classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Sub Salvar _
      (
      ByRef CentroDeCustoClienteBO As List(Of CentroDeCustoClienteBO))


    ' The permission check and the transactional work use two separate openings of the same
    ' handle.
    Try
      ' Opened only so _acessoPermitido can load the user, then closed before the transaction
      ' starts.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' Closed here so the connection opened inside the TransactionScope below is a fresh one
      ' opened within that transaction.
      BDados.FecharConexao()
      ' RequiresNew starts a transaction independent of any ambient one, so these saves commit or
      ' roll back on their own, even when called from inside another scope.
      Using scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
        ' Opened inside the scope so every _salvar call below runs within the new transaction.
        BDados.AbrirConexao()
        For Each obj As CentroDeCustoClienteBO In CentroDeCustoClienteBO

          ' Objects whose FoiAtualizado is False are skipped, so an untouched list, or an empty
          ' one, completes the scope without writing anything.
          If obj.FoiAtualizado Then

            ' Each object is rebound to this handle before saving, because it may have been
            ' created with a different BancoDeDados.
            obj.DefinirBDados(BDados)
            obj._salvar()
          End If
        Next
        ' Reached only when every save succeeds. If any _salvar throws, the scope is disposed
        ' without Complete and all saves in the list are rolled back together.
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Salva uma classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Sub Salvar _
      (
      ByRef CentroDeCustoClienteBO As CentroDeCustoClienteBO)


    ' Same sequence as the list overload: check access on a short-lived connection, then reopen
    ' inside a new transaction.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()
      Using scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        ' Unlike the list overload, FoiAtualizado is not checked, so the object is saved whether
        ' or not it changed.
        CentroDeCustoClienteBO.DefinirBDados(BDados)
        CentroDeCustoClienteBO._salvar()
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Requires "Alterar" permission just to obtain a blank object, and connects to the database only
  ''' for that check.
  ''' </summary>
  Public Function Novo() As CentroDeCustoClienteBO
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ' The new object keeps a reference to BDados. The Finally block closes the connection after
      ' this value is produced, so the object does not hold an open connection.
      Return New CentroDeCustoClienteBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      ' Runs after the Return expression is evaluated, so the connection is always closed even
      ' when the object is returned.
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Unlike Salvar and Excluir, no TransactionScope is created, so _incluir runs on the connection
  ''' opened here and inside any transaction the caller already has.
  ''' </summary>
  Public Function Incluir(ByRef CentroDeCustoCliente As CentroDeCustoClienteBO) As Integer
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      CentroDeCustoCliente.DefinirBDados(BDados)
      ' Returns whatever integer _incluir produces. Its meaning is decided by the business object.
      Return CentroDeCustoCliente._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as Incluir: access check, rebinding to this handle, then _alterar, with no
  ''' transaction of its own.
  ''' </summary>
  Public Sub Alterar(ByRef CentroDeCustoCliente As CentroDeCustoClienteBO)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      CentroDeCustoCliente.DefinirBDados(BDados)
      ' The object's own BDados is replaced first, so the update uses the connection opened above.
      CentroDeCustoCliente._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Exclui uma lista de classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Sub Excluir _
      (
      ByRef CentroDeCustoClienteBO As List(Of CentroDeCustoClienteBO), _
      Optional ByVal IcSincronizando As Boolean = False)


    ' All deletions share one transaction, so either every object in the list is removed or none
    ' is.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      ' RequiresNew keeps these deletions separate from any transaction the caller may have open.
      Using scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ' Every object is deleted, with no FoiAtualizado filter. An empty list completes the scope
        ' without touching the database.
        For Each obj As CentroDeCustoClienteBO In CentroDeCustoClienteBO

          obj.DefinirBDados(BDados)
          obj._excluir()
        Next
        ' Skipped when any _excluir throws, which rolls back the deletions already made in this
        ' loop.
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Exclui uma classe de CentroDeCustoCliente
  ''' </summary>
  ''' <remarks>
  '''   Classe gerada automaticamente em: 27/08/2010 15:58:00
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Sub Excluir _
      (
      ByRef CentroDeCustoClienteBO As CentroDeCustoClienteBO, _
      Optional ByVal IcSincronizando As Boolean = False)


    ' Single-object version of the list Excluir: the same access check on its own connection, then
    ' one deletion in a new transaction.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      Using scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        CentroDeCustoClienteBO.DefinirBDados(BDados)
        CentroDeCustoClienteBO._excluir()
        scope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Called by every public and Friend operation with the name of the action, after BDados has been
  ''' opened where the method manages the connection.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim acesso As Boolean = False
    Dim usuarioBO As UsuarioBO

    ' Loads the user through the current connection, which is why every caller opens BDados before
    ' calling this method.
    usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    ' Each of the five recognised action names ("Consultar", "Incluir", "Alterar", "Excluir" and
    ' "Imprimir") yields True. For example, "Imprimir" returns True with no further checks.
    Select Case dsMetodo
      Case "Consultar"
        acesso = True
      Case "Incluir"
        acesso = True
      Case "Alterar"
        acesso = True
      Case "Excluir"
        acesso = True
      Case "Imprimir"
        acesso = True
      ' Any other name throws instead of returning False. For example, "Listar" raises an error
      ' whose message ends with "Listar procure o suporte técnico".
      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
    End Select

    ' With the shown cases, this is True whenever it is reached, so the callers' "não tem
    ' permissão" branches only run if acesso comes back False.
    Return acesso
  End Function

End Class
