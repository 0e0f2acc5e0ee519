' Reads and writes expense-document-type rows on SQL Server through the connection held by the
' caller's BancoDeDados. Each query method gets its SQL text from TipoDocumentoDespesaDALSQL,
' binds only the filters that are set, and runs it. The insert, update and delete methods take
' ready-made parameterized commands from the private _consultarComando* helpers and then fill in
' the values by name. Every SqlException is rethrown as an ExecuteSqlException that carries the
' command merged with its parameters; other exceptions are rethrown as they are.
Imports BriviLio.Valor.Comum

Public Class TipoDocumentoDespesaDALSqlServer
	Implements ITipoDocumentoDespesaDAL

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoDocumentoDespesa As Int32 = 0, Optional ByVal IcUtilizadoEmFolha As Int32 = -1) As System.Data.Common.DbDataReader Implements ITipoDocumentoDespesaDAL._consultar

		Dim sql As String = TipoDocumentoDespesaDALSQL._consultarSQLSelect(CdTipoDocumentoDespesa, IcUtilizadoEmFolha)
		Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdTipoDocumentoDespesa <> 0 Then
			With command
				.Parameters.Add("@CdTipoDocumentoDespesa", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoDespesa").Value = CdTipoDocumentoDespesa
			End With
		End If

		' Any value other than -1 is sent as a Bit, so 0 and 1 both filter the rows.
		If Not IcUtilizadoEmFolha = -1 Then
			With command
				.Parameters.Add("@IcUtilizadoEmFolha", SqlDbType.Bit)
				.Parameters("@IcUtilizadoEmFolha").Value = IcUtilizadoEmFolha
			End With
		End If

		Try
			' The reader stays open on the shared connection, and the caller must close it before
			' it runs another command on that connection.
			Return command.ExecuteReader()
		Catch ex As SqlClient.SqlException
			' The message merges the SQL text with the parameter values, so the failing statement
			' can be seen in full.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function


	''' <summary>
	''' With a code of 0, no parameter is added and the builder's text runs without one.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Int32) As System.Data.Common.DbDataReader Implements ITipoDocumentoDespesaDAL._obter

		Dim sql As String = TipoDocumentoDespesaDALSQL._obterSQLSelect(CdTipoDocumentoDespesa)
		Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdTipoDocumentoDespesa <> 0 Then
			With command
				.Parameters.Add("@CdTipoDocumentoDespesa", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoDespesa").Value = CdTipoDocumentoDespesa
			End With
		End If

		Try
			Return command.ExecuteReader()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function


	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDocumentoDespesaBO As TipoDocumentoDespesaBO) Implements ITipoDocumentoDespesaDAL._incluir

		Dim command As System.Data.Common.DbCommand

		' The helper declares the parameters, and the values below are set by name. The names used
		' here must match the names the helper declares.
		command = _consultarComandoIncluir(BDados.Conexao)

		With TipoDocumentoDespesaBO
			' A code equal to its type's default value (for example 0) is stored as DBNull.
			If Not .CdTipoDocumentoDespesa = Nothing Then
				command.Parameters("@Cd_TipoDocumentoDespesa").Value = .CdTipoDocumentoDespesa
			Else
				command.Parameters("@Cd_TipoDocumentoDespesa").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.IcUtilizadoEmFolha) Then
				command.Parameters("@Ic_UtilizadoEmFolha").Value = .IcUtilizadoEmFolha
			Else
				command.Parameters("@Ic_UtilizadoEmFolha").Value = System.Convert.DBNull
			End If

			' A missing name becomes an empty string, not DBNull.
			If Not .NmTipoDocumentoDespesa Is Nothing Then
				command.Parameters("@Nm_TipoDocumentoDespesa").Value = .NmTipoDocumentoDespesa
			Else
				command.Parameters("@Nm_TipoDocumentoDespesa").Value = String.Empty
			End If

		End With

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDocumentoDespesaBO As TipoDocumentoDespesaBO) Implements ITipoDocumentoDespesaDAL._alterar

		Dim command As System.Data.Common.DbCommand

		' The values are bound the same way as in _incluir, but against the update command.
		command = _consultarComandoAtualizar(BDados.Conexao)

		With TipoDocumentoDespesaBO
			If Not .CdTipoDocumentoDespesa = Nothing Then
				command.Parameters("@Cd_TipoDocumentoDespesa").Value = .CdTipoDocumentoDespesa
			Else
				command.Parameters("@Cd_TipoDocumentoDespesa").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.IcUtilizadoEmFolha) Then
				command.Parameters("@Ic_UtilizadoEmFolha").Value = .IcUtilizadoEmFolha
			Else
				command.Parameters("@Ic_UtilizadoEmFolha").Value = System.Convert.DBNull
			End If

			If Not .NmTipoDocumentoDespesa Is Nothing Then
				command.Parameters("@Nm_TipoDocumentoDespesa").Value = .NmTipoDocumentoDespesa
			Else
				command.Parameters("@Nm_TipoDocumentoDespesa").Value = String.Empty
			End If

		End With

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Int32) Implements ITipoDocumentoDespesaDAL._excluir

		Dim command As System.Data.Common.DbCommand

		' The helper only declares @Cd_TipoDocumentoDespesa, and its value is assigned on the next
		' line.
		command = _consultarComandoExcluir(BDados.Conexao, CdTipoDocumentoDespesa)

		command.Parameters("@Cd_TipoDocumentoDespesa").Value = CdTipoDocumentoDespesa

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Returns True when the scalar query gives back a non-empty string value.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Int32) As Boolean Implements ITipoDocumentoDespesaDAL._existe

		Dim sql As String = TipoDocumentoDespesaDALSQL._existeSQLSelect(CdTipoDocumentoDespesa)
		Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)
		Dim result As String

		If CdTipoDocumentoDespesa <> 0 Then
			With command
				.Parameters.Add("@CdTipoDocumentoDespesa", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoDespesa").Value = CdTipoDocumentoDespesa
			End With
		End If

		Try
			' When no row matches, ExecuteScalar returns Nothing. In a Visual Basic string
			' comparison Nothing equals String.Empty, so the method returns False.
			result = command.ExecuteScalar()
			If Not result = String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' The scalar result is converted implicitly to Integer as it is returned, and no parameters
	''' are bound.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoDocumentoDespesaDAL._consultarIdentificador

		Dim sql As String = TipoDocumentoDespesaDALSQL._consultarSQLSelectIdentificador()
		Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)

		Try
			Return command.ExecuteScalar()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' The scalar query runs twice: first to test for DBNull, then again to return the value. A
	''' DBNull result returns Nothing, which becomes 0 for Int32. For example, a row whose checksum
	''' column is NULL yields 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Int32) As Int32 Implements ITipoDocumentoDespesaDAL._obterNoCheckSum

		Dim sql As String = TipoDocumentoDespesaDALSQL._obterNoCheckSumSQLSelect(CdTipoDocumentoDespesa)
		Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)

		' Comparing an Int32 with Nothing is the same as comparing it with 0, so a code of 0 binds
		' no parameter.
		If Not CdTipoDocumentoDespesa = Nothing Then
			With command
				.Parameters.Add("@CdTipoDocumentoDespesa", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoDespesa").Value = CdTipoDocumentoDespesa
			End With
		End If

		Try
			If IsDBNull(command.ExecuteScalar()) Then
				Return Nothing
			Else
				Return command.ExecuteScalar
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function


	''' <summary>
	''' Builds the insert command with three named parameters, each mapped to a source column.
	''' Because the VarChar size is 30, a longer name is cut to 30 characters when it is sent.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		Dim sql As String = TipoDocumentoDespesaDALSQL._consultarSQLInsert()

		Dim Comando As New SqlClient.SqlCommand(sql, conexao)

		Comando.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")
		Comando.Parameters.Add("@Ic_UtilizadoEmFolha", SqlDbType.Bit, 6, "Ic_UtilizadoEmFolha")
		Comando.Parameters.Add("@Nm_TipoDocumentoDespesa", SqlDbType.VarChar, 30, "Nm_TipoDocumentoDespesa")

		_consultarComandoIncluir = Comando

	End Function

	''' <summary>
	''' This mirrors the insert helper's parameter set, so _alterar can bind values with the same
	''' code as _incluir.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		Dim sql As String = TipoDocumentoDespesaDALSQL._consultarSQLUpdate()

		Dim Comando As New SqlClient.SqlCommand(sql, conexao)

		Comando.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")
		Comando.Parameters.Add("@Ic_UtilizadoEmFolha", SqlDbType.Bit, 6, "Ic_UtilizadoEmFolha")
		Comando.Parameters.Add("@Nm_TipoDocumentoDespesa", SqlDbType.VarChar, 30, "Nm_TipoDocumentoDespesa")

		_consultarComandoAtualizar = Comando

	End Function

	''' <summary>
	''' The code argument is not used here; only the parameter is declared, and the caller sets its
	''' value.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoDocumentoDespesa As Int32) As System.Data.Common.DbCommand

		Dim sql As String = TipoDocumentoDespesaDALSQL._consultarSQLDelete()

		Dim Comando As New SqlClient.SqlCommand(sql, conexao)

		Comando.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")

		_consultarComandoExcluir = Comando

	End Function

End Class
