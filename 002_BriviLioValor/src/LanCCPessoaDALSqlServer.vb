' Reads and writes person current-account entries and their PAF checksums on SQL Server through
' ADO.NET. Each public-facing method takes its SQL text from LanCCPessoaDALSQL, builds a
' SqlCommand on the connection held by the BancoDeDados it receives, binds parameters from plain
' arguments or from a LanCCPessoaBO, and runs it. Insert, update, delete and checksum-update
' commands come from the private factories in the region at the end, which declare every parameter
' up front. Every method wraps a SqlException in ExecuteSqlException and rethrows other
' exceptions. The caller owns the connection and must have it open before any call.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' SQL Server implementation of ILanCCPessoaDAL. Across all methods, 0, Date.MinValue and Nothing
''' are treated as "no value": filters skip them and writes send DBNull.
''' </summary>
Public Class LanCCPessoaDALSqlServer
  Implements ILanCCPessoaDAL

  ''' <summary>
  ''' Returns an open reader over the entries that match the non-zero filters. The reader holds the
  ''' shared connection, so the caller must close it before running another command on that
  ''' connection, unless multiple active result sets are enabled.
  ''' </summary>
  Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal NoLancamentoCcPessoa As Integer = 0) As DbDataReader Implements ILanCCPessoaDAL._consultar
    ' The SQL text is built from the same arguments as the parameters below, so the text and the
    ' parameters must agree. A placeholder with no parameter makes SQL Server fail with an
    ' undeclared variable error.
    Dim comando As String = LanCCPessoaDALSQL._consultarSQLSelect(CdPessoa, CdPessoaUsuaria, DtLancamentoInicial, DtLancamentoFinal, NoLancamentoCcPessoa)
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    If CdPessoa <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoa", SqlDbType.Int)
        .Parameters("@CdPessoa").Value = CdPessoa
      End With
    End If
    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    ' The date range is bound only when both ends are set. An omitted optional Date is Nothing,
    ' which equals Date.MinValue. So with DtLancamentoInicial = 1 Mar and DtLancamentoFinal
    ' omitted, neither date parameter is added.
    If DtLancamentoInicial <> Date.MinValue And DtLancamentoFinal <> Date.MinValue Then
      With cmd
        .Parameters.Add("@DtLancamentoInicial", SqlDbType.DateTime)
        .Parameters.Add("@DtLancamentoFinal", SqlDbType.DateTime)
        .Parameters("@DtLancamentoInicial").Value = DtLancamentoInicial
        .Parameters("@DtLancamentoFinal").Value = DtLancamentoFinal
      End With
    End If
    If NoLancamentoCcPessoa <> 0 Then
      With cmd
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If
    Try
      Return cmd.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns a reader for the entry identified by the user person code and the entry number. Either
  ''' key is left unbound when it is zero, matching what the SQL builder receives.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As DbDataReader Implements ILanCCPessoaDAL._obter
    Dim comando As String = LanCCPessoaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLancamentoCcPessoa)
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLancamentoCcPessoa <> 0 Then
      With cmd
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If
    Try
      Return cmd.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Inserts one entry from LanCCPessoaBO. The factory declares all ten parameters, so every one
  ''' must be given a value here, even if that value is DBNull.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LanCCPessoaBO As LanCCPessoaBO) Implements ILanCCPessoaDAL._incluir
    Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
    With LanCCPessoaBO
      ' Zero codes, a Nothing history and a Date.MinValue date become SQL NULL. For example,
      ' CdPessoa = 0 is stored as NULL, not 0. The remaining fields are sent as they are unless
      ' they already hold DBNull.
      If .CdPessoa <> 0 Then cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa Else cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      If .DsHistorico IsNot Nothing Then cmd.Parameters("@Ds_Historico").Value = .DsHistorico Else cmd.Parameters("@Ds_Historico").Value = Convert.DBNull
      If .DtLancamento <> Date.MinValue Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      If Not IsDBNull(.FlDigitado) Then cmd.Parameters("@Fl_Digitado").Value = .FlDigitado Else cmd.Parameters("@Fl_Digitado").Value = Convert.DBNull
      If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      If .NoLancamentoCcPessoa <> 0 Then cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa Else cmd.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
      If Not IsDBNull(.TpLancamento) Then cmd.Parameters("@Tp_Lancamento").Value = .TpLancamento Else cmd.Parameters("@Tp_Lancamento").Value = Convert.DBNull
      If Not IsDBNull(.VlLancamento) Then cmd.Parameters("@Vl_Lancamento").Value = .VlLancamento Else cmd.Parameters("@Vl_Lancamento").Value = Convert.DBNull
      If Not IsDBNull(.VlSaldo) Then cmd.Parameters("@Vl_Saldo").Value = .VlSaldo Else cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
    End With
    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Updates one entry with the same field-to-parameter mapping as _incluir. Which row is affected
  ''' depends on the WHERE clause of the update text, which uses these same parameters.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LanCCPessoaBO As LanCCPessoaBO) Implements ILanCCPessoaDAL._alterar
    Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
    With LanCCPessoaBO
      If .CdPessoa <> 0 Then cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa Else cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      If .DsHistorico IsNot Nothing Then cmd.Parameters("@Ds_Historico").Value = .DsHistorico Else cmd.Parameters("@Ds_Historico").Value = Convert.DBNull
      If .DtLancamento <> Date.MinValue Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      If Not IsDBNull(.FlDigitado) Then cmd.Parameters("@Fl_Digitado").Value = .FlDigitado Else cmd.Parameters("@Fl_Digitado").Value = Convert.DBNull
      If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      If .NoLancamentoCcPessoa <> 0 Then cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa Else cmd.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
      If Not IsDBNull(.TpLancamento) Then cmd.Parameters("@Tp_Lancamento").Value = .TpLancamento Else cmd.Parameters("@Tp_Lancamento").Value = Convert.DBNull
      If Not IsDBNull(.VlLancamento) Then cmd.Parameters("@Vl_Lancamento").Value = .VlLancamento Else cmd.Parameters("@Vl_Lancamento").Value = Convert.DBNull
      If Not IsDBNull(.VlSaldo) Then cmd.Parameters("@Vl_Saldo").Value = .VlSaldo Else cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
    End With
    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Deletes the entry with the given user person code and entry number. Both values are always
  ''' bound, including zero, because the factory always declares both parameters.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) Implements ILanCCPessoaDAL._excluir
    Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLancamentoCcPessoa)
    cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    cmd.Parameters("@No_LancamentoCcPessoa").Value = NoLancamentoCcPessoa
    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Checks whether the entry exists by reading the first column of the first row that the query
  ''' returns.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As Boolean Implements ILanCCPessoaDAL._existe
    Dim comando As String = LanCCPessoaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLancamentoCcPessoa)
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    Dim resultado As String
    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLancamentoCcPessoa <> 0 Then
      With cmd
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If
    Try
      ' With no row, ExecuteScalar returns Nothing and CStr keeps it Nothing. The VB string
      ' comparison treats Nothing as equal to String.Empty, so the method returns False. A first
      ' column holding an empty string also yields False.
      resultado = CStr(cmd.ExecuteScalar())
      If resultado <> String.Empty Then Return True
      Return False
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns the integer value produced by the identifier query. That query takes no parameters and
  ''' its result is passed through CInt.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILanCCPessoaDAL._consultarIdentificador
    Dim comando As String = LanCCPessoaDALSQL._consultarSQLSelectIdentificador()
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    Try
      ' If the query returns no row, ExecuteScalar yields Nothing and CInt(Nothing) gives 0.
      Return CInt(cmd.ExecuteScalar())
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns the stored checksum for one entry, or 0 when the column is NULL.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As Integer Implements ILanCCPessoaDAL._obterNoCheckSum
    Dim comando As String = LanCCPessoaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLancamentoCcPessoa)
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLancamentoCcPessoa <> 0 Then
      With cmd
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If
    Try
      ' The DBNull check comes first because CInt cannot convert DBNull.Value. A NULL checksum
      ' maps to 0.
      If IsDBNull(cmd.ExecuteScalar()) Then Return 0
      Return CInt(cmd.ExecuteScalar())
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Recomputes and stores the checksum of a single entry, using only CdPessoa, DtLancamento and
  ''' NoLancamentoCcPessoa from the BO. The other BO fields are ignored.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanCCPessoaBO As LanCCPessoaBO) Implements ILanCCPessoaDAL._atualizarCheckSumDeRegistroPAF
    Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
    With LanCCPessoaBO
      ' Uses the same NULL mapping as the insert, so a zero code or a Date.MinValue date is sent
      ' as NULL.
      If .CdPessoa <> 0 Then cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa Else cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      If .DtLancamento <> Date.MinValue Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      If .NoLancamentoCcPessoa <> 0 Then cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa Else cmd.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
    End With
    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Runs the table-wide checksum update. The command takes no parameters.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILanCCPessoaDAL._atualizarCheckSumDeTabelaPAF
    Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Reports the table checksum as valid only when the validation query returns 0.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILanCCPessoaDAL._validarCheckSumDeTabelaPAF
    Dim comando As String = LanCCPessoaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    Dim valido As Boolean = False
    Try
      ' The scalar is compared with 0 through late binding. For example, a result of 3 leaves
      ' valido False, and a result of 0 sets it to True.
      If cmd.ExecuteScalar() = 0 Then valido = True
      Return valido
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Validates one entry's checksum using the same three key fields as
  ''' _atualizarCheckSumDeRegistroPAF. The result is True only when the query returns 0.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanCCPessoaBO As LanCCPessoaBO) As Boolean Implements ILanCCPessoaDAL._validarCheckSumDeRegistroPAF
    Dim comando As String = LanCCPessoaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    Dim valido As Boolean
    ' These parameters are declared here rather than in a factory, so all three always exist and
    ' receive either a value or DBNull.
    cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int)
    cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime)
    cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int)
    With LanCCPessoaBO
      If .CdPessoa <> 0 Then cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa Else cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      If .DtLancamento <> Date.MinValue Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      If .NoLancamentoCcPessoa <> 0 Then cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa Else cmd.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
    End With
    Try
      If cmd.ExecuteScalar() = 0 Then valido = True
      Return valido
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns a reader over the account entries linked to a receipt for a user person code. Unlike
  ''' _consultar, the SQL text is built without arguments, so it does not vary with which filters
  ''' are zero.
  ''' </summary>
  Private Function _consultarLancamentoContaCorreteReceita(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoReceita As Integer) As DbDataReader Implements ILanCCPessoaDAL._consultarLancamentoContaCorreteReceita
    Dim comando As String = LanCCPessoaDALSQL._consultarLancamentoContaCorreteReceitaSQL()
    Dim cmd As New SqlCommand(comando, BDados.Conexao)
    ' A zero code or receipt number leaves its parameter undeclared. This works only if the fixed
    ' text does not need that parameter.
    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoReceita <> 0 Then
      With cmd
        .Parameters.Add("@NoReceita", SqlDbType.Int)
        .Parameters("@NoReceita").Value = NoReceita
      End With
    End If
    Try
      Return cmd.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

#Region "Métodos exclusivos deste SGBD"
  ''' <summary>
  ''' Builds the insert command with all ten parameters declared and no values set. _incluir must
  ''' assign every value before executing.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
    Dim comando As String = LanCCPessoaDALSQL._consultarSQLInsert()
    Dim cmd As New SqlCommand(comando, conexao)
    ' The fourth argument names a source column, which is used only by DataAdapter updates. Here
    ' values are assigned directly, so it has no effect on execution.
    cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    ' For VarChar, Size is the maximum length sent. SqlClient truncates longer values, so a
    ' 70-character history is stored as its first 60 characters.
    cmd.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 60, "Ds_Historico")
    cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    cmd.Parameters.Add("@Fl_Digitado", SqlDbType.Bit, 6, "Fl_Digitado")
    cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    cmd.Parameters.Add("@Tp_Lancamento", SqlDbType.Int, 10, "Tp_Lancamento")
    cmd.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
    cmd.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
    Return cmd
  End Function

  ''' <summary>
  ''' Builds the update command with the same ten parameter names and types as the insert. _alterar
  ''' fills them in the same way.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
    Dim comando As String = LanCCPessoaDALSQL._consultarSQLUpdate()
    Dim cmd As New SqlCommand(comando, conexao)
    cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    cmd.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 60, "Ds_Historico")
    cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    cmd.Parameters.Add("@Fl_Digitado", SqlDbType.Bit, 6, "Fl_Digitado")
    cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    cmd.Parameters.Add("@Tp_Lancamento", SqlDbType.Int, 10, "Tp_Lancamento")
    cmd.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
    cmd.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
    Return cmd
  End Function

  ''' <summary>
  ''' Builds the delete command with both key parameters declared. The key arguments are accepted
  ''' but not used here, because _excluir assigns the values afterwards.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As DbCommand
    Dim comando As String = LanCCPessoaDALSQL._consultarSQLDelete()
    Dim cmd As New SqlCommand(comando, conexao)
    cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    Return cmd
  End Function

  ''' <summary>
  ''' Builds the single-entry checksum update command with three key parameters.
  ''' _atualizarCheckSumDeRegistroPAF fills them.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
    Dim comando As String = LanCCPessoaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
    Dim cmd As New SqlCommand(comando, conexao)
    cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    Return cmd
  End Function

  ''' <summary>
  ''' Builds the table-wide checksum update command, which has no parameters.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
    Dim comando As String = LanCCPessoaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    Dim cmd As New SqlCommand(comando, conexao)
    Return cmd
  End Function
#End Region

End Class
