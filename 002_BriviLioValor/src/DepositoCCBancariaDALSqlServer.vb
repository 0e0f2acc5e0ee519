' Reads, writes and checksums deposit records in SQL Server through ADO.NET SqlCommand objects,
' all built on the connection exposed by BancoDeDados.Conexao. Each method takes its SQL text from
' DepositoCCBancariaDALSQL, binds parameters by name, then executes: reads hand back an open
' DbDataReader or a scalar, writes run ExecuteNonQuery. Insert and update copy every field of a
' DepositoCCBancariaBO into a command prepared by a private factory, turning default values into
' database NULL. The checksum group updates and validates a checksum per record and per table. No
' code here opens, closes or commits the connection, so it must already be open, and any
' transaction is the caller's.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Every method is Private and reachable only through IDepositoCCBancariaDAL, whose members it
''' implements one by one.
''' </summary>
Public Class DepositoCCBancariaDALSqlServer
  Implements IDepositoCCBancariaDAL

#Region "GETs Propriedades"
#Region "_consultar"
  ''' <summary>
  ''' Builds a filtered SELECT and returns its reader; a zero or default argument means "no filter
  ''' on this column", so callers pass only what they want to narrow by.
  ''' </summary>
  Private Function _consultar(ByRef BDados As BancoDeDados,
    Optional ByVal CdDepositoCCBancaria As Integer = 0,
    Optional ByVal CdPessoaUsuaria As Integer = 0,
    Optional ByVal DtLanPrevistoInicial As Date = Nothing,
    Optional ByVal DtLanPrevistoFinal As Date = Nothing,
    Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
    Optional ByVal NoLanCcBancaria As Integer = 0,
    Optional ByVal CdConta As Integer = 0,
    Optional ByVal VlCheque As Decimal = 0,
    Optional ByVal VlDinheiro As Decimal = 0
    ) As DbDataReader Implements IDepositoCCBancariaDAL._consultar

    ' The builder receives the same arguments as the binding below, so the placeholders in the
    ' text and the parameters bound here must agree; a placeholder referenced without a bound
    ' value fails at execution.
    Dim _consultarStr As String = DepositoCCBancariaDALSQL._consultarSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria, DtLanPrevistoInicial, DtLanPrevistoFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, CdConta, VlCheque, VlDinheiro)

    ' cria o comando
    Dim _consultarCmd As New SqlCommand(_consultarStr, BDados.Conexao)

    ' insere os parametros
    If CdDepositoCCBancaria <> 0 Then
      ' Query parameters use names without the underscore (for example @CdDepositoCCBancaria),
      ' unlike the insert/update/delete commands, which use @Cd_DepositoCCBancaria; a value of 0
      ' binds nothing.
      With _consultarCmd
        .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
        .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
      End With
    End If
    If CdPessoaUsuaria <> 0 Then
      With _consultarCmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    ' The range is bound only when both ends differ from Date's default; And evaluates both sides,
    ' so passing just the start date binds neither parameter.
    If DtLanPrevistoInicial <> Nothing And DtLanPrevistoFinal <> Nothing Then
      With _consultarCmd
        .Parameters.Add("@DtLanPrevistoInicial", SqlDbType.[Date])
        .Parameters.Add("@DtLanPrevistoFinal", SqlDbType.[Date])
        .Parameters("@DtLanPrevistoInicial").Value = DtLanPrevistoInicial
        .Parameters("@DtLanPrevistoFinal").Value = DtLanPrevistoFinal
      End With
    End If

    If NoLancamentoCaixaGeral <> 0 Then
      With _consultarCmd
        .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
        .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
      End With
    End If

    If NoLanCcBancaria <> 0 Then
      With _consultarCmd
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    ' The caller owns the returned reader and must close it; SqlClient allows one open reader per
    ' connection unless multiple active result sets are enabled.
    Try
      ' retorna o DbDataReader
      Return CType(_consultarCmd.ExecuteReader, DbDataReader)
    Catch excptError As Data.SqlClient.SqlException
      ' SQL Server errors are rethrown as ExecuteSqlException with a message built from the
      ' failing command and the error, and the original SqlException as inner exception; other
      ' exceptions propagate.
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_consultarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function
#End Region '_consultar
#Region "_obter"
  ''' <summary>
  ''' Fetches the record for one deposit code and user code pair as an open reader; the same rules
  ''' on zero arguments and reader ownership apply as in _consultar.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados,
    ByRef CdDepositoCCBancaria As Integer,
    ByRef CdPessoaUsuaria As Integer
    ) As DbDataReader Implements IDepositoCCBancariaDAL._obter

    ' The key values reach the builder as well as the binding, so a zero key must also leave its
    ' placeholder out of the text.
    Dim _obterStr As String = DepositoCCBancariaDALSQL._obterSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria)

    ' cria o comando
    Dim _obterCmd As New SqlCommand(_obterStr, BDados.Conexao)

    ' insere os parametros
    If CdDepositoCCBancaria <> 0 Then
      With _obterCmd
        .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
        .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
      End With
    End If
    If CdPessoaUsuaria <> 0 Then
      With _obterCmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    ' An empty result is a reader with no rows, not an exception; the caller tests Read.
    Try
      ' retorna o DbDataReader
      Return CType(_obterCmd.ExecuteReader, DbDataReader)
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_obterCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function
#End Region '_obter
#End Region 'Propriedades

  ''' <summary>
  ''' Inserts one deposit: every BO field goes into the command from _consultarComandoIncluir, which
  ''' already declares each parameter, so only values are set here.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DepositoCCBancariaBO As DepositoCCBancariaBO) Implements IDepositoCCBancariaDAL._incluir

    ' define o objeto comando
    Dim _incluirCmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

    'define o objeto BO
    With DepositoCCBancariaBO

      ' define os parâmetros
      If .CdAgencia <> Nothing Then
        ' Comparing with Nothing tests for the type's default, so a numeric property holding 0 (or
        ' a Date holding its minimum value) is stored as NULL rather than as that value; for
        ' example CdAgencia = 0 writes NULL.
        _incluirCmd.Parameters("@Cd_Agencia").Value = .CdAgencia
      Else
        _incluirCmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
      End If
      If .CdBanco <> Nothing Then
        _incluirCmd.Parameters("@Cd_Banco").Value = .CdBanco
      Else
        _incluirCmd.Parameters("@Cd_Banco").Value = Convert.DBNull
      End If
      If .CdConta <> Nothing Then
        _incluirCmd.Parameters("@Cd_Conta").Value = .CdConta
      Else
        _incluirCmd.Parameters("@Cd_Conta").Value = Convert.DBNull
      End If
      If .CdDepositoCCBancaria <> Nothing Then
        _incluirCmd.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
      Else
        _incluirCmd.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        _incluirCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _incluirCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .DtLanPrevisto <> Nothing Then
        _incluirCmd.Parameters("@Dt_LanPrevisto").Value = .DtLanPrevisto
      Else
        _incluirCmd.Parameters("@Dt_LanPrevisto").Value = Convert.DBNull
      End If
      ' These fields are tested with IsDBNull instead, so only DBNull.Value becomes NULL; a zero
      ' or False is written as is, which lets a zero amount reach the table.
      If IsDBNull(.IcSincronizado) = False Then
        _incluirCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        _incluirCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NoLancamentoCaixaGeral <> Nothing Then
        _incluirCmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
      Else
        _incluirCmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> Nothing Then
        _incluirCmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        _incluirCmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
      If IsDBNull(.VlDepositoEmCheque) = False Then
        _incluirCmd.Parameters("@Vl_DepositoEmCheque").Value = .VlDepositoEmCheque
      Else
        _incluirCmd.Parameters("@Vl_DepositoEmCheque").Value = Convert.DBNull
      End If
      If IsDBNull(.VlDepositoEmDinheiro) = False Then
        _incluirCmd.Parameters("@Vl_DepositoEmDinheiro").Value = .VlDepositoEmDinheiro
      Else
        _incluirCmd.Parameters("@Vl_DepositoEmDinheiro").Value = Convert.DBNull
      End If
      If .IdLancamento <> Nothing Then
        _incluirCmd.Parameters("@Id_Lancamento").Value = .IdLancamento
      Else
        _incluirCmd.Parameters("@Id_Lancamento").Value = Convert.DBNull
      End If
      If .DtMovimento <> Nothing Then
        _incluirCmd.Parameters("@Dt_Movimento").Value = .DtMovimento
      Else
        _incluirCmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
      End If

    End With

    ' One INSERT runs per call; the statement itself comes from _consultarSQLInsert.
    Try
      ' executa a instrução INSERT
      _incluirCmd.ExecuteNonQuery()
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_incluirCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Sub

  ''' <summary>
  ''' Updates one deposit with the same field-to-parameter mapping as _incluir, through the command
  ''' from _consultarComandoAtualizar.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DepositoCCBancariaBO As DepositoCCBancariaBO) Implements IDepositoCCBancariaDAL._alterar
    ' define o objeto comando
    Dim _alterarCmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

    'define o objeto BO
    With DepositoCCBancariaBO

      ' define os parâmetros
      If .CdAgencia <> Nothing Then
        ' The names set here must match those declared in _consultarComandoAtualizar exactly;
        ' looking up a name that was never added raises an exception before anything executes.
        _alterarCmd.Parameters("@Cd_Agencia").Value = .CdAgencia
      Else
        _alterarCmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
      End If
      If .CdBanco <> Nothing Then
        _alterarCmd.Parameters("@Cd_Banco").Value = .CdBanco
      Else
        _alterarCmd.Parameters("@Cd_Banco").Value = Convert.DBNull
      End If
      If .CdConta <> Nothing Then
        _alterarCmd.Parameters("@Cd_Conta").Value = .CdConta
      Else
        _alterarCmd.Parameters("@Cd_Conta").Value = Convert.DBNull
      End If
      If .CdDepositoCCBancaria <> Nothing Then
        _alterarCmd.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
      Else
        _alterarCmd.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        _alterarCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _alterarCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .DtLanPrevisto <> Nothing Then
        _alterarCmd.Parameters("@Dt_LanPrevisto").Value = .DtLanPrevisto
      Else
        _alterarCmd.Parameters("@Dt_LanPrevisto").Value = Convert.DBNull
      End If
      ' As in _incluir, only DBNull.Value becomes NULL for the flag and the two amounts, while the
      ' others treat their default value as missing.
      If IsDBNull(.IcSincronizado) = False Then
        _alterarCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        _alterarCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NoLancamentoCaixaGeral <> Nothing Then
        _alterarCmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
      Else
        _alterarCmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> Nothing Then
        _alterarCmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        _alterarCmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
      If IsDBNull(.VlDepositoEmCheque) = False Then
        _alterarCmd.Parameters("@Vl_DepositoEmCheque").Value = .VlDepositoEmCheque
      Else
        _alterarCmd.Parameters("@Vl_DepositoEmCheque").Value = Convert.DBNull
      End If
      If IsDBNull(.VlDepositoEmDinheiro) = False Then
        _alterarCmd.Parameters("@Vl_DepositoEmDinheiro").Value = .VlDepositoEmDinheiro
      Else
        _alterarCmd.Parameters("@Vl_DepositoEmDinheiro").Value = Convert.DBNull
      End If
      If .IdLancamento <> Nothing Then
        _alterarCmd.Parameters("@Id_Lancamento").Value = .IdLancamento
      Else
        _alterarCmd.Parameters("@Id_Lancamento").Value = Convert.DBNull
      End If
      If .DtMovimento <> Nothing Then
        _alterarCmd.Parameters("@Dt_Movimento").Value = .DtMovimento
      Else
        _alterarCmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
      End If

    End With

    ' Which row changes depends on the WHERE clause in _consultarSQLUpdate; the key values travel
    ' as ordinary parameters alongside the data.
    Try
      ' executa a instrução Update
      _alterarCmd.ExecuteNonQuery()
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_alterarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Sub

  ''' <summary>
  ''' Deletes by deposit code and user code; the keys passed to the command factory are only
  ''' declared there, and their values are set here.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) Implements IDepositoCCBancariaDAL._excluir
    ' define o objeto comando
    Dim _excluirCmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdDepositoCCBancaria, CdPessoaUsuaria)

    ' define os parâmetros
    _excluirCmd.Parameters("@Cd_DepositoCCBancaria").Value = CdDepositoCCBancaria
    ' Unlike insert and update, the keys are bound unchanged, so a zero is sent as 0, not as NULL.
    _excluirCmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    Try
      ' executa a instrução DELETE
      _excluirCmd.ExecuteNonQuery()
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_excluirCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Sub

  ''' <summary>
  ''' Reports whether a record exists for the key pair by reading the first column of the first row
  ''' of the existence query.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados,
    ByRef CdDepositoCCBancaria As Integer,
    ByRef CdPessoaUsuaria As Integer
    ) As Boolean Implements IDepositoCCBancariaDAL._existe

    Dim _existeStr As String = DepositoCCBancariaDALSQL._existeSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria)

    ' cria o comando
    Dim _existeCmd As New SqlCommand(_existeStr, BDados.Conexao)

    ' insere os parametros
    If CdDepositoCCBancaria <> 0 Then
      With _existeCmd
        .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
        .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
      End With
    End If
    If CdPessoaUsuaria <> 0 Then
      With _existeCmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    Dim _retSTR As String

    Try
      ' ExecuteScalar returns Nothing when no row comes back.
      _retSTR = _existeCmd.ExecuteScalar
      ' Under VB string comparison Nothing equals String.Empty, so no row gives False, and any
      ' non-empty first value gives True.
      If _retSTR <> String.Empty Then
        Return True
      Else
        Return False
      End If
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_existeCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function
  ''' <summary>
  ''' Returns the scalar from the identifier query converted to Integer, presumably the value a
  ''' caller uses for a new record's code before _incluir; the query text lives in
  ''' _consultarSQLSelectIdentificador.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDepositoCCBancariaDAL._consultarIdentificador

    ' define o objeto consultar
    Dim _consultarStr As String = DepositoCCBancariaDALSQL._consultarSQLSelectIdentificador()

    ' cria o comando
    Dim consultarCmd As New SqlCommand(_consultarStr, BDados.Conexao)

    Try
      Return consultarCmd.ExecuteScalar
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(consultarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function

#Region "Progress-LEGADO"
  ''' <summary>
  ''' Reads the stored checksum for one deposit, returning 0 when the column is NULL.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
    ByRef CdDepositoCCBancaria As Integer,
    ByRef CdPessoaUsuaria As Integer
    ) As Integer Implements IDepositoCCBancariaDAL._obterNoCheckSum

    Dim _obterStr As String = DepositoCCBancariaDALSQL._obterNoCheckSumSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria)

    ' cria o comando
    Dim _obterCmd As New SqlCommand(_obterStr, BDados.Conexao)

    ' insere os parametros
    If CdDepositoCCBancaria <> 0 Then
      With _obterCmd
        .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
        .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
      End With
    End If
    If CdPessoaUsuaria <> 0 Then
      With _obterCmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    Try
      ' The query runs once for the NULL test and again for the returned value, so both executions
      ' must see the same row.
      If IsDBNull(_obterCmd.ExecuteScalar) Then
        Return 0
      Else
        Return _obterCmd.ExecuteScalar
      End If
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_obterCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function

  ''' <summary>
  ''' Updates the checksum of a single record identified by the BO's deposit code and user code;
  ''' other BO fields are not used.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
    ByRef DepositoCCBancariaBO As DepositoCCBancariaBO
    ) Implements IDepositoCCBancariaDAL._atualizarCheckSumDeRegistroPAF

    ' define o objeto comando
    Dim _alterarCmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

    'define o objeto BO
    With DepositoCCBancariaBO

      ' define os parâmetros
      If .CdDepositoCCBancaria <> Nothing Then
        ' A key equal to its default is sent as NULL, following the same rule as in _incluir.
        _alterarCmd.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
      Else
        _alterarCmd.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        _alterarCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _alterarCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

    End With

    Try
      ' executa a instrução Update
      _alterarCmd.ExecuteNonQuery()
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_alterarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Sub

  ''' <summary>
  ''' Updates the table-level checksum with a parameterless statement, so one call covers the whole
  ''' table.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IDepositoCCBancariaDAL._atualizarCheckSumDeTabelaPAF
    ' define o objeto comando
    Dim _alterarCmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

    Try
      ' executa a instrução Update
      _alterarCmd.ExecuteNonQuery()
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_alterarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Sub

  ''' <summary>
  ''' Reports True when the table checksum check returns 0; any other scalar gives False.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IDepositoCCBancariaDAL._validarCheckSumDeTabelaPAF
    Dim _consultarStr As String = DepositoCCBancariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

    ' cria o comando
    Dim _consultarCmd As New SqlCommand(_consultarStr, BDados.Conexao)
    Dim _Resultado As Boolean = False
    Try
      ' The scalar is compared with 0 under late binding; for example a result of 0 sets True and
      ' a result of 3 leaves False.
      If _consultarCmd.ExecuteScalar = 0 Then
        _Resultado = True
      End If
      Return _Resultado
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_consultarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function

  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
    ByRef DepositoCCBancariaBO As DepositoCCBancariaBO
    ) As Boolean Implements IDepositoCCBancariaDAL._validarCheckSumDeRegistroPAF
    Dim _consultarStr As String = DepositoCCBancariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

    ' cria o comando
    Dim _consultarCmd As New SqlCommand(_consultarStr, BDados.Conexao)
    ' Starts as False by default, so only a zero scalar turns it True.
    Dim _Resultado As Boolean
    ' insere os parametros
    _consultarCmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
    _consultarCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    ' Parameters are declared in this method instead of a factory, with the underscore names the
    ' checksum statements use.
    With DepositoCCBancariaBO
      If .CdDepositoCCBancaria <> Nothing Then
        _consultarCmd.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
      Else
        _consultarCmd.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        _consultarCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _consultarCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
    End With

    Try
      ' Same rule as the table check: 0 from the query means the record checksum is valid.
      If _consultarCmd.ExecuteScalar = 0 Then
        _Resultado = True
      End If
      Return _Resultado
    Catch excptError As Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_consultarCmd, excptError), excptError)
    Catch excpt As Exception
      Throw excpt
    End Try

  End Function

  ''' <summary>
  ''' Retorna o comando utilizado para a inclusão de um novo registro
  ''' </summary>
  ''' <returns>DbCommand</returns>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
    'Instrução de inserção
    Dim _SQLStr As String = DepositoCCBancariaDALSQL._consultarSQLInsert()

    ' instaciando o comando incluir
    Dim _incluirSQLCmd As New SqlCommand(_SQLStr, conexao)

    ' declara os parâmetros

    _incluirSQLCmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
    ' The fourth argument is the source column, used only when a data adapter maps rows; here
    ' values are always assigned by hand.
    _incluirSQLCmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
    _incluirSQLCmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
    _incluirSQLCmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
    _incluirSQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _incluirSQLCmd.Parameters.Add("@Dt_LanPrevisto", SqlDbType.[Date], 10, "Dt_LanPrevisto")
    _incluirSQLCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    _incluirSQLCmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
    _incluirSQLCmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
    _incluirSQLCmd.Parameters.Add("@Vl_DepositoEmCheque", SqlDbType.[Decimal], 15, "Vl_DepositoEmCheque")
    _incluirSQLCmd.Parameters.Add("@Vl_DepositoEmDinheiro", SqlDbType.[Decimal], 15, "Vl_DepositoEmDinheiro")
    ' Id_Lancamento is declared as VarChar with size 10, so a longer string is cut to ten
    ' characters by the parameter before it reaches the server.
    _incluirSQLCmd.Parameters.Add("@Id_Lancamento", SqlDbType.VarChar, 10, "Id_Lancamento")
    _incluirSQLCmd.Parameters.Add("@Dt_Movimento", SqlDbType.[Date], 15, "Dt_Movimento")

    ' retorna o comando
    Return _incluirSQLCmd
  End Function

  ''' <summary>
  ''' Retorna o comando utilizado para a atualização de um registro
  ''' </summary>
  ''' <returns>DbCommand</returns>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
    'Instrução de alteração
    Dim _SQLStr As String = DepositoCCBancariaDALSQL._consultarSQLUpdate()

    ' instaciando o comando alterar
    Dim _atualizarSQLCmd As New SqlCommand(_SQLStr, conexao)

    ' declara os parâmetros

    _atualizarSQLCmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
    ' This list repeats the insert factory's parameters one for one; adding a column means
    ' changing both factories, both value-mapping methods and the SQL builders.
    _atualizarSQLCmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
    _atualizarSQLCmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
    _atualizarSQLCmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
    _atualizarSQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _atualizarSQLCmd.Parameters.Add("@Dt_LanPrevisto", SqlDbType.[Date], 10, "Dt_LanPrevisto")
    _atualizarSQLCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    _atualizarSQLCmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
    _atualizarSQLCmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
    _atualizarSQLCmd.Parameters.Add("@Vl_DepositoEmCheque", SqlDbType.[Decimal], 15, "Vl_DepositoEmCheque")
    _atualizarSQLCmd.Parameters.Add("@Vl_DepositoEmDinheiro", SqlDbType.[Decimal], 15, "Vl_DepositoEmDinheiro")
    _atualizarSQLCmd.Parameters.Add("@Id_Lancamento", SqlDbType.VarChar, 10, "Id_Lancamento")
    _atualizarSQLCmd.Parameters.Add("@Dt_Movimento", SqlDbType.[Date], 15, "Dt_Movimento")

    ' retorna o comando
    Return _atualizarSQLCmd
  End Function

  ''' <summary>
  ''' Retorna o comando utilizado para a exclusão de um registro
  ''' </summary>
  ''' <returns>DbCommand</returns>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
    'Instrução de exclusão
    Dim _SQLStr As String = DepositoCCBancariaDALSQL._consultarSQLDelete()

    ' instaciando o comando excluir
    Dim _excluirSQLCmd As New SqlCommand(_SQLStr, conexao)

    ' declara os parâmetros

    _excluirSQLCmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
    ' Only the two key parameters exist; _excluir fills their values.
    _excluirSQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

    ' retorna o comando
    Return _excluirSQLCmd
  End Function

  ''' <summary>
  ''' Builds the per-record checksum update with the two key parameters that
  ''' _atualizarCheckSumDeRegistroPAF fills.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
    Dim _SQLStr As String = DepositoCCBancariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

    Dim _incluirSQLCmd As New SqlCommand(_SQLStr, conexao)

    ' declara os parâmetros

    _incluirSQLCmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
    _incluirSQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

    ' retorna o comando
    Return _incluirSQLCmd
  End Function

  ''' <summary>
  ''' Wraps the table checksum update in a command with no parameters, as its statement takes none.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
    'Instrução de alteração
    Dim _SQLStr As String = DepositoCCBancariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

    ' instaciando o comando alterar
    Dim _atualizarSQLCmd As New SqlCommand(_SQLStr, conexao)

    ' retorna o comando
    Return _atualizarSQLCmd
  End Function

#End Region

End Class
