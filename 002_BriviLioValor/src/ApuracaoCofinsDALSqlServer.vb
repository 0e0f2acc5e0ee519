' Implements a SQL Server data-access layer for one table of monthly COFINS tax calculations,
' keyed by user, year and month, through the IApuracaoCofinsDAL interface. For each operation, the
' SQL text comes from ApuracaoCofinsDALSQL and runs on the connection held by the BancoDeDados
' passed in. That connection must already be open; no method here opens or closes it, and none
' disposes the commands it creates. Key values of zero mean "not supplied": the read methods then
' leave the parameter out, and the write methods send DBNull. Every SqlException is rewrapped in
' ExecuteSqlException, built from both the failing command and the original exception.
Option Explicit On
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are implemented as Private methods, so callers can reach them only through
''' an IApuracaoCofinsDAL reference, not through this class type.
''' </summary>
Public Class ApuracaoCofinsDALSqlServer : Implements IApuracaoCofinsDAL

	''' <summary>
	''' Returns an open reader over the rows that match the filters given. The caller owns the
	''' reader and must close it, because the shared connection stays busy until it does. With the
	''' defaults (all zero), no parameter is added at all.
	''' </summary>
	Private Function IApuracaoCofinsDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAno As Integer = 0, Optional ByVal NoMes As Integer = 0) As DbDataReader Implements IApuracaoCofinsDAL._consultar

		' The same three values go to the SQL builder that are used below to decide which
		' parameters to add. The text it returns must reference exactly the placeholders added
		' here, or SQL Server reports an undeclared or unused parameter.
		Dim aSQL As String = ApuracaoCofinsDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoAno, NoMes)
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, BDados.Conexao)

		' Read queries use underscore-free names such as @CdPessoaUsuaria, while the insert,
		' update and delete commands use @Cd_PessoaUsuaria; each set must match its own SQL text.
		' Example: CdPessoaUsuaria=7, NoAno=0, NoMes=3 adds only @CdPessoaUsuaria and @NoMes.
		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		' Zero is the "no filter" marker for the year, so a real year value of 0 can never be
		' searched for.
		If (NoAno <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If


		' Month follows the same rule; 0 leaves the month unfiltered rather than matching a month
		' stored as zero.
		If (NoMes <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If

		' Execution is the only step that touches the database, so the try block begins here;
		' errors while adding parameters are not wrapped.
		Try
			Return sqlCommand.ExecuteReader()
		Catch ex As SqlClient.SqlException
			' The wrapped exception carries a message merged from the command and the SQL error,
			' and keeps the original SqlException as its inner exception for callers that need the
			' server error number.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Builds and filters the command exactly as the consultar method does, but from the ByRef key
	''' arguments and a separate SQL builder. Any of the three keys left at zero is simply omitted
	''' from the filter rather than treated as an error.
	''' </summary>
	Private Function IApuracaoCofinsDAL_obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As DbDataReader Implements IApuracaoCofinsDAL._obter

		' The key values are passed in ByRef, but they are only read here and never reassigned, so
		' the caller's variables are left unchanged.
		Dim aSQL As String = ApuracaoCofinsDALSQL._obterSQLSelect(CdPessoaUsuaria, NoAno, NoMes)
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, BDados.Conexao)

		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If (NoAno <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If


		If (NoMes <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If

		Try
			Return sqlCommand.ExecuteReader()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Sub IApuracaoCofinsDAL_incluir(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO) Implements IApuracaoCofinsDAL._incluir

		' A fresh command is built on every call, so no parameter values carry over from an
		' earlier insert.
		Dim sqlCommand As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With ApuracaoCofinsBO
			' The three key fields use 0 as their null marker and are written as DBNull in that
			' case. Example: NoMes=0 stores NULL in No_Mes, not the number 0.
			If (.CdPessoaUsuaria <> 0) Then
				sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			' The flag and all the Vl_ amount fields are tested with IsDBNull instead of a zero
			' check, so a zero amount is stored as 0; only a DBNull value becomes NULL.
			If Not IsDBNull(.IcSincronizado) Then
				sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If (.NoAno <> 0) Then
				sqlCommand.Parameters("@No_Ano").Value = .NoAno
			Else
				sqlCommand.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If (.NoMes <> 0) Then
				sqlCommand.Parameters("@No_Mes").Value = .NoMes
			Else
				sqlCommand.Parameters("@No_Mes").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlARecolher) Then
				sqlCommand.Parameters("@Vl_ARecolher").Value = .VlARecolher
			Else
				sqlCommand.Parameters("@Vl_ARecolher").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlBCCreditoOperacoesPropriasComercializacao) Then
				sqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = .VlBCCreditoOperacoesPropriasComercializacao
			Else
				sqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlBCCreditoOperacoesPropriasDespesa) Then
				sqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = .VlBCCreditoOperacoesPropriasDespesa
			Else
				sqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlBcDebitoOperacoesProprias) Then
				sqlCommand.Parameters("@Vl_BcDebitoOperacoesProprias").Value = .VlBcDebitoOperacoesProprias
			Else
				sqlCommand.Parameters("@Vl_BcDebitoOperacoesProprias").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoOperacoesPropriasComercializacao) Then
				sqlCommand.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = .VlCreditoOperacoesPropriasComercializacao
			Else
				sqlCommand.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoOperacoesPropriasDespesa) Then
				sqlCommand.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = .VlCreditoOperacoesPropriasDespesa
			Else
				sqlCommand.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoPeriodoAnterior) Then
				sqlCommand.Parameters("@Vl_CreditoPeriodoAnterior").Value = .VlCreditoPeriodoAnterior
			Else
				sqlCommand.Parameters("@Vl_CreditoPeriodoAnterior").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoPeriodoFuturo) Then
				sqlCommand.Parameters("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
			Else
				sqlCommand.Parameters("@Vl_CreditoPeriodoFuturo").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoUtilizadoDePeriodoAnterior) Then
				sqlCommand.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = .VlCreditoUtilizadoDePeriodoAnterior
			Else
				sqlCommand.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoUtilizadoDessePeriodo) Then
				sqlCommand.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = .VlCreditoUtilizadoDessePeriodo
			Else
				sqlCommand.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlDebitoOperacoesProprias) Then
				sqlCommand.Parameters("@Vl_DebitoOperacoesProprias").Value = .VlDebitoOperacoesProprias
			Else
				sqlCommand.Parameters("@Vl_DebitoOperacoesProprias").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlOperacoesMonofasicas) Then
				sqlCommand.Parameters("@Vl_OperacoesMonofasicas").Value = .VlOperacoesMonofasicas
			Else
				sqlCommand.Parameters("@Vl_OperacoesMonofasicas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlOperacoesSemIncidencia) Then
				sqlCommand.Parameters("@Vl_OperacoesSemIncidencia").Value = .VlOperacoesSemIncidencia
			Else
				sqlCommand.Parameters("@Vl_OperacoesSemIncidencia").Value = Convert.DBNull
			End If

		End With
		' ExecuteNonQuery's affected-row count is discarded, so an insert that writes no row is
		' not reported to the caller.
		Try
			sqlCommand.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub


	''' <summary>
	''' Updates a row from the business object, using the same value mapping as the insert: zero
	''' keys become DBNull, and the flag and amounts become DBNull only when they hold DBNull. Which
	''' row is changed is decided entirely by the SQL text, using the key parameters filled in
	''' below.
	''' </summary>
	Private Sub IApuracaoCofinsDAL_alterar(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO) Implements IApuracaoCofinsDAL._alterar

		' _consultarComandoAtualizar declares the same parameter list as the insert helper, so a
		' new column must be added to both helpers and to both assignment blocks.
		Dim SqlCommand As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With ApuracaoCofinsBO
			If (.CdPessoaUsuaria <> 0) Then
				SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				SqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				SqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If (.NoAno <> 0) Then
				SqlCommand.Parameters("@No_Ano").Value = .NoAno
			Else
				SqlCommand.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If (.NoMes <> 0) Then
				SqlCommand.Parameters("@No_Mes").Value = .NoMes
			Else
				SqlCommand.Parameters("@No_Mes").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlARecolher) Then
				SqlCommand.Parameters("@Vl_ARecolher").Value = .VlARecolher
			Else
				SqlCommand.Parameters("@Vl_ARecolher").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlBCCreditoOperacoesPropriasComercializacao) Then
				SqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = .VlBCCreditoOperacoesPropriasComercializacao
			Else
				SqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlBCCreditoOperacoesPropriasDespesa) Then
				SqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = .VlBCCreditoOperacoesPropriasDespesa
			Else
				SqlCommand.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlBcDebitoOperacoesProprias) Then
				SqlCommand.Parameters("@Vl_BcDebitoOperacoesProprias").Value = .VlBcDebitoOperacoesProprias
			Else
				SqlCommand.Parameters("@Vl_BcDebitoOperacoesProprias").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoOperacoesPropriasComercializacao) Then
				SqlCommand.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = .VlCreditoOperacoesPropriasComercializacao
			Else
				SqlCommand.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoOperacoesPropriasDespesa) Then
				SqlCommand.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = .VlCreditoOperacoesPropriasDespesa
			Else
				SqlCommand.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoPeriodoAnterior) Then
				SqlCommand.Parameters("@Vl_CreditoPeriodoAnterior").Value = .VlCreditoPeriodoAnterior
			Else
				SqlCommand.Parameters("@Vl_CreditoPeriodoAnterior").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoPeriodoFuturo) Then
				SqlCommand.Parameters("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
			Else
				SqlCommand.Parameters("@Vl_CreditoPeriodoFuturo").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoUtilizadoDePeriodoAnterior) Then
				SqlCommand.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = .VlCreditoUtilizadoDePeriodoAnterior
			Else
				SqlCommand.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlCreditoUtilizadoDessePeriodo) Then
				SqlCommand.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = .VlCreditoUtilizadoDessePeriodo
			Else
				SqlCommand.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlDebitoOperacoesProprias) Then
				SqlCommand.Parameters("@Vl_DebitoOperacoesProprias").Value = .VlDebitoOperacoesProprias
			Else
				SqlCommand.Parameters("@Vl_DebitoOperacoesProprias").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlOperacoesMonofasicas) Then
				SqlCommand.Parameters("@Vl_OperacoesMonofasicas").Value = .VlOperacoesMonofasicas
			Else
				SqlCommand.Parameters("@Vl_OperacoesMonofasicas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlOperacoesSemIncidencia) Then
				SqlCommand.Parameters("@Vl_OperacoesSemIncidencia").Value = .VlOperacoesSemIncidencia
			Else
				SqlCommand.Parameters("@Vl_OperacoesSemIncidencia").Value = Convert.DBNull
			End If

		End With
		Try
			SqlCommand.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Deletes the row identified by the three keys. The affected-row count is ignored, so deleting
	''' a row that does not exist completes without error.
	''' </summary>
	Private Sub IApuracaoCofinsDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) Implements IApuracaoCofinsDAL._excluir

		Dim SqlCommand As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoAno, NoMes)

		' Unlike insert and update, zero keys are sent here as the integer 0, not as DBNull.
		SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		SqlCommand.Parameters("@No_Ano").Value = NoAno
		SqlCommand.Parameters("@No_Mes").Value = NoMes
		Try
			SqlCommand.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Reports whether a row matches the given keys. As with the read queries, a key of zero drops
	''' that filter, so passing all zeros asks whether the table has any row at all.
	''' </summary>
	Private Function IApuracaoCofinsDAL_existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As Boolean Implements IApuracaoCofinsDAL._existe

		Dim aSQl As String = ApuracaoCofinsDALSQL._existeSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQl, BDados.Conexao)

		' The parameters and their names mirror consultar and obter, and must match the
		' placeholders in the text returned by _existeSQLSelect.
		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If (NoAno <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If


		If (NoMes <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If

		Try
			' The scalar result is converted implicitly to String. A query that returns no row
			' gives Nothing, which VB string comparison treats as equal to String.Empty, so the
			' result is False. Any non-empty value yields True.
			Dim existe As String = sqlCommand.ExecuteScalar
			If (existe <> String.Empty) Then
				IApuracaoCofinsDAL_existe = True
			Else
				IApuracaoCofinsDAL_existe = False
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns a single value from a query with no parameters. The interface member it implements
	''' is named _consultarIdentificador.
	''' </summary>
	Private Function IApuracaoCofinsDAL_consultarId(ByRef BDados As BancoDeDados) As Integer Implements IApuracaoCofinsDAL._consultarIdentificador

		Dim aSQL As String = ApuracaoCofinsDALSQL._consultarSQLSelectIdentificador()
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, BDados.Conexao)

		Try
			' The Object from ExecuteScalar is converted implicitly to Integer on return, which
			' compiles only because Option Strict is not on.
			Return sqlCommand.ExecuteScalar
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the stored checksum number for the rows selected by the keys, or 0 when the query
	''' yields DBNull. Keys of zero are left out of the filter, as in the other read methods.
	''' </summary>
	Private Function IApuracaoCofinsDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As Integer Implements IApuracaoCofinsDAL._obterNoCheckSum
		Dim aSql As String = ApuracaoCofinsDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSql, BDados.Conexao)


		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If (NoAno <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If


		If (NoMes <> 0) Then
			With sqlCommand
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If
		Try
			' The query runs once for the DBNull test, and when the result is not DBNull it runs a
			' second time to supply the value. That value is then converted implicitly to Integer.
			If (IsDBNull(sqlCommand.ExecuteScalar)) Then
				Return 0
			Else
				Return sqlCommand.ExecuteScalar
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Asks the database to recompute the checksum for one record. Only the three key fields of the
	''' business object are used; zero keys are sent as DBNull.
	''' </summary>
	Private Sub IApuracaoCofinsDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO) Implements IApuracaoCofinsDAL._atualizarCheckSumDeRegistroPAF
		Dim SqlCommand As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With ApuracaoCofinsBO
			' The parameters are declared in _obterComandoCheckSumDeRegistroPAF with underscore
			' names, so these lookups depend on that helper's spelling.
			If (.CdPessoaUsuaria <> 0) Then
				SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If (.NoAno <> 0) Then
				SqlCommand.Parameters("@No_Ano").Value = .NoAno
			Else
				SqlCommand.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If (.NoMes <> 0) Then
				SqlCommand.Parameters("@No_Mes").Value = .NoMes
			Else
				SqlCommand.Parameters("@No_Mes").Value = Convert.DBNull
			End If
		End With
		Try
			SqlCommand.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs the table-wide checksum update; its command has no parameters, so the SQL text alone
	''' decides what is recomputed.
	''' </summary>
	Private Sub IApuracaoCofinsDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IApuracaoCofinsDAL._atualizarCheckSumDeTabelaPAF

		Dim SqlCommand As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			SqlCommand.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Checks the table-level checksum. It returns True only when the query's single value compares
	''' equal to 0; any other number leaves flag False.
	''' </summary>
	Private Function IApuracaoCofinsDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IApuracaoCofinsDAL._validarCheckSumDeTabelaPAF
		Dim aSQL As String = ApuracaoCofinsDALSQL._selectValidarCheckSumDeTabelaPAFSQL
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, BDados.Conexao)
		Dim flag As Boolean = False
		Try
			' The Object from ExecuteScalar is compared with 0 through late binding, so the query
			' must return a value that converts to a number.
			If (sqlCommand.ExecuteScalar() = 0) Then
				flag = True
			End If
			Return flag
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Checks the checksum of one record identified by the business object's keys, using the same
	''' zero-means-pass rule as the table check. The parameters are declared inline here instead of
	''' by a helper.
	''' </summary>
	Private Function IApuracaoCofinsDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO) As Boolean Implements IApuracaoCofinsDAL._validarCheckSumDeRegistroPAF
		Dim aSql As String = ApuracaoCofinsDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSql, BDados.Conexao)
		Dim flag As Boolean
		With sqlCommand
			' The fourth argument to Parameters.Add is the source column name, which a data
			' adapter would use; here every value is assigned directly, so only the parameter name
			' matters.
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
			.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
		End With
		With ApuracaoCofinsBO
			' Zero keys become DBNull, as in the record checksum update, so both record methods
			' address the same row for the same business object.
			If (.CdPessoaUsuaria <> 0) Then
				sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If (.NoAno <> 0) Then
				sqlCommand.Parameters("@No_Ano").Value = .NoAno
			Else
				sqlCommand.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If (.NoMes <> 0) Then
				sqlCommand.Parameters("@No_Mes").Value = .NoMes
			Else
				sqlCommand.Parameters("@No_Mes").Value = Convert.DBNull
			End If
		End With
		Try
			' A True result needs the scalar to equal 0. flag starts as False by default, so every
			' other value returns False.
			If (sqlCommand.ExecuteScalar() = 0) Then
				flag = True
			End If
			Return flag
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Builds the insert command with every column parameter declared but no value set. The caller
	''' must fill all of them, because a parameter left without a value makes the execution fail.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		Dim aSQL As String = ApuracaoCofinsDALSQL._consultarSQLInsert()
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, conexao)

		With sqlCommand
			' The sizes given are 10 for Int, 6 for Bit and 15 for Decimal. They are fixed here
			' for each column and are repeated identically in _consultarComandoAtualizar.
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			' Ic_Sincronizado is the only Bit parameter; all the Vl_ amounts below are Decimal.
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
			.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
			' The Decimal parameters set no precision or scale here, so the values assigned by the
			' caller are sent as they are.
			.Parameters.Add("@Vl_ARecolher", SqlDbType.Decimal, 15, "Vl_ARecolher")
			.Parameters.Add("@Vl_BCCreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasComercializacao")
			.Parameters.Add("@Vl_BCCreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasDespesa")
			.Parameters.Add("@Vl_BcDebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_BcDebitoOperacoesProprias")
			.Parameters.Add("@Vl_CreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasComercializacao")
			.Parameters.Add("@Vl_CreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasDespesa")
			.Parameters.Add("@Vl_CreditoPeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoAnterior")
			.Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
			.Parameters.Add("@Vl_CreditoUtilizadoDePeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDePeriodoAnterior")
			.Parameters.Add("@Vl_CreditoUtilizadoDessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDessePeriodo")
			.Parameters.Add("@Vl_DebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_DebitoOperacoesProprias")
			.Parameters.Add("@Vl_OperacoesMonofasicas", SqlDbType.Decimal, 15, "Vl_OperacoesMonofasicas")
			.Parameters.Add("@Vl_OperacoesSemIncidencia", SqlDbType.Decimal, 15, "Vl_OperacoesSemIncidencia")

		End With
		Return sqlCommand
	End Function

	''' <summary>
	''' Builds the update command with the same parameter list, types and sizes as the insert
	''' command. Only the SQL text, which comes from _consultarSQLUpdate, differs between the two.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		Dim aSQL As String = ApuracaoCofinsDALSQL._consultarSQLUpdate()
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, conexao)

		With sqlCommand
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
			.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
			.Parameters.Add("@Vl_ARecolher", SqlDbType.Decimal, 15, "Vl_ARecolher")
			.Parameters.Add("@Vl_BCCreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasComercializacao")
			.Parameters.Add("@Vl_BCCreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasDespesa")
			.Parameters.Add("@Vl_BcDebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_BcDebitoOperacoesProprias")
			.Parameters.Add("@Vl_CreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasComercializacao")
			.Parameters.Add("@Vl_CreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasDespesa")
			.Parameters.Add("@Vl_CreditoPeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoAnterior")
			.Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
			.Parameters.Add("@Vl_CreditoUtilizadoDePeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDePeriodoAnterior")
			.Parameters.Add("@Vl_CreditoUtilizadoDessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDessePeriodo")
			.Parameters.Add("@Vl_DebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_DebitoOperacoesProprias")
			.Parameters.Add("@Vl_OperacoesMonofasicas", SqlDbType.Decimal, 15, "Vl_OperacoesMonofasicas")
			.Parameters.Add("@Vl_OperacoesSemIncidencia", SqlDbType.Decimal, 15, "Vl_OperacoesSemIncidencia")

		End With
		Return sqlCommand
	End Function

	''' <summary>
	''' Builds the delete command with its three key parameters. The key arguments it receives are
	''' not used here; excluir assigns them after this helper returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As DbCommand

		Dim aSQL As String = ApuracaoCofinsDALSQL._consultarSQLDelete()
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, conexao)
		With sqlCommand
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
			.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
		End With
		Return sqlCommand
	End Function

	''' <summary>
	''' Builds the command that recomputes one record's checksum, declaring only the three key
	''' parameters for the caller to fill.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

		Dim aSQL As String = ApuracaoCofinsDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
		Dim sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(aSQL, conexao)
		With sqlCommand
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
			.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
		End With
		Return sqlCommand
	End Function

	''' <summary>
	''' Returns the table-wide checksum update command with no parameters, ready to execute on the
	''' given connection.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

		Dim aSQL As String = ApuracaoCofinsDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		Return New SqlClient.SqlCommand(aSQL, conexao)
	End Function
End Class
