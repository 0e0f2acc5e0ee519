' Runs the SQL Server reads, writes and checksum commands for rows keyed by CdFuncionario,
' CdPessoaUsuaria and DtPonto, and implements IPontoFuncionarioDAL with private members. All SQL
' text comes from PontoFuncionarioDALSQL, and every command runs on the connection held by the
' caller's BancoDeDados. This class never opens or closes that connection, and never starts a
' transaction. Filtering reads pass the same key values to the SQL generator and to the parameter
' code, so the two must agree on which keys are present. Write commands come from builder
' functions at the end, which declare every parameter before the values are copied from a
' PontoFuncionarioBO. Every SqlException is rethrown as an ExecuteSqlException.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class PontoFuncionarioDALSqlServer
       Implements IPontoFuncionarioDAL


#Region ".  CONSULTAR IMPLEMENTADO  ."

       ''' <summary>
       ''' Returns an open reader over the rows that match whichever keys are given. A zero code or
       ''' a Nothing date means "do not filter on this key". The caller owns the reader and must
       ''' close it before running another command on the same connection, unless that connection
       ''' allows several active result sets.
       ''' </summary>
       Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdFuncionario As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional DtPonto As Date = Nothing) As Data.Common.DbDataReader Implements IPontoFuncionarioDAL._consultar

           Dim strSql As String
           Dim cmm As SqlCommand

           ' The generator gets the same three values that decide, below, which parameters are
           ' added. The SQL it returns must therefore mention @CdFuncionario, @CdPessoaUsuaria and
           ' @DtPonto only for keys that are non-zero or set, or the query fails with an
           ' undeclared or unused parameter.
           strSql = PontoFuncionarioDALSQL._consultarSQLSelect(CdFuncionario, CdPessoaUsuaria, DtPonto)
           cmm = New SqlCommand(strSql, BDados.Conexao)

           ' Each parameter is added only when its key was supplied. For example, CdFuncionario =
           ' 5, CdPessoaUsuaria = 0 and DtPonto = Nothing declares only @CdFuncionario = 5.
           If CdFuncionario <> 0 Then
               With cmm
                  .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                  .Parameters("@CdFuncionario").Value = CdFuncionario
               End With
           End If
           If CdPessoaUsuaria <> 0 Then
               With cmm
                  .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                  .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If
           ' For a Date, Nothing is the default value (midnight of 1 January, year 1), so this
           ' test skips a date that was left unset.
           If DtPonto <> Nothing Then
               With cmm
                  .Parameters.Add("@DtPonto", SqlDbType.DateTime)
                  .Parameters("@DtPonto").Value = DtPonto
               End With
           End If

           ' Nothing is read here; the reader is handed back while it is still positioned before
           ' the first row.
           Try
               Return cmm.ExecuteReader()
           Catch err As SqlException
               ' The new exception carries a message that ParaString.MergeSqlEParametro builds
               ' from the failing command and the SQL error, and it keeps the SqlException as its
               ' inner exception.
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               ' Non-SQL failures, such as a closed connection, pass through unchanged.
               Throw ex
           End Try

       End Function
#End Region

#Region ".  OBTER IMPLEMENTADO  ."

       ''' <summary>
       ''' Works like _consultar, but takes its SQL from _obterSQLSelect. It uses the same
       ''' optional-key rule: zero codes and a Nothing date add no parameter. It also returns an
       ''' open reader that the caller must close.
       ''' </summary>
       Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, _
                          ByRef CdPessoaUsuaria As Integer, ByRef DtPonto As Date) As Data.Common.DbDataReader Implements IPontoFuncionarioDAL._obter

           Dim strSql As String
           Dim cmm As SqlCommand

           ' The key values decide which placeholders the generated SQL contains, so the
           ' conditional parameter blocks below must stay in step with _obterSQLSelect.
           strSql = PontoFuncionarioDALSQL._obterSQLSelect(CdFuncionario, CdPessoaUsuaria, DtPonto)
           cmm = New SqlCommand(strSql, BDados.Conexao)

           If CdFuncionario <> 0 Then
               With cmm
                  .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                  .Parameters("@CdFuncionario").Value = CdFuncionario
               End With
           End If
           If CdPessoaUsuaria <> 0 Then
               With cmm
                  .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                  .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If
           If DtPonto <> Nothing Then
               With cmm
                  .Parameters.Add("@DtPonto", SqlDbType.DateTime)
                  .Parameters("@DtPonto").Value = DtPonto
               End With
           End If

           Try
               Return cmm.ExecuteReader()
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Function
#End Region

#Region ".  INCLUIR IMPLEMENTADO  ."

       ''' <summary>
       ''' Inserts one row built from the business object. The command comes from
       ''' _consultarComandoIncluir, whose fourteen parameters already exist, so each block below
       ''' only assigns a value. If a name is not declared there, the indexer lookup fails.
       ''' </summary>
       Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO) Implements IPontoFuncionarioDAL._incluir

           Dim cmm As Data.Common.DbCommand
           cmm = _consultarComandoIncluir(BDados.Conexao)

           ' The key codes and dates use 0 and Nothing to mean "empty" and are sent as NULL. For
           ' example, CdPessoaUsuaria = 0 stores NULL in Cd_PessoaUsuaria, not 0.
           With PontoFuncionarioBO

               If Not .CdFuncionario = 0 Then
                  cmm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
               Else
                  cmm.Parameters("@Cd_Funcionario").Value = Convert.DBNull
               End If

               If Not .CdPessoaUsuaria = 0 Then
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
               Else
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
               End If

               ' Each unset date (Date default) becomes DBNull rather than the year-1 value, which
               ' is below the range that a SQL Server DateTime column accepts.
               If Not .DtEntrada1 = Nothing Then
                  cmm.Parameters("@Dt_Entrada1").Value = .DtEntrada1
               Else
                  cmm.Parameters("@Dt_Entrada1").Value = Convert.DBNull
               End If

               If Not .DtEntrada2 = Nothing Then
                  cmm.Parameters("@Dt_Entrada2").Value = .DtEntrada2
               Else
                  cmm.Parameters("@Dt_Entrada2").Value = Convert.DBNull
               End If

               If Not .DtPonto = Nothing Then
                  cmm.Parameters("@Dt_Ponto").Value = .DtPonto
               Else
                  cmm.Parameters("@Dt_Ponto").Value = Convert.DBNull
               End If

               If Not .DtSaida1 = Nothing Then
                  cmm.Parameters("@Dt_Saida1").Value = .DtSaida1
               Else
                  cmm.Parameters("@Dt_Saida1").Value = Convert.DBNull
               End If

               If Not .DtSaida2 = Nothing Then
                  cmm.Parameters("@Dt_Saida2").Value = .DtSaida2
               Else
                  cmm.Parameters("@Dt_Saida2").Value = Convert.DBNull
               End If

               ' The flag and the minute counts are tested with IsDBNull instead of a zero check.
               ' A value of 0 in these fields is therefore written as 0, not as NULL.
               If Not IsDBNull(.IcSincronizado) Then
                  cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
               Else
                  cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
               End If

               If Not IsDBNull(.NoProximoAndamento) Then
                  cmm.Parameters("@No_ProximoAndamento").Value = .NoProximoAndamento
               Else
                  cmm.Parameters("@No_ProximoAndamento").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosDevidosNaEscala) Then
                  cmm.Parameters("@Qt_MinutosDevidosNaEscala").Value = .QtMinutosDevidosNaEscala
               Else
                  cmm.Parameters("@Qt_MinutosDevidosNaEscala").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosIntervaloDiluido) Then
                  cmm.Parameters("@Qt_MinutosIntervaloDiluido").Value = .QtMinutosIntervaloDiluido
               Else
                  cmm.Parameters("@Qt_MinutosIntervaloDiluido").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosPermanenciaEmpresa) Then
                  cmm.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = .QtMinutosPermanenciaEmpresa
               Else
                  cmm.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosTrabalhado) Then
                  cmm.Parameters("@Qt_MinutosTrabalhado").Value = .QtMinutosTrabalhado
               Else
                  cmm.Parameters("@Qt_MinutosTrabalhado").Value = Convert.DBNull
               End If

               ' Qt_SaldoParaBancoHoras is passed through as it is, so a negative balance is
               ' stored unchanged.
               If Not IsDBNull(.QtSaldoParaBancoHoras) Then
                  cmm.Parameters("@Qt_SaldoParaBancoHoras").Value = .QtSaldoParaBancoHoras
               Else
                  cmm.Parameters("@Qt_SaldoParaBancoHoras").Value = Convert.DBNull
               End If

           End With

           ' The insert runs on the caller's connection and in whatever transaction state that
           ' connection has. A duplicate key or a constraint breach surfaces as an
           ' ExecuteSqlException.
           Try
               cmm.ExecuteNonQuery()
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Sub

#End Region

#Region ".  ALTERAR IMPLEMENTADO  ."

       ''' <summary>
       ''' Updates one row using the same value mapping as _incluir: zero codes and unset dates
       ''' become NULL, and the IsDBNull-tested fields keep a 0. Which row is updated, and which
       ''' columns change, is decided by the SQL text from _consultarSQLUpdate, with the key values
       ''' taken from the same object.
       ''' </summary>
       Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO) Implements IPontoFuncionarioDAL._alterar

           Dim cmm As Data.Common.DbCommand
           ' The update command declares the same fourteen parameters as the insert, so the two
           ' must be changed together whenever a column is added.
           cmm = _consultarComandoAtualizar(BDados.Conexao)

           With PontoFuncionarioBO

               ' The key values take part in the update like any other field. A zero key becomes
               ' NULL, and the SQL text decides how a NULL key is matched.
               If Not .CdFuncionario = 0 Then
                  cmm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
               Else
                  cmm.Parameters("@Cd_Funcionario").Value = Convert.DBNull
               End If

               If Not .CdPessoaUsuaria = 0 Then
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
               Else
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
               End If

               If Not .DtEntrada1 = Nothing Then
                  cmm.Parameters("@Dt_Entrada1").Value = .DtEntrada1
               Else
                  cmm.Parameters("@Dt_Entrada1").Value = Convert.DBNull
               End If

               If Not .DtEntrada2 = Nothing Then
                  cmm.Parameters("@Dt_Entrada2").Value = .DtEntrada2
               Else
                  cmm.Parameters("@Dt_Entrada2").Value = Convert.DBNull
               End If

               If Not .DtPonto = Nothing Then
                  cmm.Parameters("@Dt_Ponto").Value = .DtPonto
               Else
                  cmm.Parameters("@Dt_Ponto").Value = Convert.DBNull
               End If

               If Not .DtSaida1 = Nothing Then
                  cmm.Parameters("@Dt_Saida1").Value = .DtSaida1
               Else
                  cmm.Parameters("@Dt_Saida1").Value = Convert.DBNull
               End If

               If Not .DtSaida2 = Nothing Then
                  cmm.Parameters("@Dt_Saida2").Value = .DtSaida2
               Else
                  cmm.Parameters("@Dt_Saida2").Value = Convert.DBNull
               End If

               If Not IsDBNull(.IcSincronizado) Then
                  cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
               Else
                  cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
               End If

               If Not IsDBNull(.NoProximoAndamento) Then
                  cmm.Parameters("@No_ProximoAndamento").Value = .NoProximoAndamento
               Else
                  cmm.Parameters("@No_ProximoAndamento").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosDevidosNaEscala) Then
                  cmm.Parameters("@Qt_MinutosDevidosNaEscala").Value = .QtMinutosDevidosNaEscala
               Else
                  cmm.Parameters("@Qt_MinutosDevidosNaEscala").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosIntervaloDiluido) Then
                  cmm.Parameters("@Qt_MinutosIntervaloDiluido").Value = .QtMinutosIntervaloDiluido
               Else
                  cmm.Parameters("@Qt_MinutosIntervaloDiluido").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosPermanenciaEmpresa) Then
                  cmm.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = .QtMinutosPermanenciaEmpresa
               Else
                  cmm.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtMinutosTrabalhado) Then
                  cmm.Parameters("@Qt_MinutosTrabalhado").Value = .QtMinutosTrabalhado
               Else
                  cmm.Parameters("@Qt_MinutosTrabalhado").Value = Convert.DBNull
               End If

               If Not IsDBNull(.QtSaldoParaBancoHoras) Then
                  cmm.Parameters("@Qt_SaldoParaBancoHoras").Value = .QtSaldoParaBancoHoras
               Else
                  cmm.Parameters("@Qt_SaldoParaBancoHoras").Value = Convert.DBNull
               End If

           End With

           ' ExecuteNonQuery's affected-row count is discarded, so updating a row that does not
           ' exist completes without error.
           Try
               cmm.ExecuteNonQuery()
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Sub

#End Region

#Region ".  EXCLUIR IMPLEMENTADO  ."

       ''' <summary>
       ''' Deletes the row or rows matched by the three key values. Unlike the insert and update
       ''' paths, zero codes and a Nothing date are sent as they are, not turned into NULL.
       ''' </summary>
       Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, _
                           ByRef CdPessoaUsuaria As Integer, ByRef DtPonto As Date) Implements IPontoFuncionarioDAL._excluir

           Dim cmm As Data.Common.DbCommand
           ' The builder declares the three parameters. The values are assigned here, after the
           ' command is returned.
           cmm = _consultarComandoExcluir(BDados.Conexao, CdFuncionario, CdPessoaUsuaria, DtPonto)


           cmm.Parameters("@Cd_Funcionario").Value = CdFuncionario
           cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
           ' An unset DtPonto is sent as the year-1 date, which lies outside the range of a SQL
           ' Server DateTime parameter. Callers should always supply a real date.
           cmm.Parameters("@Dt_Ponto").Value = DtPonto

           Try
               ' Success does not mean a row was removed, because the affected-row count is not
               ' checked.
               cmm.ExecuteNonQuery()
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Sub

#End Region

#Region ".  EXISTE IMPLEMENTADO  ."

       ''' <summary>
       ''' Reports whether a matching row exists by reading the first column of the first row that
       ''' the _existeSQLSelect query returns. It uses the same optional-key parameter rule as
       ''' _consultar.
       ''' </summary>
       Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, _
                               ByRef CdPessoaUsuaria As Integer, _
                               ByRef DtPonto As Date) As Boolean Implements IPontoFuncionarioDAL._existe

           Dim strSql As String
           Dim cmm As SqlCommand
           Dim strCdFuncionario As String

           strSql = PontoFuncionarioDALSQL._existeSQLSelect(CdFuncionario, CdPessoaUsuaria, DtPonto)
           cmm = New SqlCommand(strSql, BDados.Conexao)

           If CdFuncionario <> 0 Then
               With cmm
                  .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                  .Parameters("@CdFuncionario").Value = CdFuncionario
               End With
           End If
           If CdPessoaUsuaria <> 0 Then
               With cmm
                  .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                  .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If
           If DtPonto <> Nothing Then
               With cmm
                  .Parameters.Add("@DtPonto", SqlDbType.DateTime)
                  .Parameters("@DtPonto").Value = DtPonto
               End With
           End If

           Try
               ' The scalar is converted to a String. When the query returns no row, ExecuteScalar
               ' gives Nothing, and Visual Basic compares Nothing as equal to String.Empty. So "no
               ' row" and "an empty string value" both yield False, and any non-empty value yields
               ' True.
               strCdFuncionario = cmm.ExecuteScalar()
               If Not strCdFuncionario = String.Empty Then
                  Return True
               End If
               Return False
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Function
#End Region

#Region ".  CONSULTAR IDENTIFICADOR IMPLEMENTADA  ."
       ''' <summary>
       ''' Returns the single integer that the _consultarSQLSelectIdentificador query produces. It
       ''' takes no parameters. The SQL text alone decides what the number is.
       ''' </summary>
       Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPontoFuncionarioDAL._consultarIdentificador

           Dim strSql As String
           Dim cmm As SqlCommand

           strSql = PontoFuncionarioDALSQL._consultarSQLSelectIdentificador()

           cmm = New SqlCommand(strSql, BDados.Conexao)

           Try
               ' CInt needs a value that converts to an integer. A query that returns no row or a
               ' NULL makes this conversion throw, and that error reaches the caller through the
               ' general catch.
               Return CInt(cmm.ExecuteScalar())
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Function
#End Region

#Region ".  BUSCAR NO_CHECKSUM IMPLEMENTADO  ."
       ''' <summary>
       ''' Returns the stored checksum number for the row that the given keys select, or 0 when the
       ''' query yields a database NULL. It uses the same optional-key parameter rule as _consultar.
       ''' </summary>
       Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, _
                                    ByRef CdPessoaUsuaria As Integer, _
                                    ByRef DtPonto As Date) As Integer Implements IPontoFuncionarioDAL._obterNoCheckSum

           Dim strSql As String
           Dim cmm As SqlCommand

           strSql = PontoFuncionarioDALSQL._obterNoCheckSumSQLSelect(CdFuncionario, CdPessoaUsuaria, DtPonto)

           cmm = New SqlCommand(strSql, BDados.Conexao)

           If CdFuncionario <> 0 Then
               With cmm
                  .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                  .Parameters("@CdFuncionario").Value = CdFuncionario
               End With
           End If
           If CdPessoaUsuaria <> 0 Then
               With cmm
                  .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                  .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If
           If DtPonto <> Nothing Then
               With cmm
                  .Parameters.Add("@DtPonto", SqlDbType.DateTime)
                  .Parameters("@DtPonto").Value = DtPonto
               End With
           End If

           Try
               ' A DBNull scalar maps to 0, so callers cannot tell a NULL checksum apart from a
               ' stored checksum of 0.
               If IsDBNull(cmm.ExecuteScalar()) Then
                  Return 0
               Else
                  Return CInt(cmm.ExecuteScalar())
               End If
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Function

#End Region

#Region ".  ATUALIZAR CHECKSUM DE REGISTRO DA PAF IMPLEMENTADO  ."

       ''' <summary>
       ''' Runs the row-checksum command from _selectUpDateCheckSumDeRegistroPAFSQL for the row
       ''' named by the object's three key fields. A zero code or an unset date is sent as NULL.
       ''' Only the key fields of the object are read.
       ''' </summary>
       Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO) Implements IPontoFuncionarioDAL._atualizarCheckSumDeRegistroPAF

           Dim cmm As Data.Common.DbCommand
           ' The builder declares @Cd_Funcionario, @Cd_PessoaUsuaria and @Dt_Ponto. The SQL text
           ' must use exactly those names.
           cmm = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

           With PontoFuncionarioBO

               If Not .CdFuncionario = 0 Then
                  cmm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
               Else
                  cmm.Parameters("@Cd_Funcionario").Value = Convert.DBNull
               End If

               If Not .CdPessoaUsuaria = 0 Then
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
               Else
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
               End If

               If Not .DtPonto = Nothing Then
                  cmm.Parameters("@Dt_Ponto").Value = .DtPonto
               Else
                  cmm.Parameters("@Dt_Ponto").Value = Convert.DBNull
               End If

           End With

           ' Whether the checksum is recomputed or copied in is decided entirely by the SQL text.
           ' This method only supplies the key and ignores the affected-row count.
           Try
               cmm.ExecuteNonQuery()
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Sub
#End Region

#Region ".  ATUALIZAR CHECKSUM DE TABELA DA PAF IMPLEMENTADO  ."

       ''' <summary>
       ''' Runs the table-level checksum command with no parameters. It is the table-wide
       ''' counterpart of _atualizarCheckSumDeRegistroPAF and is usually run after rows have changed
       ''' so that _validarCheckSumDeTabelaPAF has a current value to compare.
       ''' </summary>
       Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPontoFuncionarioDAL._atualizarCheckSumDeTabelaPAF

           Dim cmm As Data.Common.DbCommand
           cmm = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

           Try
               cmm.ExecuteNonQuery()
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try

       End Sub
#End Region

#Region ".  VALIDAR CHECKSUM DE TABELA DA PAF IMPLEMENTADO  ."

       ''' <summary>
       ''' Returns True only when the validation query's scalar compares equal to 0. Any other value
       ''' gives False, so the SQL text must yield 0 for the valid case.
       ''' </summary>
       Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPontoFuncionarioDAL._validarCheckSumDeTabelaPAF
           Dim strSql As String
           Dim cmm As SqlCommand
           Dim bool As Boolean = False
           strSql = PontoFuncionarioDALSQL._selectValidarCheckSumDeTabelaPAFSQL
           cmm = New SqlCommand(strSql, BDados.Conexao)

           Try
               ' ExecuteScalar returns an Object, so this comparison is late-bound and relies on
               ' Option Strict being off. A scalar such as 0 or "0" compares equal to 0 and gives
               ' True.
               If cmm.ExecuteScalar = 0 Then
                  bool = True
               End If
               Return bool
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try
       End Function
#End Region

#Region ".  VALIDAR CHECKSUM DE REGISTRO DA PAF IMPLEMENTADO  ."
       ''' <summary>
       ''' Validates one row's checksum in the same way as the table check: True only when the
       ''' scalar equals 0. It builds its three key parameters inline instead of through a builder
       ''' function.
       ''' </summary>
       Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO) As Boolean Implements IPontoFuncionarioDAL._validarCheckSumDeRegistroPAF
           Dim strSql As String
           Dim cmm As SqlCommand
           Dim bool As Boolean
           strSql = PontoFuncionarioDALSQL._selectValidarCheckSumDeRegistroPAFSQL
           cmm = New SqlCommand(strSql, BDados.Conexao)
           ' The size argument and source column names match the builder functions, but the values
           ' are set directly below, so the source columns play no part here.
           cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
           cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
           cmm.Parameters.Add("@Dt_Ponto", SqlDbType.DateTime, 10, "Dt_Ponto")

           With PontoFuncionarioBO
               ' Zero codes and an unset date are sent as NULL. How a NULL key is matched is
               ' decided by the SQL text.
               If Not .CdFuncionario = 0 Then
                  cmm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
               Else
                  cmm.Parameters("@Cd_Funcionario").Value = Convert.DBNull
               End If

               If Not .CdPessoaUsuaria = 0 Then
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
               Else
                  cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
               End If

               If Not .DtPonto = Nothing Then
                  cmm.Parameters("@Dt_Ponto").Value = .DtPonto
               Else
                  cmm.Parameters("@Dt_Ponto").Value = Convert.DBNull
               End If
           End With

           Try
               ' The result depends on the SQL producing 0 for a matching, valid checksum. Any
               ' other number counts as invalid.
               If cmm.ExecuteScalar = 0 Then
                  bool = True
               End If
               Return bool
           Catch err As SqlException
               Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, err), err)
           Catch ex As Exception
               Throw ex
           End Try
       End Function
#End Region

#Region " .  COMANDOS ."

       ''' <summary>
       ''' Builds the insert command with every column parameter declared and typed but not yet
       ''' given a value. _incluir fills all fourteen before it executes, so every parameter
       ''' declared here must be assigned there.
       ''' </summary>
       Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

           Dim strSql As String
           Dim cmm As SqlCommand

           ' The placeholder names declared below must match those in the SQL text from
           ' _consultarSQLInsert exactly. They use underscore style (@Cd_Funcionario), unlike the
           ' filter parameters (@CdFuncionario) in the read methods.
           strSql = PontoFuncionarioDALSQL._consultarSQLInsert

           cmm = New SqlCommand(strSql, conexao)
           cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
           cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
           cmm.Parameters.Add("@Dt_Entrada1", SqlDbType.DateTime, 10, "Dt_Entrada1")
           cmm.Parameters.Add("@Dt_Entrada2", SqlDbType.DateTime, 10, "Dt_Entrada2")
           cmm.Parameters.Add("@Dt_Ponto", SqlDbType.DateTime, 10, "Dt_Ponto")
           cmm.Parameters.Add("@Dt_Saida1", SqlDbType.DateTime, 10, "Dt_Saida1")
           cmm.Parameters.Add("@Dt_Saida2", SqlDbType.DateTime, 10, "Dt_Saida2")
           ' Ic_Sincronizado is declared as Bit, so the value assigned from the object must
           ' convert to a boolean.
           cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
           cmm.Parameters.Add("@No_ProximoAndamento", SqlDbType.Int, 10, "No_ProximoAndamento")
           cmm.Parameters.Add("@Qt_MinutosDevidosNaEscala", SqlDbType.Int, 10, "Qt_MinutosDevidosNaEscala")
           cmm.Parameters.Add("@Qt_MinutosIntervaloDiluido", SqlDbType.Int, 10, "Qt_MinutosIntervaloDiluido")
           cmm.Parameters.Add("@Qt_MinutosPermanenciaEmpresa", SqlDbType.Int, 10, "Qt_MinutosPermanenciaEmpresa")
           cmm.Parameters.Add("@Qt_MinutosTrabalhado", SqlDbType.Int, 10, "Qt_MinutosTrabalhado")
           cmm.Parameters.Add("@Qt_SaldoParaBancoHoras", SqlDbType.Int, 10, "Qt_SaldoParaBancoHoras")

           Return cmm

       End Function
       ''' <summary>
       ''' Builds the update command with the same fourteen typed parameters as the insert builder.
       ''' Its SQL text comes from _consultarSQLUpdate, and _alterar supplies every value.
       ''' </summary>
       Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

           Dim strSql As String
           Dim cmm As SqlCommand

           strSql = PontoFuncionarioDALSQL._consultarSQLUpdate

           cmm = New SqlCommand(strSql, conexao)
           cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
           cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
           cmm.Parameters.Add("@Dt_Entrada1", SqlDbType.DateTime, 10, "Dt_Entrada1")
           cmm.Parameters.Add("@Dt_Entrada2", SqlDbType.DateTime, 10, "Dt_Entrada2")
           cmm.Parameters.Add("@Dt_Ponto", SqlDbType.DateTime, 10, "Dt_Ponto")
           cmm.Parameters.Add("@Dt_Saida1", SqlDbType.DateTime, 10, "Dt_Saida1")
           cmm.Parameters.Add("@Dt_Saida2", SqlDbType.DateTime, 10, "Dt_Saida2")
           cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
           cmm.Parameters.Add("@No_ProximoAndamento", SqlDbType.Int, 10, "No_ProximoAndamento")
           cmm.Parameters.Add("@Qt_MinutosDevidosNaEscala", SqlDbType.Int, 10, "Qt_MinutosDevidosNaEscala")
           cmm.Parameters.Add("@Qt_MinutosIntervaloDiluido", SqlDbType.Int, 10, "Qt_MinutosIntervaloDiluido")
           cmm.Parameters.Add("@Qt_MinutosPermanenciaEmpresa", SqlDbType.Int, 10, "Qt_MinutosPermanenciaEmpresa")
           cmm.Parameters.Add("@Qt_MinutosTrabalhado", SqlDbType.Int, 10, "Qt_MinutosTrabalhado")
           cmm.Parameters.Add("@Qt_SaldoParaBancoHoras", SqlDbType.Int, 10, "Qt_SaldoParaBancoHoras")

           Return cmm

       End Function

       ''' <summary>
       ''' Builds the delete command and declares the three key parameters that _excluir fills. The
       ''' key values are not applied at this point.
       ''' </summary>
       Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, _
                                                ByRef CdFuncionario As Integer, _
                                                ByRef CdPessoaUsuaria As Integer, _
                                                ByRef DtPonto As Date) As Data.Common.DbCommand

           Dim strSql As String
           Dim cmm As SqlCommand

           strSql = PontoFuncionarioDALSQL._consultarSQLDelete

           cmm = New SqlCommand(strSql, conexao)
           cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
           cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
           cmm.Parameters.Add("@Dt_Ponto", SqlDbType.DateTime, 10, "Dt_Ponto")

           Return cmm

       End Function

       ''' <summary>
       ''' Builds the row-checksum command from _selectUpDateCheckSumDeRegistroPAFSQL with the three
       ''' key parameters declared for _atualizarCheckSumDeRegistroPAF to fill.
       ''' </summary>
       Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

           Dim strSql As String
           Dim cmm As SqlCommand

           strSql = PontoFuncionarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

           cmm = New SqlCommand(strSql, conexao)
           cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
           cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
           cmm.Parameters.Add("@Dt_Ponto", SqlDbType.DateTime, 10, "Dt_Ponto")

           Return cmm

       End Function

       ''' <summary>
       ''' Wraps the table-checksum SQL in a command on the given connection. It has no parameters,
       ''' so it runs as soon as it is returned.
       ''' </summary>
       Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

           Dim strSql As String
           Dim cmm As SqlCommand

           strSql = PontoFuncionarioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

           cmm = New SqlCommand(strSql, conexao)

           Return cmm

       End Function

#End Region

   End Class
