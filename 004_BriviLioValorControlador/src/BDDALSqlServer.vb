' Implements IBDDAL against SQL Server for records that describe a registered database (BDBO).
' Each public operation gets its SQL text from BDDALSQL and builds a SqlCommand on the connection
' held by the BancoDeDados it receives. It binds only the parameters that the operation needs and
' then runs the command. A SqlException is wrapped in ExecuteSqlException, together with the text
' that MergeSqlEParametro builds from the command; any other exception is thrown again. Readers
' are returned open, and nothing here closes them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class BDDALSqlServer
	Implements IBDDAL
	Public Sub New()
	End Sub
	Private Function IBDDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal IdBD As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal NmFantasiaCliente As String = "") As DbDataReader Implements IBDDAL._consultar
		Dim sql As String = BDDALSQL._consultarSQLSelect(IdBD, IdCliente, NmFantasiaCliente)

		' BDados.Conexao must really be a SqlConnection. Otherwise this cast throws before any SQL
		' runs.
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		If Not IdBD.Equals(0) Then
			With cmd
				.Parameters.Add("@IdBD", SqlDbType.Int)
				.Parameters("@IdBD").Value = IdBD
			End With
		End If
		If Not IdCliente.Equals(0) Then
			With cmd
				.Parameters.Add("@IdCliente", SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If
		' A name made only of spaces counts as no filter, but when a name is bound its value is
		' sent untrimmed.
		If Not NmFantasiaCliente.Trim.Equals(String.Empty) Then
			With cmd
				.Parameters.Add("@NmFantasiaCliente", SqlDbType.VarChar)
				.Parameters("@NmFantasiaCliente").Value = NmFantasiaCliente
			End With
		End If

		Try
			Return cmd.ExecuteReader
		Catch ex As SqlException
			' SQL errors reach callers as ExecuteSqlException. The original SqlException is kept
			' as the inner exception.
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Reads one record by id. As in the query above, an IdBD of zero binds no parameter.
	''' </summary>
	Private Function IBDDAL_obter(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) As DbDataReader Implements IBDDAL._obter
		Dim sql As String = BDDALSQL._obterSQLSelect(IdBD)

		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		If Not IdBD.Equals(0) Then
			With cmd
				.Parameters.Add("@IdBD", SqlDbType.Int)
				.Parameters("@IdBD").Value = IdBD
			End With
		End If

		Try
			Return cmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Maps each BDBO member onto the ten parameters that _consultarComandoIncluir declared. A
	''' Nothing string is sent as an empty string, and a zero id is sent as SQL NULL.
	''' </summary>
	Private Sub IBDDAL_incluir(ByRef BDados As BancoDeDados, ByRef BDBO As BDBO) Implements IBDDAL._incluir
		Dim cmd As DbCommand

		cmd = _consultarComandoIncluir(BDados.Conexao)

		With BDBO

			If Not .DsConexao Is Nothing Then
				cmd.Parameters("@DsConexao").Value = .DsConexao
			Else
				cmd.Parameters("@DsConexao").Value = String.Empty
			End If

			If Not .DsFormatoData Is Nothing Then
				cmd.Parameters("@DsFormatoData").Value = .DsFormatoData
			Else
				cmd.Parameters("@DsFormatoData").Value = String.Empty
			End If

			' A zero IdBD becomes DBNull, not 0, so an id that was never set reaches the database
			' as NULL.
			If Not .IdBD.Equals(0) Then
				cmd.Parameters("@IdBD").Value = .IdBD
			Else
				cmd.Parameters("@IdBD").Value = System.Convert.DBNull
			End If

			If Not .IdCliente.Equals(0) Then
				cmd.Parameters("@IdCliente").Value = .IdCliente
			Else
				cmd.Parameters("@IdCliente").Value = System.Convert.DBNull
			End If

			If Not .NmBD Is Nothing Then
				cmd.Parameters("@NmBD").Value = .NmBD
			Else
				cmd.Parameters("@NmBD").Value = String.Empty
			End If

			If Not .NmEstanciaBD Is Nothing Then
				cmd.Parameters("@NmEstanciaBD").Value = .NmEstanciaBD
			Else
				cmd.Parameters("@NmEstanciaBD").Value = String.Empty
			End If

			If Not .NmFantasiaCliente Is Nothing Then
				cmd.Parameters("@NmFantasiaCliente").Value = .NmFantasiaCliente
			Else
				cmd.Parameters("@NmFantasiaCliente").Value = String.Empty
			End If

			' The No* members are tested for DBNull.Value rather than for zero. So a value of 0 is
			' written as 0, while DBNull.Value is written as NULL.
			If Not IsDBNull(.NoLocalidadeBD) Then
				cmd.Parameters("@NoLocalidadeBD").Value = .NoLocalidadeBD
			Else
				cmd.Parameters("@NoLocalidadeBD").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.NoPorta) Then
				cmd.Parameters("@NoPorta").Value = .NoPorta
			Else
				cmd.Parameters("@NoPorta").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.NoTipoBD) Then
				cmd.Parameters("@NoTipoBD").Value = .NoTipoBD
			Else
				cmd.Parameters("@NoTipoBD").Value = System.Convert.DBNull
			End If

		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Uses the same mapping rules as the insert, but on the update command. The two blocks must
	''' stay in step whenever a column is added or changed.
	''' </summary>
	Private Sub IBDDAL_alterar(ByRef BDados As BancoDeDados, ByRef BDBO As BDBO) Implements IBDDAL._alterar
		Dim cmd As DbCommand

		cmd = _consultarComandoAtualizar(BDados.Conexao)

		With BDBO

			If Not .DsConexao Is Nothing Then
				cmd.Parameters("@DsConexao").Value = .DsConexao
			Else
				cmd.Parameters("@DsConexao").Value = String.Empty
			End If

			If Not .DsFormatoData Is Nothing Then
				cmd.Parameters("@DsFormatoData").Value = .DsFormatoData
			Else
				cmd.Parameters("@DsFormatoData").Value = String.Empty
			End If

			If Not .IdBD.Equals(0) Then
				cmd.Parameters("@IdBD").Value = .IdBD
			Else
				cmd.Parameters("@IdBD").Value = System.Convert.DBNull
			End If

			If Not .IdCliente.Equals(0) Then
				cmd.Parameters("@IdCliente").Value = .IdCliente
			Else
				cmd.Parameters("@IdCliente").Value = System.Convert.DBNull
			End If

			If Not .NmBD Is Nothing Then
				cmd.Parameters("@NmBD").Value = .NmBD
			Else
				cmd.Parameters("@NmBD").Value = String.Empty
			End If

			If Not .NmEstanciaBD Is Nothing Then
				cmd.Parameters("@NmEstanciaBD").Value = .NmEstanciaBD
			Else
				cmd.Parameters("@NmEstanciaBD").Value = String.Empty
			End If

			If Not .NmFantasiaCliente Is Nothing Then
				cmd.Parameters("@NmFantasiaCliente").Value = .NmFantasiaCliente
			Else
				cmd.Parameters("@NmFantasiaCliente").Value = String.Empty
			End If

			If Not IsDBNull(.NoLocalidadeBD) Then
				cmd.Parameters("@NoLocalidadeBD").Value = .NoLocalidadeBD
			Else
				cmd.Parameters("@NoLocalidadeBD").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.NoPorta) Then
				cmd.Parameters("@NoPorta").Value = .NoPorta
			Else
				cmd.Parameters("@NoPorta").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.NoTipoBD) Then
				cmd.Parameters("@NoTipoBD").Value = .NoTipoBD
			Else
				cmd.Parameters("@NoTipoBD").Value = System.Convert.DBNull
			End If

		End With


		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	Private Sub IBDDAL_excluir(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) Implements IBDDAL._excluir
		Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdBD)
		cmd.Parameters("@IdBD").Value = IdBD
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' When no row matches, ExecuteScalar returns Nothing. CType gives Nothing, and in VB Nothing =
	''' String.Empty is True, so the method returns False. Any non-empty string returns True.
	''' </summary>
	Private Function IBDDAL_existe(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) As Boolean Implements IBDDAL._existe
		Dim sql As String = BDDALSQL._existeSQLSelect(IdBD)

		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		If Not IdBD.Equals(0) Then
			With cmd
				.Parameters.Add("@IdBD", SqlDbType.Int)
				.Parameters("@IdBD").Value = IdBD
			End With
		End If

		Try
			Dim existeNome As String = CType(cmd.ExecuteScalar, String)
			If Not (existeNome = String.Empty) Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Takes no parameters. Whatever single value the SQL produces is converted to Integer by
	''' CType.
	''' </summary>
	Private Function IBDDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBDDAL._consultarIdentificador
		Dim sql As String = BDDALSQL._consultarSQLSelectIdentificador()
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		Try
			Return CType(cmd.ExecuteScalar(), Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Private Function IBDDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) As Integer Implements IBDDAL._obterNoCheckSum
		Dim sql As String
		sql = BDDALSQL._obterNoCheckSumSQLSelect(IdBD)

		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		If Not IdBD.Equals(0) Then
			With cmd
				.Parameters.Add("@IdBD", SqlDbType.Int)
				.Parameters("@IdBD").Value = IdBD
			End With
		End If

		Try
			' The scalar query runs once for this DBNull test and a second time for the value it
			' returns. A DBNull result gives 0. A result of Nothing, when no row matches, also
			' gives 0 through CType.
			If IsDBNull(cmd.ExecuteScalar) Then
				Return 0
			End If
			Return CType(cmd.ExecuteScalar, Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Runs the IBPT query with no parameters and hands the open reader to the caller.
	''' </summary>
	Private Function IBDDAL_consultarImpostoIBPT(ByRef BDados As BancoDeDados) As DbDataReader Implements IBDDAL._consultarImpostoIBPT
		Dim sql As String
		sql = BDDALSQL._consultarImpostoIBPTSQL()

		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

		Try
			Return cmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	':: IMPLEMENTAÇAO :: METODOS PRIVADOS ::

#Region "Comandos Insert/Update/Delete"
	''' <summary>
	''' Declares every insert parameter with its SqlDbType, size and source column, but assigns no
	''' values. The names must match those that IBDDAL_incluir looks up, because looking up a
	''' missing name in the collection throws.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String = BDDALSQL._consultarSQLInsert()

		Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

		With cmd
			.Parameters.Add("@DsConexao", SqlDbType.VarChar, 300, "DsConexao")
			.Parameters.Add("@DsFormatoData", SqlDbType.VarChar, 20, "DsFormatoData")
			.Parameters.Add("@IdBD", SqlDbType.Int, 10, "IdBD")
			.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
			.Parameters.Add("@NmBD", SqlDbType.VarChar, 50, "NmBD")
			.Parameters.Add("@NmEstanciaBD", SqlDbType.VarChar, 50, "NmEstanciaBD")
			.Parameters.Add("@NmFantasiaCliente", SqlDbType.VarChar, 100, "NmFantasiaCliente")
			.Parameters.Add("@NoLocalidadeBD", SqlDbType.Int, 10, "NoLocalidadeBD")
			.Parameters.Add("@NoPorta", SqlDbType.Int, 10, "NoPorta")
			.Parameters.Add("@NoTipoBD", SqlDbType.Int, 10, "NoTipoBD")


		End With

		Return cmd

	End Function
	''' <summary>
	''' Declares the same parameter set as the insert helper. IBDDAL_alterar relies on the same
	''' names.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String = BDDALSQL._consultarSQLUpdate()

		Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

		With cmd
			.Parameters.Add("@DsConexao", SqlDbType.VarChar, 300, "DsConexao")
			.Parameters.Add("@DsFormatoData", SqlDbType.VarChar, 20, "DsFormatoData")
			.Parameters.Add("@IdBD", SqlDbType.Int, 10, "IdBD")
			.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
			.Parameters.Add("@NmBD", SqlDbType.VarChar, 50, "NmBD")
			.Parameters.Add("@NmEstanciaBD", SqlDbType.VarChar, 50, "NmEstanciaBD")
			.Parameters.Add("@NmFantasiaCliente", SqlDbType.VarChar, 100, "NmFantasiaCliente")
			.Parameters.Add("@NoLocalidadeBD", SqlDbType.Int, 10, "NoLocalidadeBD")
			.Parameters.Add("@NoPorta", SqlDbType.Int, 10, "NoPorta")
			.Parameters.Add("@NoTipoBD", SqlDbType.Int, 10, "NoTipoBD")

		End With

		Return cmd

	End Function
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdBD As Integer) As DbCommand
		Dim sql As String = BDDALSQL._consultarSQLDelete()

		Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

		With cmd
			.Parameters.Add("@IdBD", SqlDbType.Int, 10, "IdBD")
		End With

		Return cmd

	End Function
#End Region
End Class
