' Implements the SQL Server side of the IContaPosicaoLiquidezDAL contract. Each method takes its
' SQL text from ContaPosicaoLiquidezDALSQL and builds a SqlCommand on the connection held by the
' BancoDeDados argument. It binds integer codes or the fields of a ContaPosicaoLiquidezBO, then
' runs the command as a reader, a scalar or a non-query. Insert, update, delete and the row and
' table checksum updates get their commands from the private factory functions at the end, so
' callers only assign values. The class has no fields, so the connection and its open state belong
' entirely to the caller. Every SqlException is rethrown as an ExecuteSqlException whose message
' is merged from the command and the exception, with the SqlException kept as the inner exception.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ContaPosicaoLiquidezDALSqlServer
	Implements IContaPosicaoLiquidezDAL

	''' <summary>
	''' Runs the select built for the given codes and returns the open reader, which the caller must
	''' close. A zero code counts as not supplied: it still goes to the SQL builder as zero, but no
	''' parameter is bound for it.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaPosicaoLiquidez As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IContaPosicaoLiquidezDAL._consultar

		Dim DBCommand As SqlCommand

		' The codes go to the builder and are also bound below, so the placeholders in the
		' returned text must match the parameters added for nonzero codes. For example, codes 5
		' and 0 bind only @CdContaPosicaoLiquidez = 5.
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._consultarSQLSelect(CdContaPosicaoLiquidez, CdPessoaUsuaria)

		DBCommand = New SqlCommand(SQL, BDados.Conexao)

		If CdContaPosicaoLiquidez <> 0 Then
			With DBCommand
				.Parameters.Add("@CdContaPosicaoLiquidez", SqlDbType.Int)
				.Parameters("@CdContaPosicaoLiquidez").Value = CdContaPosicaoLiquidez
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With DBCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			Dim Dr As SqlDataReader
			Dr = DBCommand.ExecuteReader()
			Return Dr
		Catch ex As SqlException
			' The merged text is built from the command as an IDbCommand plus the exception, and
			' the original SqlException is kept as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Follows the same binding rule as _consultar but uses the _obter select. Both codes are
	''' required by the signature, yet a zero one is still left unbound. The returned reader stays
	''' open for the caller to close.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IContaPosicaoLiquidezDAL._obter

		Dim DBCommand As SqlCommand
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._obterSQLSelect(CdContaPosicaoLiquidez, CdPessoaUsuaria)

		DBCommand = New SqlCommand(SQL, BDados.Conexao)

		If CdContaPosicaoLiquidez <> 0 Then
			With DBCommand
				.Parameters.Add("@CdContaPosicaoLiquidez", SqlDbType.Int)
				.Parameters("@CdContaPosicaoLiquidez").Value = CdContaPosicaoLiquidez
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With DBCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			Dim Dr As SqlDataReader
			Dr = DBCommand.ExecuteReader()
			Return Dr
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Inserts one row from the business object. _consultarComandoIncluir declares every parameter
	''' without a value, and SqlClient rejects a declared parameter with no value, so each branch
	''' below assigns either the field or DBNull.Value.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO) Implements IContaPosicaoLiquidezDAL._incluir

		Dim DBCommand As DbCommand
		DBCommand = _consultarComandoIncluir(BDados.Conexao)

		With ContaPosicaoLiquidezBO
			' If the key is numeric, comparing it with Nothing is the same as comparing it with
			' its default 0, so a zero key is written as NULL rather than 0.
			If .CdContaPosicaoLiquidez <> Nothing Then
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = .CdContaPosicaoLiquidez
			Else
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = DBNull.Value
			End If
			' These fields are tested with IsDBNull, so only a field that actually holds
			' DBNull.Value becomes NULL; a plain zero or False is written as it is.
			If Not IsDBNull(.CdNivel1) Then
				DBCommand.Parameters("@Cd_Nivel1").Value = .CdNivel1
			Else
				DBCommand.Parameters("@Cd_Nivel1").Value = DBNull.Value
			End If
			If Not IsDBNull(.CdNivel2) Then
				DBCommand.Parameters("@Cd_Nivel2").Value = .CdNivel2
			Else
				DBCommand.Parameters("@Cd_Nivel2").Value = DBNull.Value
			End If
			If Not IsDBNull(.CdNivel3) Then
				DBCommand.Parameters("@Cd_Nivel3").Value = .CdNivel3
			Else
				DBCommand.Parameters("@Cd_Nivel3").Value = DBNull.Value
			End If
			If .CdPessoaUsuaria <> Nothing Then
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If
			If Not IsDBNull(.IcSincronizado) Then
				DBCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				DBCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If
			' A Nothing name becomes NULL, while an empty string is sent as an empty string.
			If .NmContaPosicaoLiquidez IsNot Nothing Then
				DBCommand.Parameters("@Nm_ContaPosicaoLiquidez").Value = .NmContaPosicaoLiquidez
			Else
				DBCommand.Parameters("@Nm_ContaPosicaoLiquidez").Value = DBNull.Value
			End If
		End With

		Try
			DBCommand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO) Implements IContaPosicaoLiquidezDAL._alterar

		Dim DBCommand As DbCommand
		DBCommand = _consultarComandoAtualizar(BDados.Conexao)

		With ContaPosicaoLiquidezBO
			If .CdContaPosicaoLiquidez <> Nothing Then
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = .CdContaPosicaoLiquidez
			Else
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = DBNull.Value
			End If
			If Not IsDBNull(.CdNivel1) Then
				DBCommand.Parameters("@Cd_Nivel1").Value = .CdNivel1
			Else
				DBCommand.Parameters("@Cd_Nivel1").Value = DBNull.Value
			End If
			If Not IsDBNull(.CdNivel2) Then
				DBCommand.Parameters("@Cd_Nivel2").Value = .CdNivel2
			Else
				DBCommand.Parameters("@Cd_Nivel2").Value = DBNull.Value
			End If
			If Not IsDBNull(.CdNivel3) Then
				DBCommand.Parameters("@Cd_Nivel3").Value = .CdNivel3
			Else
				DBCommand.Parameters("@Cd_Nivel3").Value = DBNull.Value
			End If
			If .CdPessoaUsuaria <> Nothing Then
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If
			If Not IsDBNull(.IcSincronizado) Then
				DBCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				DBCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If
			If .NmContaPosicaoLiquidez IsNot Nothing Then
				DBCommand.Parameters("@Nm_ContaPosicaoLiquidez").Value = .NmContaPosicaoLiquidez
			Else
				DBCommand.Parameters("@Nm_ContaPosicaoLiquidez").Value = DBNull.Value
			End If
		End With

		Try
			DBCommand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Deletes by the two codes. Unlike _incluir, the values are assigned directly, so a zero code
	''' is sent as 0, not NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) Implements IContaPosicaoLiquidezDAL._excluir

		Dim DBCommand As DbCommand
		' The helper only declares both parameters, so the two assignments that follow are what
		' give them values.
		DBCommand = _consultarComandoExcluir(BDados.Conexao, CdContaPosicaoLiquidez, CdPessoaUsuaria)
		DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = CdContaPosicaoLiquidez
		DBCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

		Try
			DBCommand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Reports whether the existence query returns a nonempty first value. Zero codes are left
	''' unbound, following the same rule as _consultar.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IContaPosicaoLiquidezDAL._existe

		Dim DBCommand As SqlCommand

		Dim SQL As String = ContaPosicaoLiquidezDALSQL._existeSQLSelect(CdContaPosicaoLiquidez, CdPessoaUsuaria)

		DBCommand = New SqlCommand(SQL, BDados.Conexao)

		If CdContaPosicaoLiquidez <> 0 Then
			With DBCommand
				.Parameters.Add("@CdContaPosicaoLiquidez", SqlDbType.Int)
				.Parameters("@CdContaPosicaoLiquidez").Value = CdContaPosicaoLiquidez
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With DBCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			' ExecuteScalar yields Nothing when the query returns no rows, and VB treats Nothing
			' as equal to String.Empty, so no row gives False. Any first value, such as 1, becomes
			' "1" and gives True.
			Dim Existe As String = DBCommand.ExecuteScalar()
			If Not (Existe = String.Empty) Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Returns the first column of the first row of the identifier query, converted implicitly to
	''' Integer. No parameters are bound.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaPosicaoLiquidezDAL._consultarIdentificador

		Dim DBCommand As SqlCommand

		Dim SQL As String = ContaPosicaoLiquidezDALSQL._consultarSQLSelectIdentificador

		DBCommand = New SqlCommand(SQL, BDados.Conexao)

		Try
			Return DBCommand.ExecuteScalar
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Reads the checksum number for one row and returns 0 when the result is DBNull. Here the
	''' codes are tested against Nothing, which for Integer is the same as testing against 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IContaPosicaoLiquidezDAL._obterNoCheckSum

		Dim DBCommand As SqlCommand
		Dim SQLSelect As String = ContaPosicaoLiquidezDALSQL._obterNoCheckSumSQLSelect(CdContaPosicaoLiquidez, CdPessoaUsuaria)

		DBCommand = New SqlCommand(SQLSelect, BDados.Conexao)

		If CdContaPosicaoLiquidez <> Nothing Then
			With DBCommand
				.Parameters.Add("@CdContaPosicaoLiquidez", SqlDbType.Int)
				.Parameters("@CdContaPosicaoLiquidez").Value = CdContaPosicaoLiquidez
			End With
		End If

		If CdPessoaUsuaria <> Nothing Then
			With DBCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			' The scalar is read once for the DBNull test, and the query runs again to produce the
			' returned value, so both runs must see the same row.
			If IsDBNull(DBCommand.ExecuteScalar) Then
				Return 0
			Else
				Return DBCommand.ExecuteScalar()
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Function

	''' <summary>
	''' Runs the row checksum update for the object's two keys. Only those two fields are bound, and
	''' a zero key is sent as NULL.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO) Implements IContaPosicaoLiquidezDAL._atualizarCheckSumDeRegistroPAF

		Dim DBCommand As DbCommand
		DBCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With ContaPosicaoLiquidezBO
			If .CdContaPosicaoLiquidez <> Nothing Then
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = .CdContaPosicaoLiquidez
			Else
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = DBNull.Value
			End If
			If .CdPessoaUsuaria <> Nothing Then
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If
		End With

		Try
			DBCommand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Runs the table-wide checksum update, whose command has no parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaPosicaoLiquidezDAL._atualizarCheckSumDeTabelaPAF

		Dim DBCommand As DbCommand
		DBCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			DBCommand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Returns True only when the table validation query yields 0. Any other number leaves the flag
	''' False; for example, a scalar of 3 gives False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaPosicaoLiquidezDAL._validarCheckSumDeTabelaPAF

		Dim DBCommand As SqlCommand
		Dim IndicadorValido As Boolean = False

		Dim SQL As String = ContaPosicaoLiquidezDALSQL._selectValidarCheckSumDeTabelaPAFSQL

		DBCommand = New SqlCommand(SQL, BDados.Conexao)

		Try
			' ExecuteScalar returns Object, so this comparison with the integer 0 is resolved at
			' run time.
			If DBCommand.ExecuteScalar = 0 Then
				IndicadorValido = True
			End If
			Return IndicadorValido
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaPosicaoLiquidezBO As ContaPosicaoLiquidezBO) As Boolean Implements IContaPosicaoLiquidezDAL._validarCheckSumDeRegistroPAF

		Dim DBCommand As SqlCommand
		' Starts as False by default, and only a scalar of 0 sets it to True.
		Dim IndicadorValido As Boolean

		Dim SQL As String = ContaPosicaoLiquidezDALSQL._selectValidarCheckSumDeRegistroPAFSQL

		DBCommand = New SqlCommand(SQL, BDados.Conexao)

		With ContaPosicaoLiquidezBO
			If .CdContaPosicaoLiquidez <> Nothing Then
				DBCommand.Parameters.Add("@Cd_ContaPosicaoLiquidez", SqlDbType.Int)
				DBCommand.Parameters("@Cd_ContaPosicaoLiquidez").Value = .CdContaPosicaoLiquidez
			End If
			If .CdPessoaUsuaria <> Nothing Then
				DBCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
				DBCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			End If
		End With

		Try
			If DBCommand.ExecuteScalar = 0 Then
				IndicadorValido = True
			End If
			Return IndicadorValido
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DirectCast(DBCommand, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Builds the insert command with all seven parameters declared. The third argument is the
	''' declared size, and the last one names the source column that data adapters use to fill the
	''' value from a row.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		Dim DBCommand As SqlCommand
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._consultarSQLInsert

		DBCommand = New SqlCommand(SQL, conexao)

		' All parameters are Int except @Ic_Sincronizado, which is Bit, and
		' @Nm_ContaPosicaoLiquidez, which is VarChar of 50.
		DBCommand.Parameters.Add("@Cd_ContaPosicaoLiquidez",SqlDbType.Int, 10, "Cd_ContaPosicaoLiquidez")
		DBCommand.Parameters.Add("@Cd_Nivel1",SqlDbType.Int, 10, "Cd_Nivel1")
		DBCommand.Parameters.Add("@Cd_Nivel2",SqlDbType.Int, 10, "Cd_Nivel2")
		DBCommand.Parameters.Add("@Cd_Nivel3",SqlDbType.Int, 10, "Cd_Nivel3")
		DBCommand.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		DBCommand.Parameters.Add("@Ic_Sincronizado",SqlDbType.Bit, 6, "Ic_Sincronizado")
		DBCommand.Parameters.Add("@Nm_ContaPosicaoLiquidez",SqlDbType.VarChar, 50, "Nm_ContaPosicaoLiquidez")

		Return DBCommand

	End Function

	''' <summary>
	''' Declares the same seven parameters as the insert command, so _alterar can assign them
	''' exactly as _incluir does. Both lists must stay in step with the insert and update texts.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		Dim DBCommand As SqlCommand
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._consultarSQLUpdate

		DBCommand = New SqlCommand(SQL, conexao)

		DBCommand.Parameters.Add("@Cd_ContaPosicaoLiquidez",SqlDbType.Int, 10, "Cd_ContaPosicaoLiquidez")
		DBCommand.Parameters.Add("@Cd_Nivel1",SqlDbType.Int, 10, "Cd_Nivel1")
		DBCommand.Parameters.Add("@Cd_Nivel2",SqlDbType.Int, 10, "Cd_Nivel2")
		DBCommand.Parameters.Add("@Cd_Nivel3",SqlDbType.Int, 10, "Cd_Nivel3")
		DBCommand.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		DBCommand.Parameters.Add("@Ic_Sincronizado",SqlDbType.Bit, 6, "Ic_Sincronizado")
		DBCommand.Parameters.Add("@Nm_ContaPosicaoLiquidez",SqlDbType.VarChar, 50, "Nm_ContaPosicaoLiquidez")

		Return DBCommand

	End Function

	''' <summary>
	''' Declares the two key parameters without values; _excluir assigns them after this returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdContaPosicaoLiquidez As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

		Dim DBCommand As SqlCommand
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._consultarSQLDelete

		DBCommand = New SqlCommand(SQL, conexao)

		DBCommand.Parameters.Add("@Cd_ContaPosicaoLiquidez", SqlDbType.Int, 10, "Cd_ContaPosicaoLiquidez")
		DBCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return DBCommand

	End Function

	''' <summary>
	''' Declares the two key parameters for the row checksum update; _atualizarCheckSumDeRegistroPAF
	''' assigns their values, using NULL for zero keys.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

		Dim DBCommand As SqlCommand
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

		DBCommand = New SqlCommand(SQL, conexao)

		DBCommand.Parameters.Add("@Cd_ContaPosicaoLiquidez", SqlDbType.Int, 10, "Cd_ContaPosicaoLiquidez")
		DBCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return DBCommand

	End Function

	''' <summary>
	''' Wraps the table checksum update text in a command that has no parameters.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

		Dim DBCommand As SqlCommand
		Dim SQL As String = ContaPosicaoLiquidezDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

		DBCommand = New SqlCommand(SQL, conexao)

		Return DBCommand

	End Function

End Class
