' Gives SQL Server access to loyalty-program redemption rows behind IResgateProgramaFidelidadeDAL:
' filtered and keyed reads, an existence test, a checksum lookup, an identifier query, and insert,
' update and delete. SQL text comes from ResgateProgramaFidelidadeDALSQL, and the methods here
' only bind parameters and run the command on the connection held by the BancoDeDados passed in.
' Reads hand back an open DbDataReader or a scalar. Insert and update take their values from a
' ResgateProgramaFidelidadeBO and fill a command whose parameters a private builder has already
' declared. No state is kept between calls, and a SqlException raised while executing is rethrown
' as ExecuteSqlException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are implemented as Private, so callers reach them only through an
''' IResgateProgramaFidelidadeDAL reference; the class has no fields, so calls share nothing except
''' the connection the caller supplies.
''' </summary>
Public Class ResgateProgramaFidelidadeDALSqlServer
	Implements IResgateProgramaFidelidadeDAL

#Region " IResgateProgramaFidelidadeDAO "

#Region " _consultar "
	''' <summary>
	''' Each filter is optional and counts as absent at its default: 0 for the numbers, Nothing
	''' (DateTime.MinValue) for the dates, and an empty or blank string for the vehicle. The reader
	''' comes back open, so the caller must close it; on a connection without multiple active result
	''' sets, no other command can run until it does.
	''' </summary>
	Private Overloads Function _consultar(ByRef BDados As BancoDeDados, _
									Optional ByVal CdBrindeFidelidade As Integer = 0,
									Optional ByVal CdClienteFidelidade As Integer = 0,
									Optional ByVal HrResgateProgramaFidelidadeInicial As DateTime = Nothing,
									Optional ByVal HrResgateProgramaFidelidadeFinal As DateTime = Nothing,
									Optional ByVal NoResgateProgramaFidelidade As Integer = 0,
									Optional ByVal CdVeiculo As String = "") As DbDataReader Implements IResgateProgramaFidelidadeDAL._consultar

		' The same argument values decide both the SQL text and the parameters added below, so the
		' text may reference a placeholder only when its condition here adds that parameter; a
		' referenced placeholder with no parameter makes SQL Server reject the command.
		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._consultarSQLSelect(CdBrindeFidelidade, CdClienteFidelidade, _
															HrResgateProgramaFidelidadeInicial, HrResgateProgramaFidelidadeFinal, NoResgateProgramaFidelidade, CdVeiculo)


		Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

		If CdBrindeFidelidade <> 0 Then
			With Cmd
				.Parameters.Add("@CdBrindeFidelidade", SqlDbType.Int)
				.Parameters("@CdBrindeFidelidade").Value = CdBrindeFidelidade
			End With
		End If

		If CdClienteFidelidade <> 0 Then
			With Cmd
				.Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
				.Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
			End With
		End If

		' The period filter applies only when both bounds are set. With Inicial set and Final left
		' at Nothing, neither date parameter is added.
		If HrResgateProgramaFidelidadeInicial <> Nothing And HrResgateProgramaFidelidadeFinal <> Nothing Then
			With Cmd
				.Parameters.Add("@HrResgateProgramaFidelidadeInicial", SqlDbType.DateTime)
				.Parameters.Add("@HrResgateProgramaFidelidadeFinal", SqlDbType.DateTime)
				.Parameters("@HrResgateProgramaFidelidadeInicial").Value = HrResgateProgramaFidelidadeInicial
				.Parameters("@HrResgateProgramaFidelidadeFinal").Value = HrResgateProgramaFidelidadeFinal
			End With
		End If

		If NoResgateProgramaFidelidade <> 0 Then
			With Cmd
				.Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int)
				.Parameters("@NoResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade
			End With
		End If

		' A blank vehicle such as "  " counts as empty, but a non-blank value is sent untrimmed,
		' so "AB1 " keeps its trailing space.
		If Not CdVeiculo.Trim = "" Then
			With Cmd
				.Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
				.Parameters("@CdVeiculo").Value = CdVeiculo
			End With
		End If

		' Only execution sits inside the Try, so errors raised while building the command above
		' are not wrapped in ExecuteSqlException.
		Try
			'Executando

			Return Cmd.ExecuteReader()

		Catch eSql As SqlException
			' The wrapping exception gets its text from ParaString.MergeSqlEParametro, built from
			' the failing command and the error, and also receives the original SqlException; any
			' other exception is rethrown with its type unchanged.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Function

#End Region

#Region " _obter "
	Private Function _obter(ByRef BDados As BancoDeDados, _
													ByRef NoResgateProgramaFidelidade As Integer) As DbDataReader Implements IResgateProgramaFidelidadeDAL._obter

		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._obterSQLSelect(NoResgateProgramaFidelidade)

		Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

		If NoResgateProgramaFidelidade <> 0 Then
			With Cmd
				.Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int)
				.Parameters("@NoResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade
			End With
		End If

		Try
			'Executando

			Return Cmd.ExecuteReader()

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Function

#End Region

#Region " _incluir "

	''' <summary>
	''' Maps a ResgateProgramaFidelidadeBO onto the insert command. Each lookup by name below throws
	''' if its spelling differs from the builder's, including the underscores that the select
	''' parameters do not use.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, _
											   ByRef ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO) Implements IResgateProgramaFidelidadeDAL._incluir

		Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With ResgateProgramaFidelidadeBO
			' A zero in CdBrindeFidelidade or NoResgateProgramaFidelidade, and Nothing
			' (DateTime.MinValue) in the time, are stored as NULL rather than as those values.
			If .CdBrindeFidelidade <> 0 Then
				Cmd.Parameters("@Cd_BrindeFidelidade").Value = .CdBrindeFidelidade
			Else
				Cmd.Parameters("@Cd_BrindeFidelidade").Value = Convert.DBNull
			End If

			If .HrResgateProgramaFidelidade <> Nothing Then
				Cmd.Parameters("@Hr_ResgateProgramaFidelidade").Value = .HrResgateProgramaFidelidade
			Else
				Cmd.Parameters("@Hr_ResgateProgramaFidelidade").Value = Convert.DBNull
			End If

			' IsDBNull is true only for DBNull itself, so IcSincronizado and QtBrindeFidelidade
			' become NULL only when the property holds DBNull; False or 0 are sent as values.
			If Not IsDBNull(.IcSincronizado) Then
				Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If .NoResgateProgramaFidelidade <> 0 Then
				Cmd.Parameters("@No_ResgateProgramaFidelidade").Value = .NoResgateProgramaFidelidade
			Else
				Cmd.Parameters("@No_ResgateProgramaFidelidade").Value = Convert.DBNull
			End If

			If Not IsDBNull(.QtBrindeFidelidade) Then
				Cmd.Parameters("@Qt_BrindeFidelidade").Value = .QtBrindeFidelidade
			Else
				Cmd.Parameters("@Qt_BrindeFidelidade").Value = Convert.DBNull
			End If
		End With

		' The affected-row count from ExecuteNonQuery is discarded, so the call reports no
		' difference between one row written and none.
		Try
			'Executando
			Cmd.ExecuteNonQuery()

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Sub

#End Region

#Region " _alterar "

	Private Sub _alterar(ByRef BDados As BancoDeDados, _
											   ByRef ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO) Implements IResgateProgramaFidelidadeDAL._alterar

		Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With ResgateProgramaFidelidadeBO
			If .CdBrindeFidelidade <> 0 Then
				Cmd.Parameters("@Cd_BrindeFidelidade").Value = .CdBrindeFidelidade
			Else
				Cmd.Parameters("@Cd_BrindeFidelidade").Value = Convert.DBNull
			End If

			If .HrResgateProgramaFidelidade <> Nothing Then
				Cmd.Parameters("@Hr_ResgateProgramaFidelidade").Value = .HrResgateProgramaFidelidade
			Else
				Cmd.Parameters("@Hr_ResgateProgramaFidelidade").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If .NoResgateProgramaFidelidade <> 0 Then
				Cmd.Parameters("@No_ResgateProgramaFidelidade").Value = .NoResgateProgramaFidelidade
			Else
				Cmd.Parameters("@No_ResgateProgramaFidelidade").Value = Convert.DBNull
			End If

			If Not IsDBNull(.QtBrindeFidelidade) Then
				Cmd.Parameters("@Qt_BrindeFidelidade").Value = .QtBrindeFidelidade
			Else
				Cmd.Parameters("@Qt_BrindeFidelidade").Value = Convert.DBNull
			End If
		End With

		' As in _incluir, the row count is ignored, so an update matching no row completes without
		' error.
		Try
			'Executando
			Cmd.ExecuteNonQuery()

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Sub

#End Region

#Region " _excluir "

	''' <summary>
	''' Exclui um registro na tabela RESGATEPROGRAMAFIDELIDADE
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, _
											   ByRef NoResgateProgramaFidelidade As Integer) Implements IResgateProgramaFidelidadeDAL._excluir
		' The builder declares @No_ResgateProgramaFidelidade without a value, so the assignment
		' below must stay before ExecuteNonQuery. Unlike the other methods, a 0 here is sent as 0,
		' not NULL.
		Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, NoResgateProgramaFidelidade)

		Cmd.Parameters("@No_ResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade

		Try
			'Executando
			Cmd.ExecuteNonQuery()

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Sub

#End Region

#Region " _existe "
	''' <summary>
	''' Returns True when the existence query yields a non-empty first value.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, _
			  ByRef NoResgateProgramaFidelidade As Integer) As Boolean Implements IResgateProgramaFidelidadeDAL._existe

		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._existeSQLSelect(NoResgateProgramaFidelidade)

		Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

		If NoResgateProgramaFidelidade <> 0 Then
			With Cmd
				.Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int)
				.Parameters("@NoResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade
			End With
		End If

		' The scalar is converted to String. No row gives Nothing, which VB compares equal to
		' String.Empty, so the result is False; a first column of 7 becomes "7" and gives True.
		Dim oRetorno As String
		Try
			'Executando
			oRetorno = Cmd.ExecuteScalar()

			If Not (oRetorno = String.Empty) Then 'ResgateProgramaFidelidade foi encontrada 
				Return True
			End If

			Return False

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Function

#End Region

#Region " _consultarIdentificador "

	''' <summary>
	''' Returns the scalar of the identifier query as an Integer; a query that returns no row yields
	''' Nothing, which converts to 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IResgateProgramaFidelidadeDAL._consultarIdentificador

		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._consultarSQLSelectIdentificador()

		Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

		Dim oRetorno As Integer
		Try
			'Executando
			oRetorno = Cmd.ExecuteScalar()

			Return oRetorno

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Function

#End Region

#Region " _obterNoCheckSum "

	''' <summary>
	''' Recupera o valor do NoCheckSum de um registro da tabela RESGATEPROGRAMAFIDELIDADE
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
											ByRef NoResgateProgramaFidelidade As Integer) As Integer Implements IResgateProgramaFidelidadeDAL._obterNoCheckSum

		' Zero adds no parameter, matching _obter and _existe.
		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._obterNoCheckSumSQLSelect(NoResgateProgramaFidelidade)

		Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

		If NoResgateProgramaFidelidade <> 0 Then
			With Cmd
				.Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int)
				.Parameters("@NoResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade
			End With
		End If

		' The scalar query runs twice: the first run only tests for a NULL checksum, and the
		' second supplies the value. A NULL returns Nothing, which the Integer return turns into
		' 0. With no row, ExecuteScalar returns Nothing rather than DBNull, so the second run is
		' reached and also gives 0.
		Try
			'Executando
			If IsDBNull(Cmd.ExecuteScalar) Then
				Return Nothing
			End If

			Return Cmd.ExecuteScalar()

		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try

	End Function

#End Region

	''' <summary>
	''' The SQL text here does not depend on the arguments, unlike _consultar. Every
	''' placeholder in the query therefore gets a parameter below, except @CdVeiculo when the
	''' vehicle is empty: the accounts are by vehicle, so that insert still fails.
	''' </summary>
	Private Function _incluirResgateProgramaFidelidade(ByRef BDados As BancoDeDados,
			ByVal CdPessoaUsuaria As Integer,
			ByVal CdFuncionario As Integer,
			ByVal CdVeiculo As String,
			ByVal NoResgateProgramaFidelidade As Integer) As Integer Implements IResgateProgramaFidelidadeDAL._incluirResgateProgramaFidelidade
		' The result is the scalar converted to Integer, so a query that produces no value gives
		' 0.
		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._incluirResgateProgramaFidelidadeSQL()

		Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

		' For an Integer, Not X = Nothing is true only when X is not 0, so 0 means the
		' parameter is sent as NULL.
		If Not CdPessoaUsuaria = Nothing Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		Else
			' Unlike _consultar, a zero key still adds the parameter, holding NULL, so the fixed
			' SQL text always finds @CdPessoaUsuaria declared; @CdFuncionario and
			' @NoResgateProgramaFidelidade follow the same rule.
			Cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = Convert.DBNull
		End If

		If Not CdFuncionario = Nothing Then
			With Cmd
				.Parameters.Add("@CdFuncionario", SqlDbType.Int)
				.Parameters("@CdFuncionario").Value = CdFuncionario
			End With
		Else
			Cmd.Parameters.Add("@CdFuncionario", SqlDbType.Int).Value = Convert.DBNull
		End If

		' VB compares Nothing equal to String.Empty, so a Nothing vehicle is treated like "" and
		' adds no parameter; unlike _consultar, a blank "  " is not trimmed and is sent.
		If Not CdVeiculo = String.Empty Then
			With Cmd
				.Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
				.Parameters("@CdVeiculo").Value = CdVeiculo
			End With
		End If

		If Not NoResgateProgramaFidelidade = Nothing Then
			With Cmd
				.Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int)
				.Parameters("@NoResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade
			End With
		Else
			Cmd.Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int).Value = Convert.DBNull
		End If

		Try
			'Executando
			Return Cmd.ExecuteScalar()
		Catch eSql As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
		Catch e As Exception
			Throw e
		End Try
	End Function
#End Region

#Region " Métodos Privados "

#Region " _consultarComandoIncluir "

	''' <summary>
	''' Consulta um comando que serve para incluir um registro na tabela RESGATEPROGRAMAFIDELIDADE
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		' Declares the five insert parameters without values, which _incluir then sets one by one.
		' The fourth argument names a source column, which is read only when a data adapter uses
		' the command.
		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._consultarSQLInsert()

		Dim Cmd As New SqlCommand(SQL, conexao)

		Cmd.Parameters.Add("@Cd_BrindeFidelidade", SqlDbType.Int, 10, "Cd_BrindeFidelidade")
		Cmd.Parameters.Add("@Hr_ResgateProgramaFidelidade", SqlDbType.DateTime, 10, "Hr_ResgateProgramaFidelidade")
		Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		Cmd.Parameters.Add("@No_ResgateProgramaFidelidade", SqlDbType.Int, 10, "No_ResgateProgramaFidelidade")
		Cmd.Parameters.Add("@Qt_BrindeFidelidade", SqlDbType.Decimal, 15, "Qt_BrindeFidelidade")
		Return Cmd
	End Function

#End Region

#Region " _consultarComandoAtualizar "

	''' <summary>
	''' Consulta um comando que serve para alterar um registro na tabela RESGATEPROGRAMAFIDELIDADE
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		' Declares the same five parameters as the insert builder. Their names, not their order,
		' tie them to _alterar, which looks each one up by name.
		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._consultarSQLUpdate()

		Dim Cmd As New SqlCommand(SQL, conexao)


		Cmd.Parameters.Add("@Cd_BrindeFidelidade", SqlDbType.Int, 10, "Cd_BrindeFidelidade")
		Cmd.Parameters.Add("@Hr_ResgateProgramaFidelidade", SqlDbType.DateTime, 10, "Hr_ResgateProgramaFidelidade")
		Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		Cmd.Parameters.Add("@No_ResgateProgramaFidelidade", SqlDbType.Int, 10, "No_ResgateProgramaFidelidade")
		Cmd.Parameters.Add("@Qt_BrindeFidelidade", SqlDbType.Decimal, 15, "Qt_BrindeFidelidade")

		Return Cmd
	End Function

#End Region

#Region " _consultarComandoExcluir "

	''' <summary>
	''' Consulta um comando que serve para excluir um registro na tabela RESGATEPROGRAMAFIDELIDADE
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
							  ByRef NoResgateProgramaFidelidade As Integer) As DbCommand

		' Declares only the key parameter and leaves it without a value for _excluir to fill.
		Dim SQL As String = ResgateProgramaFidelidadeDALSQL._consultarSQLDelete()

		Dim Cmd As New SqlCommand(SQL, conexao)


		Cmd.Parameters.Add("@No_ResgateProgramaFidelidade", SqlDbType.Int, 10, "No_ResgateProgramaFidelidade")


		Return Cmd
	End Function

#End Region

#End Region

End Class
