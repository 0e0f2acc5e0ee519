' Provides the business-layer gateway for ConBan records (bank-account data per user), turning DAL
' readers into ConBanBO objects and sending saves, inclusions, changes and deletions back through
' each ConBanBO. Every public method follows the same order: open the connection held by
' BancoDeDados, check the current user's permission through _acessoPermitido, do the work, and
' close the connection in a Finally block. The Friend variants _consultar and _obter skip opening
' and closing, so they run on a connection the caller already opened, as _AtualizaSaldoConBan
' does. Batch saves and deletions reopen the connection inside a RequiresNew TransactionScope, so
' either all listed records are written or the scope is disposed without completing.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Transactions
''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole lifetime; every ConBanBO it builds or
''' persists is bound to that same BancoDeDados through its constructor or DefinirBDados.
''' </summary>
Public Class ConBanBP
  ''' <summary>
  ''' Shared by every method and passed into each ConBanBO, so all operations started from this
  ''' instance go through the same database object and its open or closed connection state.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Identifies the user whose permission flags _acessoPermitido reads on every public call.
  ''' </summary>
  Private _usuarioVO As UsuarioVO
  Public Event AndamentoConBan(ByVal DsAndamento As String)
  ''' <summary>
  ''' Always throws, so an instance can only be built with a module (and user) or with an existing
  ''' BancoDeDados.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConBanBP sem informar o módulo do Sistema")
  End Sub
  ''' <summary>
  ''' Creates the BancoDeDados for the chosen module. Each listed case passes its own module value
  ''' and an empty second argument.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    ' Only the listed module values create a BancoDeDados; any other value leaves _BDados as
    ' Nothing.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.Comum
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum, "")
      Case Enumerador.ModuloSistema.Valor
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
      Case Enumerador.ModuloSistema.ValorConsultaPublica
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorConsultaPublica, "")
      Case Enumerador.ModuloSistema.ValorFaturamento
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFaturamento, "")
      Case Enumerador.ModuloSistema.ValorMigrador
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMigrador, "")
      Case Enumerador.ModuloSistema.PortalEndNet
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.PortalEndNet, "")
      Case Enumerador.ModuloSistema.Contador
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contador, "")
      Case Enumerador.ModuloSistema.CTe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
      Case Enumerador.ModuloSistema.NFe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
      Case Enumerador.ModuloSistema.DFeTeste
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFeTeste, "")
      Case Enumerador.ModuloSistema.MDFe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
    End Select
    ' The user is stored even when no module case matched.
    _usuarioVO = UsuarioVO
  End Sub
  ''' <summary>
  ''' Lets code in the same assembly reuse an existing BancoDeDados, so this object works on the
  ''' same database object as the caller.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As usuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property
  Public ReadOnly Property usuarioVO() As usuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property
  ''' <summary>
  ''' Returns every ConBan row the DAL selects for the given filters, one ConBanBO per row. The
  ''' defaults (0, empty string and -1 for IcUtilizaChequeTroco) are handed to the DAL unchanged,
  ''' and the DAL decides how they narrow the query. If no row matches, the result is an empty list,
  ''' never Nothing.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdClienteBanco As Integer = 0, Optional ByVal CdConBan As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdContaCMC7 As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmCorrentista As String = "", Optional ByVal NmGerente As String = "", Optional ByVal IcUtilizaChequeTroco As Integer = -1
) As List(Of _
ConBanBO)
    ' The factory supplies the data-access implementation, so this class depends only on the
    ' IConBanDAL interface.
    Dim ConBanDAL As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
    Dim DRConBan As DbDataReader = Nothing
    Dim ConBanBO As ConBanBO
    Dim ConBanBOLista As New List(Of _
    ConBanBO)
    Try
      ' The connection is opened before the permission check because _acessoPermitido loads the
      ' user through BDados.
      BDados.AbrirConexao()
      ' A user whose consultation flag is not "1" gets an exception, and no query is run.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The reader stays open while the loop reads it, so the connection must remain open until
      ' the loop ends.
      DRConBan = ConBanDAL._consultar(BDados, CdAgencia, CdBanco, CdClienteBanco, CdConBan, CdConta, CdContaCMC7, CdPessoaUsuaria, NmCorrentista, NmGerente, IcUtilizaChequeTroco)
      ' Each Read advances one row; the loop ends when the reader has no more rows.
      While DRConBan.Read()
        ' Each object receives the same BancoDeDados, so later saves or deletions on it use this
        ' instance's database object.
        ConBanBO = New ConBanBO(BDados)
        With ConBanBO
          ' Each column is tested for DBNull before conversion, because CInt on DBNull would
          ' throw. For numeric and boolean columns the fallback is Nothing, which VB turns into
          ' the default of a value-type property, so a null Cd_Agencia reads back as 0.
          If Not DRConBan("Cd_Agencia") Is DBNull.Value Then
            .CdAgencia = CInt(DRConBan("Cd_Agencia"))
          Else
            .CdAgencia = Nothing
          End If
          If Not DRConBan("Cd_Banco") Is DBNull.Value Then
            .CdBanco = CInt(DRConBan("Cd_Banco"))
          Else
            .CdBanco = Nothing
          End If
          If Not DRConBan("Cd_ClienteBanco") Is DBNull.Value Then
            .CdClienteBanco = CInt(DRConBan("Cd_ClienteBanco"))
          Else
            .CdClienteBanco = Nothing
          End If
          If Not DRConBan("Cd_ConBan") Is DBNull.Value Then
            .CdConBan = CInt(DRConBan("Cd_ConBan"))
          Else
            .CdConBan = Nothing
          End If
          If Not DRConBan("Cd_Conta") Is DBNull.Value Then
            .CdConta = CInt(DRConBan("Cd_Conta"))
          Else
            .CdConta = Nothing
          End If
          ' Text columns fall back to String.Empty instead of Nothing, so callers can use string
          ' members of the object without null checks.
          If Not DRConBan("Cd_ContaCMC7") Is DBNull.Value Then
            .CdContaCMC7 = CStr(DRConBan("Cd_ContaCMC7"))
          Else
            .CdContaCMC7 = String.Empty
          End If
          If Not DRConBan("Cd_ContaGerencialAtivo") Is DBNull.Value Then
            .CdContaGerencialAtivo = CInt(DRConBan("Cd_ContaGerencialAtivo"))
          Else
            .CdContaGerencialAtivo = Nothing
          End If
          If Not DRConBan("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(DRConBan("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not DRConBan("Cd_Telefone") Is DBNull.Value Then
            .CdTelefone = CStr(DRConBan("Cd_Telefone"))
          Else
            .CdTelefone = String.Empty
          End If
          If Not DRConBan("Dv_Agencia") Is DBNull.Value Then
            .DvAgencia = CStr(DRConBan("Dv_Agencia"))
          Else
            .DvAgencia = String.Empty
          End If
          If Not DRConBan("Dv_Conta") Is DBNull.Value Then
            .DvConta = CStr(DRConBan("Dv_Conta"))
          Else
            .DvConta = String.Empty
          End If
          ' A null Ic_Sincronizado becomes Nothing, which for a Boolean property reads as False,
          ' so a null and an explicit false look the same afterward.
          If Not DRConBan("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(DRConBan("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not DRConBan("Nm_Correntista") Is DBNull.Value Then
            .NmCorrentista = CStr(DRConBan("Nm_Correntista"))
          Else
            .NmCorrentista = String.Empty
          End If
          If Not DRConBan("Nm_Gerente") Is DBNull.Value Then
            .NmGerente = CStr(DRConBan("Nm_Gerente"))
          Else
            .NmGerente = String.Empty
          End If
          ' CDec keeps the limit as a Decimal, so money values are not converted through floating
          ' point.
          If Not DRConBan("Vl_LimiteChequeEsp") Is DBNull.Value Then
            .VlLimiteChequeEsp = CDec(DRConBan("Vl_LimiteChequeEsp"))
          Else
            .VlLimiteChequeEsp = Nothing
          End If
          If Not DRConBan("Nm_Banco") Is DBNull.Value Then
            .NmBanco = CStr(DRConBan("Nm_Banco"))
          Else
            .NmBanco = String.Empty
          End If
          If Not DRConBan("Ds_Conta") Is DBNull.Value Then
            .DsConta = CStr(DRConBan("Ds_Conta"))
          Else
            .DsConta = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaChequeTroco") Is DBNull.Value Then
            .IcUtilizaChequeTroco = CBool(DRConBan("Ic_UtilizaChequeTroco"))
          Else
            .IcUtilizaChequeTroco = Nothing
          End If
          If Not DRConBan("Ds_ConvenioNoBanco") Is DBNull.Value Then
            .DsConvenioNoBanco = CStr(DRConBan("Ds_ConvenioNoBanco"))
          Else
            .DsConvenioNoBanco = String.Empty
          End If
          If Not DRConBan("Ds_ContaCorrentista") Is DBNull.Value Then
            .DsContaCorrentista = CStr(DRConBan("Ds_ContaCorrentista"))
          Else
            .DsContaCorrentista = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaExtratoArquivoOFX") Is DBNull.Value Then
            .IcUtilizaExtratoArquivoOFX = CBool(DRConBan("Ic_UtilizaExtratoArquivoOFX"))
          Else
            .IcUtilizaExtratoArquivoOFX = Nothing
          End If
          ' The checksum is copied into each object along with the data columns.
          If Not DRConBan("No_CheckSum") Is DBNull.Value Then
            .noCheckSum = CInt(DRConBan("No_CheckSum"))
          Else
            .noCheckSum = Nothing
          End If
        End With
        ' Every fully mapped row is added in reader order, so the list keeps the order the DAL
        ' query returns.
        ConBanBOLista.Add(ConBanBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on failure, so the connection opened at the start is closed even when
      ' the permission check or the mapping throws.
      BDados.FecharConexao()
      If Not DRConBan Is Nothing Then DRConBan.Close()
    End Try
    ' Reached only when no exception escaped, so a caller never receives a partly filled list.
    Return ConBanBOLista
  End Function
  ''' <summary>
  ''' Returns one ConBan found by agency, bank, account and user, or Nothing when the DAL returns no
  ''' row.
  ''' </summary>
  Public Function Obter(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As ConBanBO
    ' Rejects a call where all four codes are zero before any connection is opened. For example,
    ' (0, 0, 0, 7) passes because the user code is 7, while (0, 0, 0, 0) throws.
    If CdAgencia = 0 And CdBanco = 0 And CdConta = 0 And CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da ConBan, não foi informado o código para pesquisa")
    End If
    Dim ConBanDAL As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
    Dim DRConBan As DbDataReader
    Dim ConBanBO As ConBanBO = Nothing
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The DAL receives the four codes as given, and only this method validates them.
      DRConBan = ConBanDAL._obter(BDados, CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)
      ' Only the first row is read; any further rows the DAL might return are ignored.
      If DRConBan.Read Then
        ' The object is created only when a row exists, which keeps the return value Nothing for a
        ' missing record.
        ConBanBO = New ConBanBO(BDados)
        With ConBanBO
          If Not DRConBan("Cd_Agencia") Is DBNull.Value Then
            .CdAgencia = CInt(DRConBan("Cd_Agencia"))
          Else
            .CdAgencia = Nothing
          End If
          If Not DRConBan("Cd_Banco") Is DBNull.Value Then
            .CdBanco = CInt(DRConBan("Cd_Banco"))
          Else
            .CdBanco = Nothing
          End If
          If Not DRConBan("Cd_ClienteBanco") Is DBNull.Value Then
            .CdClienteBanco = CInt(DRConBan("Cd_ClienteBanco"))
          Else
            .CdClienteBanco = Nothing
          End If
          If Not DRConBan("Cd_ConBan") Is DBNull.Value Then
            .CdConBan = CInt(DRConBan("Cd_ConBan"))
          Else
            .CdConBan = Nothing
          End If
          If Not DRConBan("Cd_Conta") Is DBNull.Value Then
            .CdConta = CInt(DRConBan("Cd_Conta"))
          Else
            .CdConta = Nothing
          End If
          If Not DRConBan("Cd_ContaCMC7") Is DBNull.Value Then
            .CdContaCMC7 = CStr(DRConBan("Cd_ContaCMC7"))
          Else
            .CdContaCMC7 = String.Empty
          End If
          If Not DRConBan("Cd_ContaGerencialAtivo") Is DBNull.Value Then
            .CdContaGerencialAtivo = CInt(DRConBan("Cd_ContaGerencialAtivo"))
          Else
            .CdContaGerencialAtivo = Nothing
          End If
          If Not DRConBan("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(DRConBan("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not DRConBan("Cd_Telefone") Is DBNull.Value Then
            .CdTelefone = CStr(DRConBan("Cd_Telefone"))
          Else
            .CdTelefone = String.Empty
          End If
          If Not DRConBan("Dv_Agencia") Is DBNull.Value Then
            .DvAgencia = CStr(DRConBan("Dv_Agencia"))
          Else
            .DvAgencia = String.Empty
          End If
          If Not DRConBan("Dv_Conta") Is DBNull.Value Then
            .DvConta = CStr(DRConBan("Dv_Conta"))
          Else
            .DvConta = String.Empty
          End If
          If Not DRConBan("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(DRConBan("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not DRConBan("Nm_Correntista") Is DBNull.Value Then
            .NmCorrentista = CStr(DRConBan("Nm_Correntista"))
          Else
            .NmCorrentista = String.Empty
          End If
          If Not DRConBan("Nm_Gerente") Is DBNull.Value Then
            .NmGerente = CStr(DRConBan("Nm_Gerente"))
          Else
            .NmGerente = String.Empty
          End If
          If Not DRConBan("Vl_LimiteChequeEsp") Is DBNull.Value Then
            .VlLimiteChequeEsp = CDec(DRConBan("Vl_LimiteChequeEsp"))
          Else
            .VlLimiteChequeEsp = Nothing
          End If
          If Not DRConBan("Nm_Banco") Is DBNull.Value Then
            .NmBanco = CStr(DRConBan("Nm_Banco"))
          Else
            .NmBanco = String.Empty
          End If
          If Not DRConBan("Ds_Conta") Is DBNull.Value Then
            .DsConta = CStr(DRConBan("Ds_Conta"))
          Else
            .DsConta = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaChequeTroco") Is DBNull.Value Then
            .IcUtilizaChequeTroco = CBool(DRConBan("Ic_UtilizaChequeTroco"))
          Else
            .IcUtilizaChequeTroco = Nothing
          End If
          If Not DRConBan("Ds_ConvenioNoBanco") Is DBNull.Value Then
            .DsConvenioNoBanco = CStr(DRConBan("Ds_ConvenioNoBanco"))
          Else
            .DsConvenioNoBanco = String.Empty
          End If
          If Not DRConBan("Ds_ContaCorrentista") Is DBNull.Value Then
            .DsContaCorrentista = CStr(DRConBan("Ds_ContaCorrentista"))
          Else
            .DsContaCorrentista = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaExtratoArquivoOFX") Is DBNull.Value Then
            .IcUtilizaExtratoArquivoOFX = CBool(DRConBan("Ic_UtilizaExtratoArquivoOFX"))
          Else
            .IcUtilizaExtratoArquivoOFX = Nothing
          End If
          If Not DRConBan("No_CheckSum") Is DBNull.Value Then
            .noCheckSum = CInt(DRConBan("No_CheckSum"))
          Else
            .noCheckSum = Nothing
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' The connection is closed here whether or not a row was found.
      BDados.FecharConexao()
      If Not DRConBan Is Nothing Then DRConBan.Close()
    End Try
    ' Callers must test for Nothing before using the result.
    Return ConBanBO
  End Function
  ''' <summary>
  ''' Same mapping and permission check as Consultar, but it neither opens nor closes the
  ''' connection. It must be called while BDados is already open, as _AtualizaSaldoConBan does under
  ''' AtualizaSaldoConBan.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdClienteBanco As Integer = 0, Optional ByVal CdConBan As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdContaCMC7 As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmCorrentista As String = "", Optional ByVal NmGerente As String = "", Optional ByVal IcUtilizaChequeTroco As Integer = -1
) As List(Of ConBanBO)
    Dim ConBanDAL As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
    Dim DRConBan As DbDataReader = Nothing
    Dim ConBanBO As ConBanBO
    Dim ConBanBOLista As New List(Of ConBanBO)
    Try
      ' The permission check still applies here, so a user who cannot consult also cannot reach
      ' the balance update for all of their accounts.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The filter defaults behave exactly as in Consultar because the arguments are passed on
      ' unchanged.
      DRConBan = ConBanDAL._consultar(BDados, CdAgencia, CdBanco, CdClienteBanco, CdConBan, CdConta, CdContaCMC7, CdPessoaUsuaria, NmCorrentista, NmGerente, IcUtilizaChequeTroco)
      While DRConBan.Read()
        ConBanBO = New ConBanBO(BDados)
        With ConBanBO
          If Not DRConBan("Cd_Agencia") Is DBNull.Value Then
            .CdAgencia = CInt(DRConBan("Cd_Agencia"))
          Else
            .CdAgencia = Nothing
          End If
          If Not DRConBan("Cd_Banco") Is DBNull.Value Then
            .CdBanco = CInt(DRConBan("Cd_Banco"))
          Else
            .CdBanco = Nothing
          End If
          If Not DRConBan("Cd_ClienteBanco") Is DBNull.Value Then
            .CdClienteBanco = CInt(DRConBan("Cd_ClienteBanco"))
          Else
            .CdClienteBanco = Nothing
          End If
          If Not DRConBan("Cd_ConBan") Is DBNull.Value Then
            .CdConBan = CInt(DRConBan("Cd_ConBan"))
          Else
            .CdConBan = Nothing
          End If
          If Not DRConBan("Cd_Conta") Is DBNull.Value Then
            .CdConta = CInt(DRConBan("Cd_Conta"))
          Else
            .CdConta = Nothing
          End If
          If Not DRConBan("Cd_ContaCMC7") Is DBNull.Value Then
            .CdContaCMC7 = CStr(DRConBan("Cd_ContaCMC7"))
          Else
            .CdContaCMC7 = String.Empty
          End If
          If Not DRConBan("Cd_ContaGerencialAtivo") Is DBNull.Value Then
            .CdContaGerencialAtivo = CInt(DRConBan("Cd_ContaGerencialAtivo"))
          Else
            .CdContaGerencialAtivo = Nothing
          End If
          If Not DRConBan("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(DRConBan("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not DRConBan("Cd_Telefone") Is DBNull.Value Then
            .CdTelefone = CStr(DRConBan("Cd_Telefone"))
          Else
            .CdTelefone = String.Empty
          End If
          If Not DRConBan("Dv_Agencia") Is DBNull.Value Then
            .DvAgencia = CStr(DRConBan("Dv_Agencia"))
          Else
            .DvAgencia = String.Empty
          End If
          If Not DRConBan("Dv_Conta") Is DBNull.Value Then
            .DvConta = CStr(DRConBan("Dv_Conta"))
          Else
            .DvConta = String.Empty
          End If
          If Not DRConBan("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(DRConBan("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not DRConBan("Nm_Correntista") Is DBNull.Value Then
            .NmCorrentista = CStr(DRConBan("Nm_Correntista"))
          Else
            .NmCorrentista = String.Empty
          End If
          If Not DRConBan("Nm_Gerente") Is DBNull.Value Then
            .NmGerente = CStr(DRConBan("Nm_Gerente"))
          Else
            .NmGerente = String.Empty
          End If
          If Not DRConBan("Vl_LimiteChequeEsp") Is DBNull.Value Then
            .VlLimiteChequeEsp = CDec(DRConBan("Vl_LimiteChequeEsp"))
          Else
            .VlLimiteChequeEsp = Nothing
          End If
          If Not DRConBan("Nm_Banco") Is DBNull.Value Then
            .NmBanco = CStr(DRConBan("Nm_Banco"))
          Else
            .NmBanco = String.Empty
          End If
          If Not DRConBan("Ds_Conta") Is DBNull.Value Then
            .DsConta = CStr(DRConBan("Ds_Conta"))
          Else
            .DsConta = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaChequeTroco") Is DBNull.Value Then
            .IcUtilizaChequeTroco = CBool(DRConBan("Ic_UtilizaChequeTroco"))
          Else
            .IcUtilizaChequeTroco = Nothing
          End If
          If Not DRConBan("Ds_ConvenioNoBanco") Is DBNull.Value Then
            .DsConvenioNoBanco = CStr(DRConBan("Ds_ConvenioNoBanco"))
          Else
            .DsConvenioNoBanco = String.Empty
          End If
          If Not DRConBan("Ds_ContaCorrentista") Is DBNull.Value Then
            .DsContaCorrentista = CStr(DRConBan("Ds_ContaCorrentista"))
          Else
            .DsContaCorrentista = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaExtratoArquivoOFX") Is DBNull.Value Then
            .IcUtilizaExtratoArquivoOFX = CBool(DRConBan("Ic_UtilizaExtratoArquivoOFX"))
          Else
            .IcUtilizaExtratoArquivoOFX = Nothing
          End If
          If Not DRConBan("No_CheckSum") Is DBNull.Value Then
            .noCheckSum = CInt(DRConBan("No_CheckSum"))
          Else
            .noCheckSum = Nothing
          End If
        End With
        ConBanBOLista.Add(ConBanBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here; the connection belongs to the caller and stays open.
      If Not DRConBan Is Nothing Then DRConBan.Close()
    End Try
    Return ConBanBOLista
  End Function
  ''' <summary>
  ''' Connectionless counterpart of Obter. It uses the same all-zero guard, returns Nothing when
  ''' there is no row, and expects BDados to be open already.
  ''' </summary>
  Friend Function _obter(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As ConBanBO
    If CdAgencia = 0 And CdBanco = 0 And CdConta = 0 And CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da ConBan, não foi informado o código para pesquisa")
    End If
    Dim ConBanDAL As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
    Dim DRConBan As DbDataReader
    Dim ConBanBO As ConBanBO = Nothing
    Try
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' Runs on the caller's open connection, so any transaction the caller started also covers
      ' this read.
      DRConBan = ConBanDAL._obter(BDados, CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)
      ' The first row alone becomes the result, as in Obter.
      If DRConBan.Read Then
        ConBanBO = New ConBanBO(BDados)
        With ConBanBO
          If Not DRConBan("Cd_Agencia") Is DBNull.Value Then
            .CdAgencia = CInt(DRConBan("Cd_Agencia"))
          Else
            .CdAgencia = Nothing
          End If
          If Not DRConBan("Cd_Banco") Is DBNull.Value Then
            .CdBanco = CInt(DRConBan("Cd_Banco"))
          Else
            .CdBanco = Nothing
          End If
          If Not DRConBan("Cd_ClienteBanco") Is DBNull.Value Then
            .CdClienteBanco = CInt(DRConBan("Cd_ClienteBanco"))
          Else
            .CdClienteBanco = Nothing
          End If
          If Not DRConBan("Cd_ConBan") Is DBNull.Value Then
            .CdConBan = CInt(DRConBan("Cd_ConBan"))
          Else
            .CdConBan = Nothing
          End If
          If Not DRConBan("Cd_Conta") Is DBNull.Value Then
            .CdConta = CInt(DRConBan("Cd_Conta"))
          Else
            .CdConta = Nothing
          End If
          If Not DRConBan("Cd_ContaCMC7") Is DBNull.Value Then
            .CdContaCMC7 = CStr(DRConBan("Cd_ContaCMC7"))
          Else
            .CdContaCMC7 = String.Empty
          End If
          If Not DRConBan("Cd_ContaGerencialAtivo") Is DBNull.Value Then
            .CdContaGerencialAtivo = CInt(DRConBan("Cd_ContaGerencialAtivo"))
          Else
            .CdContaGerencialAtivo = Nothing
          End If
          If Not DRConBan("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = CInt(DRConBan("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Not DRConBan("Cd_Telefone") Is DBNull.Value Then
            .CdTelefone = CStr(DRConBan("Cd_Telefone"))
          Else
            .CdTelefone = String.Empty
          End If
          If Not DRConBan("Dv_Agencia") Is DBNull.Value Then
            .DvAgencia = CStr(DRConBan("Dv_Agencia"))
          Else
            .DvAgencia = String.Empty
          End If
          If Not DRConBan("Dv_Conta") Is DBNull.Value Then
            .DvConta = CStr(DRConBan("Dv_Conta"))
          Else
            .DvConta = String.Empty
          End If
          If Not DRConBan("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = CBool(DRConBan("Ic_Sincronizado"))
          Else
            .IcSincronizado = Nothing
          End If
          If Not DRConBan("Nm_Correntista") Is DBNull.Value Then
            .NmCorrentista = CStr(DRConBan("Nm_Correntista"))
          Else
            .NmCorrentista = String.Empty
          End If
          If Not DRConBan("Nm_Gerente") Is DBNull.Value Then
            .NmGerente = CStr(DRConBan("Nm_Gerente"))
          Else
            .NmGerente = String.Empty
          End If
          If Not DRConBan("Vl_LimiteChequeEsp") Is DBNull.Value Then
            .VlLimiteChequeEsp = CDec(DRConBan("Vl_LimiteChequeEsp"))
          Else
            .VlLimiteChequeEsp = Nothing
          End If
          If Not DRConBan("Nm_Banco") Is DBNull.Value Then
            .NmBanco = CStr(DRConBan("Nm_Banco"))
          Else
            .NmBanco = String.Empty
          End If
          If Not DRConBan("Ds_Conta") Is DBNull.Value Then
            .DsConta = CStr(DRConBan("Ds_Conta"))
          Else
            .DsConta = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaChequeTroco") Is DBNull.Value Then
            .IcUtilizaChequeTroco = CBool(DRConBan("Ic_UtilizaChequeTroco"))
          Else
            .IcUtilizaChequeTroco = Nothing
          End If
          If Not DRConBan("Ds_ConvenioNoBanco") Is DBNull.Value Then
            .DsConvenioNoBanco = CStr(DRConBan("Ds_ConvenioNoBanco"))
          Else
            .DsConvenioNoBanco = String.Empty
          End If
          If Not DRConBan("Ds_ContaCorrentista") Is DBNull.Value Then
            .DsContaCorrentista = CStr(DRConBan("Ds_ContaCorrentista"))
          Else
            .DsContaCorrentista = String.Empty
          End If
          If Not DRConBan("Ic_UtilizaExtratoArquivoOFX") Is DBNull.Value Then
            .IcUtilizaExtratoArquivoOFX = CBool(DRConBan("Ic_UtilizaExtratoArquivoOFX"))
          Else
            .IcUtilizaExtratoArquivoOFX = Nothing
          End If
          If Not DRConBan("No_CheckSum") Is DBNull.Value Then
            .noCheckSum = CInt(DRConBan("No_CheckSum"))
          Else
            .noCheckSum = Nothing
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' The caller's connection is left open for its next steps.
      If Not DRConBan Is Nothing Then DRConBan.Close()
    End Try
    Return ConBanBO
  End Function
  ''' <summary>
  ''' Saves, in one new transaction, each object in the list whose FoiAtualizado flag is set.
  ''' Objects without the flag are skipped, and an empty list completes the scope with no writes.
  ''' </summary>
  Public Sub Salvar(ByRef ConBanBO As List(Of ConBanBO))
    Try
      ' The connection is opened only for the permission check and is closed again before the
      ' transaction starts.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The connection is closed here so it can be reopened inside the scope below, where work
      ' runs while the new transaction is ambient.
      BDados.FecharConexao()
      ' RequiresNew always starts a separate transaction, even if the caller is already inside
      ' one, so this save commits or rolls back on its own.
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        ' Opening inside the scope puts the following writes under the new ambient transaction.
        BDados.AbrirConexao()
        For Each ConBan As ConBanBO In ConBanBO
          ' Unchanged objects are not written, which avoids needless updates for a list that was
          ' loaded and edited only in part.
          If ConBan.FoiAtualizado Then
            ' Rebinds each object to this instance's BancoDeDados before saving, so objects loaded
            ' through another instance still write on the connection opened in this scope.
            ConBan.DefinirBDados(BDados)
            ConBan._salvar()
          End If
        Next
        ' Reached only if every _salvar call returned without throwing. If any call throws, the
        ' scope is disposed without Complete and the whole batch is rolled back.
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      ' Also closes the connection when the scope was left by an exception.
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Saves one object in its own RequiresNew transaction. Unlike the list overload, it calls
  ''' _salvar without checking FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef ConBanBO As ConBanBO)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ' The object is rebound to this instance's database object before writing.
        ConBanBO.DefinirBDados(BDados)
        ConBanBO._salvar()
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Returns an empty ConBanBO bound to this instance's BancoDeDados after checking the inclusion
  ''' permission; nothing is written to the database.
  ''' </summary>
  Public Function Novo() As ConBanBO
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ' The Finally block still runs after this Return, so the connection is closed before the
      ' caller gets the object.
      Return New ConBanBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
  ''' <summary>
  ''' Inserts one ConBan and returns the Integer that ConBanBO._incluir produces. It runs without a
  ''' TransactionScope, so it takes part in whatever transaction the caller may already have.
  ''' </summary>
  Public Function Incluir(ByRef ConBan As ConBanBO) As Integer
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      ' Binding first makes _incluir use the connection opened just above.
      ConBan.DefinirBDados(BDados)
      ' The result is computed before Finally closes the connection.
      Return ConBan._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
  ''' <summary>
  ''' Applies the object's changes through _alterar under the change permission. Like Incluir, it
  ''' opens no TransactionScope of its own.
  ''' </summary>
  Public Sub Alterar(ByRef ConBan As ConBanBO)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ConBan.DefinirBDados(BDados)
      ' Unlike Salvar, this path always writes and runs outside any new transaction.
      ConBan._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Deletes every object in the list in one RequiresNew transaction. Unlike the list Salvar, it
  ''' does not filter by any object flag.
  ''' </summary>
  Public Sub Excluir(ByRef ConBanBO As List(Of ConBanBO), Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      ' Either all listed deletions commit together, or none commit if one throws before Complete.
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ' Each object is rebound before _excluir so the deletions share the connection opened in
        ' this scope.
        For Each ConBan As ConBanBO In ConBanBO
          ConBan.DefinirBDados(BDados)
          ConBan._excluir()
        Next
        ' Marks the transaction to commit when the Using block disposes the scope.
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Deletes one object in its own RequiresNew transaction, following the same close, reopen, bind
  ''' and complete order as the list overload.
  ''' </summary>
  Public Sub Excluir(ByRef ConBanBO As ConBanBO, Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ConBanBO.DefinirBDados(BDados)
        ConBanBO._excluir()
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Maps an operation name to one of the user's permission flags. Access is granted only when that
  ''' flag equals the string "1"; for example, "Excluir" with FlCConBanE = "0" returns False, and
  ''' the calling method then throws its own message.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim bAcessoPermitido As Boolean = False
    Dim UsuarioBO As UsuarioBO
    ' The user is loaded again on every check, through BDados, so callers must have an open
    ' connection (or already be running on one) before calling this.
    UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
    Select Case dsMetodo
      Case "Consultar"
        ' The comparison is on strings, so a flag that is Nothing or holds any other value denies
        ' access.
        bAcessoPermitido = UsuarioBO.FlCConBanC = "1"
      Case "Incluir"
        bAcessoPermitido = UsuarioBO.FlCConBanI = "1"
      Case "Alterar"
        bAcessoPermitido = UsuarioBO.FlCConBanA = "1"
      Case "Excluir"
        bAcessoPermitido = UsuarioBO.FlCConBanE = "1"
      ' This operation name is allowed for any user without reading a flag.
      Case "Impremir"
        bAcessoPermitido = True
      Case Else
        ' An unrecognized operation name throws instead of returning False, so a mistyped name in
        ' a caller fails loudly.
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select
    ' Reached only for the five recognized names.
    Return bAcessoPermitido
  End Function
  ''' <summary>
  ''' Opens the connection for the duration of the balance update and closes it afterward. No
  ''' permission check or transaction is added here.
  ''' </summary>
  Public Sub AtualizaSaldoConBan(ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal DtBaseAtualizacaoSaldo As Date)
    Try
      BDados.AbrirConexao()
      ' The Friend method does the work on the connection opened just above.
      _AtualizaSaldoConBan(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, DtBaseAtualizacaoSaldo)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
  ''' <summary>
  ''' Asks the DAL to update balances from the given base date, either for one account or for every
  ''' account of a user.
  ''' </summary>
  Friend Sub _AtualizaSaldoConBan(ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal DtBaseAtualizacaoSaldo As Date)
    Dim ConBanDAL As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
    ' Zero bank, agency and account together select the all-accounts mode. For example, (5, 0, 0,
    ' 0, d) updates every ConBan of user 5, while (5, 1, 2, 3, d) updates only that one account.
    If CdBanco = 0 AndAlso CdAgencia = 0 AndAlso CdConta = 0 Then
      Dim ConBanBOLista As List(Of ConBanBO)
      ConBanBOLista = New List(Of ConBanBO)
      ' Uses the connectionless _consultar on the already open connection and filters by user
      ' only. Its consultation permission check applies here, so a user without it cannot run the
      ' all-accounts update.
      ConBanBOLista = _consultar(0, 0, 0, 0, 0, "", CdPessoaUsuaria)
      For Each ConBanBO As ConBanBO In ConBanBOLista
        ' Each account is updated with the keys read from its own record, and all calls use the
        ' same base date.
        ConBanDAL._AtualizaSaldoConBan(BDados,
                                       ConBanBO.CdPessoaUsuaria, ConBanBO.CdBanco, ConBanBO.CdAgencia, ConBanBO.CdConta, DtBaseAtualizacaoSaldo)
      Next
    Else
      ' When any of bank, agency or account is non-zero, the codes go to the DAL exactly as
      ' passed, without checking that the account exists.
      ConBanDAL._AtualizaSaldoConBan(BDados, CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, DtBaseAtualizacaoSaldo)
    End If
  End Sub
End Class
