' Reads, creates, changes and deletes loyalty-program rule records for the user's system module.
' Reads go through an IRegraProgramaFidelidadeDAL obtained from FabricaDeDados, and every row is
' mapped into a RegraProgramaFidelidadeBO bound to the shared BancoDeDados. Writes are handed to
' the business object's own _salvar, _incluir, _alterar or _excluir after it receives that same
' BancoDeDados. Every operation first calls _acessoPermitido. The public methods open and close
' the connection themselves, while the Friend _consultar and _obter leave it as the caller had it.
' Batch saves and deletes run inside a fresh TransactionScope, so the whole batch commits together
' or not at all.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class RegraProgramaFidelidadeBP


  ''' <summary>
  ''' Subscribers receive progress as a single description string.
  ''' </summary>
  Public Event AndamentoRegraProgramaFidelidade(ByVal DsAndamento As String)
  ''' <summary>
  ''' Database handle shared by every method here and handed to every business object this class
  ''' creates, saves or deletes. It is set only by the constructors.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Identity passed to Contexto._obterUsuario on every permission check.
  ''' </summary>
  Private _usuarioVO As UsuarioVO

  ''' <summary>
  ''' Exposes the handle so the same connection can be reused, for example by passing it to the
  ''' Friend constructor of another business-process class.
  ''' </summary>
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
  ''' Always throws, so no instance can exist without a system module and a user. Callers must use
  ''' one of the overloads below.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegraProgramaFidelidadeBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Builds a BancoDeDados for whichever listed module is given, always with an empty second
  ''' argument. A module outside these cases leaves _BDados as Nothing, so the first use of BDados
  ''' would throw. The parameters are ByRef but are only read.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.CLIENTES
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CLIENTES, "")
      Case Enumerador.ModuloSistema.ORDEMSERVICOS
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ORDEMSERVICOS, "")
      Case Enumerador.ModuloSistema.LOJAVIRTUAL
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.LOJAVIRTUAL, "")
      Case Enumerador.ModuloSistema.OUTROS
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.OUTROS, "")
      Case Enumerador.ModuloSistema.CADASTROS
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CADASTROS, "")
      Case Enumerador.ModuloSistema.FINANCEIRO
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO, "")
      Case Enumerador.ModuloSistema.FISCAL
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.FISCAL, "")
      Case Enumerador.ModuloSistema.RELATORIOS
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.RELATORIOS, "")
      Case Enumerador.ModuloSistema.SEGURANCA
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.SEGURANCA, "")
      Case Enumerador.ModuloSistema.ADMINISTRACAO
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADMINISTRACAO, "")
      Case Enumerador.ModuloSistema.BOLETO
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.BOLETO, "")
    End Select
    _usuarioVO = UsuarioVO
  End Sub
  ''' <summary>
  ''' Lets code in the same assembly share an existing BancoDeDados. Its connection, and any
  ''' transaction opened on it, are then reused rather than a new handle being created.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub
  ''' <summary>
  ''' Each filter defaults to 0 and is forwarded unchanged to the DAL's _consultar, which decides
  ''' how 0 is treated. Returns an empty list when no row comes back, never Nothing.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdCliente As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal CdGrupoCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRegraProgramaFidelidade As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = 0, Optional ByVal NoPublicoAlvo As Integer = 0) As List(Of RegraProgramaFidelidadeBO)

    Dim _IRegraProgramaFidelidadeDAL As IRegraProgramaFidelidadeDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
    Dim _reader As Common.DbDataReader = Nothing
    Dim _listRegraProgramaFidelidadeBO As List(Of RegraProgramaFidelidadeBO) = New List(Of RegraProgramaFidelidadeBO)

    Try

      ' The connection is opened before the permission check because _acessoPermitido looks the
      ' user up through BDados.
      BDados.AbrirConexao()
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      With _IRegraProgramaFidelidadeDAL
        _reader = ._consultar(BDados, CdCliente, CdClienteFidelidade, CdGrupoCliente, CdPessoaUsuaria, CdRegraProgramaFidelidade, CdTipoVenda, IcAtivo, NoPublicoAlvo)
      End With

      ' Each row becomes a new business object bound to the same BDados, so a later save or delete
      ' on it uses this class's connection.
      Do While _reader.Read()
        Dim _RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO = New RegraProgramaFidelidadeBO(BDados)
        With _RegraProgramaFidelidadeBO
          ' A DBNull code or flag column is stored as Nothing. VB converts that to the property
          ' type's default, for example 0 for a numeric property, rather than failing on the cast.
          If _reader("Cd_Cliente") IsNot DBNull.Value Then
            .CdCliente = _reader("Cd_Cliente")
          Else
            .CdCliente = Nothing
          End If
          If _reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
            .CdClienteFidelidade = _reader("Cd_ClienteFidelidade")
          Else
            .CdClienteFidelidade = Nothing
          End If
          If _reader("Cd_GrupoCliente") IsNot DBNull.Value Then
            .CdGrupoCliente = _reader("Cd_GrupoCliente")
          Else
            .CdGrupoCliente = Nothing
          End If
          If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If _reader("Cd_RegraProgramaFidelidade") IsNot DBNull.Value Then
            .CdRegraProgramaFidelidade = _reader("Cd_RegraProgramaFidelidade")
          Else
            .CdRegraProgramaFidelidade = Nothing
          End If
          If _reader("Cd_TipoVenda") IsNot DBNull.Value Then
            .CdTipoVenda = _reader("Cd_TipoVenda")
          Else
            .CdTipoVenda = Nothing
          End If
          If _reader("Ic_Ativo") IsNot DBNull.Value Then
            .IcAtivo = _reader("Ic_Ativo")
          Else
            .IcAtivo = Nothing
          End If
          If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = _reader("Ic_Sincronizado")
          Else
            .IcSincronizado = Nothing
          End If
          If _reader("No_PublicoAlvo") IsNot DBNull.Value Then
            .NoPublicoAlvo = _reader("No_PublicoAlvo")
          Else
            .NoPublicoAlvo = Nothing
          End If
          ' Descriptive text columns fall back to String.Empty rather than Nothing, so callers can
          ' use them without null checks.
          If _reader("Nm_Pessoa") IsNot DBNull.Value Then
          .NmPessoa= _reader("Nm_Pessoa")
          Else
            .NmPessoa= String.Empty
          End If
          If _reader("Ds_TipoVenda") IsNot DBNull.Value Then
          .DsTipoVenda= _reader("Ds_TipoVenda")
          Else
            .DsTipoVenda= String.Empty
          End If
          If _reader("Nm_GrupoCliente") IsNot DBNull.Value Then
          .NmGrupoCliente= _reader("Nm_GrupoCliente")
          Else
            .NmGrupoCliente= String.Empty
          End If
          If _reader("DS_PUBLICOALVO") IsNot DBNull.Value Then
          .DsPublicoalvo= _reader("DS_PUBLICOALVO")
          Else
            .DsPublicoalvo= String.Empty
          End If
          If _reader("Ds_Ativo") IsNot DBNull.Value Then
          .DsAtivo= _reader("Ds_Ativo")
          Else
            .DsAtivo= String.Empty
          End If
          ' Read with the same DBNull-to-Nothing rule as the codes above. A NULL value therefore
          ' arrives as the property's default.
          If _reader("Qt_CasaDecimaisParaPontosFidelidade") IsNot DBNull.Value Then
            .QtCasaDecimaisParaPontosFidelidade = _reader("Qt_CasaDecimaisParaPontosFidelidade")
          Else
            .QtCasaDecimaisParaPontosFidelidade = Nothing
          End If
          If _reader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = _reader("No_CheckSum")
          Else
            .NoCheckSum = Nothing
          End If
        End With

        ' Rows are appended in the order the reader returns them.
        _listRegraProgramaFidelidadeBO.Add(_RegraProgramaFidelidadeBO)

      Loop

    Catch ex As Exception
      ' Rethrows to the caller. The Finally block below still runs first.
      Throw ex

    Finally
     ' Runs on success and on failure alike, so the connection opened at the start of this method
     ' is released either way.
     BDados.FecharConexao()
      If _reader IsNot Nothing Then _reader.Close()

    End Try

    ' Returned only after cleanup, so the list is complete and the connection is already closed.
    Return _listRegraProgramaFidelidadeBO
  End Function

  ''' <summary>
  ''' At least one key must be non-zero. For example, (0, 5) passes the guard, but (0, 0) throws
  ''' before any connection is opened. Returns Nothing when no row matches.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer ,ByRef CdRegraProgramaFidelidade As Integer ) As RegraProgramaFidelidadeBO


    ' Both operands are plain Integer comparisons, so evaluating both sides with And has no side
    ' effects.
    If(CdPessoaUsuaria =0 And CdRegraProgramaFidelidade =0) Then Throw New Exception("Erro na consulta da RegraProgramaFidelidade, não foi informado o código para pesquisa")

    Dim _IRegraProgramaFidelidadeDAL As IRegraProgramaFidelidadeDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
    Dim _reader As Common.DbDataReader
    Dim _RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO = Nothing

    Try

      ' Opened before the permission check for the same reason as in Consultar.
      BDados.AbrirConexao()
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      With _IRegraProgramaFidelidadeDAL
        _reader = ._obter(BDados, CdPessoaUsuaria, CdRegraProgramaFidelidade)
      End With

      ' Only the first row is mapped. Any further rows from the reader are ignored.
      If _reader.Read() Then
        _RegraProgramaFidelidadeBO = New RegraProgramaFidelidadeBO(BDados)
        With _RegraProgramaFidelidadeBO
          ' Same column mapping and DBNull rules as Consultar.
          If _reader("Cd_Cliente") IsNot DBNull.Value Then
            .CdCliente = _reader("Cd_Cliente")
          Else
            .CdCliente = Nothing
          End If
          If _reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
            .CdClienteFidelidade = _reader("Cd_ClienteFidelidade")
          Else
            .CdClienteFidelidade = Nothing
          End If
          If _reader("Cd_GrupoCliente") IsNot DBNull.Value Then
            .CdGrupoCliente = _reader("Cd_GrupoCliente")
          Else
            .CdGrupoCliente = Nothing
          End If
          If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If _reader("Cd_RegraProgramaFidelidade") IsNot DBNull.Value Then
            .CdRegraProgramaFidelidade = _reader("Cd_RegraProgramaFidelidade")
          Else
            .CdRegraProgramaFidelidade = Nothing
          End If
          If _reader("Cd_TipoVenda") IsNot DBNull.Value Then
            .CdTipoVenda = _reader("Cd_TipoVenda")
          Else
            .CdTipoVenda = Nothing
          End If
          If _reader("Ic_Ativo") IsNot DBNull.Value Then
            .IcAtivo = _reader("Ic_Ativo")
          Else
            .IcAtivo = Nothing
          End If
          If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = _reader("Ic_Sincronizado")
          Else
            .IcSincronizado = Nothing
          End If
          If _reader("No_PublicoAlvo") IsNot DBNull.Value Then
            .NoPublicoAlvo = _reader("No_PublicoAlvo")
          Else
            .NoPublicoAlvo = Nothing
          End If
          If _reader("Nm_Pessoa") IsNot DBNull.Value Then
          .NmPessoa= _reader("Nm_Pessoa")
          Else
            .NmPessoa= String.Empty
          End If
          If _reader("Ds_TipoVenda") IsNot DBNull.Value Then
          .DsTipoVenda= _reader("Ds_TipoVenda")
          Else
            .DsTipoVenda= String.Empty
          End If
          If _reader("Nm_GrupoCliente") IsNot DBNull.Value Then
          .NmGrupoCliente= _reader("Nm_GrupoCliente")
          Else
            .NmGrupoCliente= String.Empty
          End If
          If _reader("DS_PUBLICOALVO") IsNot DBNull.Value Then
          .DsPublicoalvo= _reader("DS_PUBLICOALVO")
          Else
            .DsPublicoalvo= String.Empty
          End If
          If _reader("Ds_Ativo") IsNot DBNull.Value Then
          .DsAtivo= _reader("Ds_Ativo")
          Else
            .DsAtivo= String.Empty
          End If
          If _reader("Qt_CasaDecimaisParaPontosFidelidade") IsNot DBNull.Value Then
            .QtCasaDecimaisParaPontosFidelidade = _reader("Qt_CasaDecimaisParaPontosFidelidade")
          Else
            .QtCasaDecimaisParaPontosFidelidade = Nothing
          End If
          If _reader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = _reader("No_CheckSum")
          Else
            .NoCheckSum = Nothing
          End If
        End With

      End If

    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()
      ' The reader is closed last, after the connection, whether or not a row was found.
      If _reader IsNot Nothing Then _reader.Close()

    End Try

    ' Nothing here means either no row matched or the reader returned no rows.
    Return _RegraProgramaFidelidadeBO
  End Function

  ''' <summary>
  ''' Same query and mapping as Consultar, but it neither opens nor closes the connection. The
  ''' caller must already have BDados open, for example inside its own transaction, and it stays
  ''' open afterwards.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdCliente As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal CdGrupoCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRegraProgramaFidelidade As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = 0, Optional ByVal NoPublicoAlvo As Integer = 0) As List(Of RegraProgramaFidelidadeBO)

    Dim _IRegraProgramaFidelidadeDAL As IRegraProgramaFidelidadeDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
    Dim _reader As Common.DbDataReader = Nothing
    Dim _listRegraProgramaFidelidadeBO As List(Of RegraProgramaFidelidadeBO) = New List(Of RegraProgramaFidelidadeBO)

    Try

      ' The permission lookup uses whatever connection state the caller left on BDados.
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      With _IRegraProgramaFidelidadeDAL
        _reader = ._consultar(BDados, CdCliente, CdClienteFidelidade, CdGrupoCliente, CdPessoaUsuaria, CdRegraProgramaFidelidade, CdTipoVenda, IcAtivo, NoPublicoAlvo)
      End With

      ' Each object built here shares the caller's BDados, so it can later be saved within the
      ' caller's same unit of work.
      Do While _reader.Read()
        Dim _RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO = New RegraProgramaFidelidadeBO(BDados)
        With _RegraProgramaFidelidadeBO
          ' Same column-by-column mapping and DBNull defaults as Consultar.
          If _reader("Cd_Cliente") IsNot DBNull.Value Then
            .CdCliente = _reader("Cd_Cliente")
          Else
            .CdCliente = Nothing
          End If
          If _reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
            .CdClienteFidelidade = _reader("Cd_ClienteFidelidade")
          Else
            .CdClienteFidelidade = Nothing
          End If
          If _reader("Cd_GrupoCliente") IsNot DBNull.Value Then
            .CdGrupoCliente = _reader("Cd_GrupoCliente")
          Else
            .CdGrupoCliente = Nothing
          End If
          If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If _reader("Cd_RegraProgramaFidelidade") IsNot DBNull.Value Then
            .CdRegraProgramaFidelidade = _reader("Cd_RegraProgramaFidelidade")
          Else
            .CdRegraProgramaFidelidade = Nothing
          End If
          If _reader("Cd_TipoVenda") IsNot DBNull.Value Then
            .CdTipoVenda = _reader("Cd_TipoVenda")
          Else
            .CdTipoVenda = Nothing
          End If
          If _reader("Ic_Ativo") IsNot DBNull.Value Then
            .IcAtivo = _reader("Ic_Ativo")
          Else
            .IcAtivo = Nothing
          End If
          If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = _reader("Ic_Sincronizado")
          Else
            .IcSincronizado = Nothing
          End If
          If _reader("No_PublicoAlvo") IsNot DBNull.Value Then
            .NoPublicoAlvo = _reader("No_PublicoAlvo")
          Else
            .NoPublicoAlvo = Nothing
          End If
          If _reader("Nm_Pessoa") IsNot DBNull.Value Then
          .NmPessoa= _reader("Nm_Pessoa")
          Else
            .NmPessoa= String.Empty
          End If
          If _reader("Ds_TipoVenda") IsNot DBNull.Value Then
          .DsTipoVenda= _reader("Ds_TipoVenda")
          Else
            .DsTipoVenda= String.Empty
          End If
          If _reader("Nm_GrupoCliente") IsNot DBNull.Value Then
          .NmGrupoCliente= _reader("Nm_GrupoCliente")
          Else
            .NmGrupoCliente= String.Empty
          End If
          If _reader("DS_PUBLICOALVO") IsNot DBNull.Value Then
          .DsPublicoalvo= _reader("DS_PUBLICOALVO")
          Else
            .DsPublicoalvo= String.Empty
          End If
          If _reader("Ds_Ativo") IsNot DBNull.Value Then
          .DsAtivo= _reader("Ds_Ativo")
          Else
            .DsAtivo= String.Empty
          End If
          If _reader("Qt_CasaDecimaisParaPontosFidelidade") IsNot DBNull.Value Then
            .QtCasaDecimaisParaPontosFidelidade = _reader("Qt_CasaDecimaisParaPontosFidelidade")
          Else
            .QtCasaDecimaisParaPontosFidelidade = Nothing
          End If
          If _reader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = _reader("No_CheckSum")
          Else
            .NoCheckSum = Nothing
          End If
        End With

        _listRegraProgramaFidelidadeBO.Add(_RegraProgramaFidelidadeBO)

      Loop

    Catch ex As Exception
      Throw ex

    Finally

      ' Only the reader is closed. The connection stays open for the calling code.
      If _reader IsNot Nothing Then _reader.Close()

    End Try

    Return _listRegraProgramaFidelidadeBO
  End Function

  ''' <summary>
  ''' Same guard and single-row mapping as Obter, without any connection management. The caller is
  ''' responsible for opening and closing BDados.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer ,ByRef CdRegraProgramaFidelidade As Integer ) As RegraProgramaFidelidadeBO


    ' The guard fires before the DAL is created, so an invalid call touches no database state.
    If(CdPessoaUsuaria =0 And CdRegraProgramaFidelidade =0) Then Throw New Exception("Erro na consulta da RegraProgramaFidelidade, não foi informado o código para pesquisa")

    Dim _IRegraProgramaFidelidadeDAL As IRegraProgramaFidelidadeDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
    Dim _reader As Common.DbDataReader
    Dim _RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO = Nothing

    Try

      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      With _IRegraProgramaFidelidadeDAL
        _reader = ._obter(BDados, CdPessoaUsuaria, CdRegraProgramaFidelidade)
      End With

      ' Only the first matching row is mapped.
      If _reader.Read() Then
        _RegraProgramaFidelidadeBO = New RegraProgramaFidelidadeBO(BDados)
        With _RegraProgramaFidelidadeBO
          If _reader("Cd_Cliente") IsNot DBNull.Value Then
            .CdCliente = _reader("Cd_Cliente")
          Else
            .CdCliente = Nothing
          End If
          If _reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
            .CdClienteFidelidade = _reader("Cd_ClienteFidelidade")
          Else
            .CdClienteFidelidade = Nothing
          End If
          If _reader("Cd_GrupoCliente") IsNot DBNull.Value Then
            .CdGrupoCliente = _reader("Cd_GrupoCliente")
          Else
            .CdGrupoCliente = Nothing
          End If
          If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If _reader("Cd_RegraProgramaFidelidade") IsNot DBNull.Value Then
            .CdRegraProgramaFidelidade = _reader("Cd_RegraProgramaFidelidade")
          Else
            .CdRegraProgramaFidelidade = Nothing
          End If
          If _reader("Cd_TipoVenda") IsNot DBNull.Value Then
            .CdTipoVenda = _reader("Cd_TipoVenda")
          Else
            .CdTipoVenda = Nothing
          End If
          If _reader("Ic_Ativo") IsNot DBNull.Value Then
            .IcAtivo = _reader("Ic_Ativo")
          Else
            .IcAtivo = Nothing
          End If
          If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = _reader("Ic_Sincronizado")
          Else
            .IcSincronizado = Nothing
          End If
          If _reader("No_PublicoAlvo") IsNot DBNull.Value Then
            .NoPublicoAlvo = _reader("No_PublicoAlvo")
          Else
            .NoPublicoAlvo = Nothing
          End If
          If _reader("Nm_Pessoa") IsNot DBNull.Value Then
          .NmPessoa= _reader("Nm_Pessoa")
          Else
            .NmPessoa= String.Empty
          End If
          If _reader("Ds_TipoVenda") IsNot DBNull.Value Then
          .DsTipoVenda= _reader("Ds_TipoVenda")
          Else
            .DsTipoVenda= String.Empty
          End If
          If _reader("Nm_GrupoCliente") IsNot DBNull.Value Then
          .NmGrupoCliente= _reader("Nm_GrupoCliente")
          Else
            .NmGrupoCliente= String.Empty
          End If
          If _reader("DS_PUBLICOALVO") IsNot DBNull.Value Then
          .DsPublicoalvo= _reader("DS_PUBLICOALVO")
          Else
            .DsPublicoalvo= String.Empty
          End If
          If _reader("Ds_Ativo") IsNot DBNull.Value Then
          .DsAtivo= _reader("Ds_Ativo")
          Else
            .DsAtivo= String.Empty
          End If
          If _reader("Qt_CasaDecimaisParaPontosFidelidade") IsNot DBNull.Value Then
            .QtCasaDecimaisParaPontosFidelidade = _reader("Qt_CasaDecimaisParaPontosFidelidade")
          Else
            .QtCasaDecimaisParaPontosFidelidade = Nothing
          End If
          If _reader("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = _reader("No_CheckSum")
          Else
            .NoCheckSum = Nothing
          End If
        End With

      End If

    Catch ex As Exception
      Throw ex

    Finally
      ' The connection is deliberately left as the caller had it.
      If _reader IsNot Nothing Then _reader.Close()

    End Try

    Return _RegraProgramaFidelidadeBO
  End Function

''' <summary>
''' Saves a batch atomically. The permission check runs on its own short-lived connection. All items
''' then run inside one new transaction, independent of any ambient one because of RequiresNew. Only
''' items whose FoiAtualizado is True are written; the others are skipped. An empty list completes
''' the scope with no work.
''' </summary>
Public Sub Salvar(ByRef RegraProgramaFidelidadeBO As List(Of RegraProgramaFidelidadeBO))

    Try

      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection is closed before the scope is created, so the reopening below happens while
      ' the new transaction is ambient.
      BDados.FecharConexao()

      Using _TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        For Each _RegraProgramaFidelidade As RegraProgramaFidelidadeBO In RegraProgramaFidelidadeBO
          If (_RegraProgramaFidelidade.FoiAtualizado) Then
            ' Each object is rebound to this BDados before _salvar, so every write goes through
            ' the connection opened inside the scope.
            _RegraProgramaFidelidade.DefinirBDados(BDados)
            _RegraProgramaFidelidade._salvar()
          End If
        Next

        ' Reached only if every _salvar returned normally. An exception skips Complete, and
        ' disposing the scope then rolls back every item saved so far.
        _TransactionScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex

    Finally
     ' Also closes the connection when the permission check or a save throws.
     BDados.FecharConexao()

    End Try

  End Sub

  ''' <summary>
  ''' Unlike the list overload, this does not check FoiAtualizado. _salvar is always called, in its
  ''' own RequiresNew transaction.
  ''' </summary>
  Public Sub Salvar(ByRef RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO)

    Try

      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()

      ' The scope is created after the permission connection is closed and before it is reopened,
      ' as in the batch overload.
      Using _TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        RegraProgramaFidelidadeBO.DefinirBDados(BDados)
        RegraProgramaFidelidadeBO._salvar()
        _TransactionScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()

    End Try

  End Sub
  ''' <summary>
  ''' Requires the Alterar permission, not Incluir. The returned object is bound to BDados, though
  ''' Salvar, Incluir and Alterar rebind it anyway. The connection is closed by Finally after the
  ''' return value is built.
  ''' </summary>
  Public Function Novo() As RegraProgramaFidelidadeBO
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      Return New RegraProgramaFidelidadeBO(BDados)

    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()

    End Try
  End Function
  ''' <summary>
  ''' Runs without a TransactionScope and returns whatever Integer the business object's _incluir
  ''' produces. The connection stays open through the insert and is closed by Finally after the
  ''' return value is computed.
  ''' </summary>
  Public Function Incluir(ByRef RegraProgramaFidelidade As RegraProgramaFidelidadeBO) As Integer
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Incluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      RegraProgramaFidelidade.DefinirBDados(BDados)
      Return RegraProgramaFidelidade._incluir()
    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()

    End Try

  End Function

  ''' <summary>
  ''' Performs a single update on the open connection, without a TransactionScope. Any exception
  ''' propagates after the connection is closed.
  ''' </summary>
  Public Sub Alterar(ByRef RegraProgramaFidelidade As RegraProgramaFidelidadeBO)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      RegraProgramaFidelidade.DefinirBDados(BDados)
      RegraProgramaFidelidade._alterar()
    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()

    End Try
  End Sub

  ''' <summary>
  ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. If
  ''' any _excluir throws, Complete is skipped and all deletions in the batch are rolled back.
  ''' </summary>
  Public Sub Excluir(ByRef RegraProgramaFidelidadeBO As List(Of RegraProgramaFidelidadeBO), Optional ByVal IcSincronizando As Boolean =False)

    Try

      BDados.AbrirConexao()
      If _acessoPermitido("Excluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()

      ' Same order as the batch save: the connection is closed after the permission check, then
      ' reopened inside the scope so the deletes join it.
      Using _TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        For Each _RegraProgramaFidelidade As RegraProgramaFidelidadeBO In RegraProgramaFidelidadeBO

          _RegraProgramaFidelidade.DefinirBDados(BDados)
          _RegraProgramaFidelidade._excluir()

        Next

        ' Marks the batch for commit. The commit itself happens when the Using block disposes the
        ' scope.
        _TransactionScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()

    End Try
  End Sub

  ''' <summary>
  ''' Single delete in its own RequiresNew transaction. It commits only if _excluir returns
  ''' normally.
  ''' </summary>
  Public Sub Excluir(ByRef RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO, Optional ByVal IcSincronizando As Boolean =False)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Excluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()

      Using _TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        RegraProgramaFidelidadeBO.DefinirBDados(BDados)
        RegraProgramaFidelidadeBO._excluir()
        _TransactionScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex

    Finally
     BDados.FecharConexao()

    End Try
  End Sub

  ''' <summary>
  ''' First loads the current user through Contexto._obterUsuario, using BDados, so a failure there
  ''' propagates before the method name is examined. The names Consultar, Incluir, Alterar, Excluir
  ''' and Imprimir yield True. Any other name throws rather than returning False.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    Dim _permitido As Boolean = False
    ' Every public caller opens BDados before reaching this line. The Friend callers rely on the
    ' connection state their own caller set up.
    Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
    Select Case dsMetodo
      Case "Consultar"
        _permitido = True
      Case "Incluir"
        _permitido = True
      Case "Alterar"
        _permitido = True
      Case "Excluir"
        _permitido = True
      Case "Imprimir"
        _permitido = True
      Case Else
        ' The message combines the requested method name with a pointer to technical support.
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return _permitido

  End Function

End Class
