' Reads and writes CarCob rows in SQL Server, where each row is keyed by CdCarCob and
' CdPessoaUsuaria. CarCobDALSQL supplies the SQL text. This class binds parameters and runs each
' command on BancoDeDados.Conexao. Write methods get their prepared commands from the helpers in
' the last region, then fill in values from a CarCobBO. A key of 0 means "not given": query
' methods leave it unbound, and write methods send DBNull. Each SqlException is wrapped in an
' ExecuteSqlException whose message merges the command and the error.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

''' <summary>
''' Every implementation member is Private, so callers reach this class only through an ICarCobDAL
''' reference.
''' </summary>
Public Class CarCobDALSqlServer
	Implements ICarCobDAL

#Region "Métodos de Consulta Públicos"

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCarCob As Int32  = 0, Optional ByVal CdPessoaUsuaria As Int32  = 0) As System.Data.Common.DbDataReader Implements ICarCobDAL._consultar
		Dim Sql As String = CarCobDALSQL._consultarSQLSelect(CdCarCob, CdPessoaUsuaria)
		Dim SqlCmd As New SqlCommand( Sql, BDados.Conexao )

	  
		' A zero key is treated as absent and no parameter is added for it.
		If Not CdCarCob = 0 Then
			With SqlCmd
				.Parameters.Add("@CdCarCob", SqlDbType.Int)
				.Parameters("@CdCarCob").Value = CdCarCob
			End With
		End If 

		If Not CdPessoaUsuaria = 0 Then
			With SqlCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If 

		Try
			Dim List As SqlDataReader = SqlCmd.ExecuteReader()


			' The reader stays open on the caller's connection, and closing it is left to the
			' caller.
			Return List
		Catch ex As SqlClient.SqlException
			' The merged text lets the failing SQL and its parameter values show up in the wrapped
			' exception.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd,ex), ex)
		Catch ex As Exception
			' Exceptions that are not SQL errors pass to the caller without being wrapped.
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Works like _consultar, except both keys are required arguments. The same zero-means-unbound
	''' rule applies.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCarCob As Int32 , ByRef CdPessoaUsuaria As Int32 ) As System.Data.Common.DbDataReader Implements ICarCobDAL._obter
		Dim Sql As String = CarCobDALSQL._obterSQLSelect(CdCarCob,CdPessoaUsuaria)
		Dim SqlCmd As New SqlCommand( Sql, BDados.Conexao )


		If Not CdCarCob = 0 Then
			With SqlCmd
				.Parameters.Add("@CdCarCob", SqlDbType.Int)
				.Parameters("@CdCarCob").Value = CdCarCob
			End With
		End If 

		If Not CdPessoaUsuaria = 0 Then
			With SqlCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If 

		Try
			Dim List As SqlDataReader = SqlCmd.ExecuteReader()


			Return List
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#End Region

#Region "Métodos de Manipulação"

	''' <summary>
	''' The insert command comes from _consultarComandoIncluir with four typed parameters, and each
	''' one is filled from the business object before it runs.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO) Implements ICarCobDAL._incluir
		Dim Cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)


		With CarCobBO
			' A zero key is stored as NULL rather than 0.
			If .CdCarCob <> 0	Then Cmd.Parameters("@Cd_CarCob").Value = .CdCarCob Else Cmd.Parameters("@Cd_CarCob").Value = System.Convert.DBNull
			If .CdPessoaUsuaria <> 0	Then Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
			' IcSincronizado is sent as it is unless it holds DBNull.
			If Not IsDBNull(.IcSincronizado) Then Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			' Only Nothing becomes NULL. An empty name is sent as an empty string.
			If Not .NmCarCob Is Nothing Then Cmd.Parameters("@Nm_CarCob").Value = .NmCarCob Else Cmd.Parameters("@Nm_CarCob").Value = System.Convert.DBNull
		End With

		Try
			Cmd.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Uses the same value mapping as _incluir. Which columns change, and which keys pick the row,
	''' is set by the SQL from _consultarSQLUpdate.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO) Implements ICarCobDAL._alterar
		Dim Cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With CarCobBO
			If .CdCarCob <> 0	Then Cmd.Parameters("@Cd_CarCob").Value = .CdCarCob Else Cmd.Parameters("@Cd_CarCob").Value = System.Convert.DBNull
			If .CdPessoaUsuaria <> 0	Then Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
			If Not IsDBNull(.IcSincronizado) Then Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			If Not .NmCarCob Is Nothing Then Cmd.Parameters("@Nm_CarCob").Value = .NmCarCob Else Cmd.Parameters("@Nm_CarCob").Value = System.Convert.DBNull
		End With

		Try
			Cmd.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' The delete needs both keys.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCarCob As Int32 , ByRef CdPessoaUsuaria As Int32 ) Implements ICarCobDAL._excluir
		Dim Cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,CdCarCob,CdPessoaUsuaria)

		' These values are assigned directly, so a zero key is sent as 0, not as DBNull as in the
		' other write methods.
		Cmd.Parameters("@Cd_CarCob").Value = CdCarCob
		Cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

		Try
			Cmd.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd,ex), ex)
			
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#End Region

	''' <summary>
	''' Follows the same binding rules as _consultar and reduces the scalar result to a Boolean.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCarCob As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements ICarCobDAL._existe
		Dim Sql As String = CarCobDALSQL._existeSQLSelect(CdCarCob, CdPessoaUsuaria)
		Dim SqlCmd As New SqlCommand(Sql, BDados.Conexao)

		If Not CdCarCob = 0 Then
			With SqlCmd
				.Parameters.Add("@CdCarCob", SqlDbType.Int)
				.Parameters("@CdCarCob").Value = CdCarCob
			End With
		End If

		If Not CdPessoaUsuaria = 0 Then
			With SqlCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			' If there is no row, ExecuteScalar gives Nothing and CStr keeps it as Nothing.
			Dim obj = CStr(SqlCmd.ExecuteScalar())

	    ' VB's <> treats Nothing as equal to String.Empty, so no row returns False. Any non-empty
	    ' first value, such as 1, returns True.
	    If obj <> string.Empty then
	       Return true
	    Else
	       Return false
	    End if
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the first column of the first row converted to Integer. For example, a scalar of 42
	''' returns 42.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) as Integer Implements ICarCobDAL._consultarIdentificador
		Dim Sql As String = CarCobDALSQL._consultarSQLSelectIdentificador()
		Dim SqlCmd As New SqlCommand( Sql, BDados.Conexao )

		Try
			Return CType(SqlCmd.ExecuteScalar(), Integer)
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#Region "Métodos de Manipulação de CheckSum"

	''' <summary>
	''' Returns 0 when the checksum is absent. Otherwise it returns the stored value as an Integer.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCarCob As Int32 , ByRef CdPessoaUsuaria As Int32 ) As Integer Implements ICarCobDAL._obterNoCheckSum
		Dim Sql As String = CarCobDALSQL._obterNoCheckSumSQLSelect(CdCarCob, CdPessoaUsuaria)
		Dim SqlCmd As New SqlCommand( Sql, BDados.Conexao )


		If Not CdCarCob = 0 Then
			With SqlCmd
				.Parameters.Add("@CdCarCob", SqlDbType.Int)
				.Parameters("@CdCarCob").Value = CdCarCob
			End With
		End If 

		If Not CdPessoaUsuaria = 0 Then
			With SqlCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If 

		Try
			' The scalar query runs twice: once here to test for DBNull, which maps to 0, and
			' again below to read the value. If there is no row, the result is Nothing, which is
			' not DBNull, and CType then turns it into 0.
			If IsDBNull(SqlCmd.ExecuteScalar) Then
				Return 0
			Else
				Return CType(SqlCmd.ExecuteScalar, Integer)
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Recomputes the checksum of a single row. Only the two keys are bound, and zero keys become
	''' DBNull.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO) Implements ICarCobDAL._atualizarCheckSumDeRegistroPAF
		Dim Cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With CarCobBO
			If .CdCarCob <> 0	Then Cmd.Parameters("@Cd_CarCob").Value = .CdCarCob Else Cmd.Parameters("@Cd_CarCob").Value = System.Convert.DBNull
			If .CdPessoaUsuaria <> 0	Then Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
		End With

		Try
			Cmd.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs a table-wide checksum update that takes no parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICarCobDAL._atualizarCheckSumDeTabelaPAF
		Dim Cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			Cmd.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Only a scalar equal to 0 gives True. Any other value leaves retorno False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICarCobDAL._validarCheckSumDeTabelaPAF
		Dim Sql As String = CarCobDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim SqlCmd As New SqlCommand( Sql, BDados.Conexao )
		Dim retorno As Boolean = False

		Try
			' Comparing the Object result with 0 relies on late-bound comparison.
			If SqlCmd.ExecuteScalar = 0 Then
				retorno = true
			End If
			Return retorno
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Builds its own parameters instead of using a helper. The result is True only when the scalar
	''' equals 0.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO) As Boolean Implements ICarCobDAL._validarCheckSumDeRegistroPAF
		Dim Sql As String = CarCobDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim SqlCmd As New SqlCommand( Sql, BDados.Conexao )
		' Left at its default of False, which is the answer for any nonzero scalar.
		Dim retorno As Boolean

		SqlCmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
		SqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		With CarCobBO
			If .CdCarCob <> 0	Then SqlCmd.Parameters("@Cd_CarCob").Value = .CdCarCob Else SqlCmd.Parameters("@Cd_CarCob").Value = System.Convert.DBNull
			If .CdPessoaUsuaria <> 0	Then SqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else SqlCmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
		End With

		Try

			If SqlCmd.ExecuteScalar = 0 Then

				retorno = true
			End If
			Return retorno
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCmd,ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#End Region

#Region "Métodos Auxiliares de Criação de Tabelas"

	''' <summary>
	''' Creates a new SqlCommand on each call. The parameters are typed, sized and mapped to source
	''' columns, and their values are filled in by _incluir.
	''' </summary>
	Private Function _consultarComandoIncluir( ByRef conexao As System.Data.Common.DbConnection  ) As System.Data.Common.DbCommand
		Dim Sql As String = CarCobDALSQL._consultarSQLInsert()
		Dim Cmd As New SqlCommand(Sql, conexao)

	    Cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
	    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
	    Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
	    ' With a VarChar size of 30, longer names are cut to 30 characters when sent.
	    Cmd.Parameters.Add("@Nm_CarCob", SqlDbType.VarChar, 30, "Nm_CarCob")

		Return Cmd
	End Function

	''' <summary>
	''' Declares the same four parameters as the insert command, so _alterar can use the same value
	''' mapping.
	''' </summary>
	Private Function _consultarComandoAtualizar( ByRef conexao As System.Data.Common.DbConnection  ) As System.Data.Common.DbCommand
		Dim Sql As String = CarCobDALSQL._consultarSQLUpdate()
		Dim Cmd As New SqlCommand(Sql, conexao)

	    Cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
	    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
	    Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
	    Cmd.Parameters.Add("@Nm_CarCob", SqlDbType.VarChar, 30, "Nm_CarCob")

		Return Cmd
	End Function

	''' <summary>
	''' Only declares the key parameters. Their values are assigned by _excluir after this returns.
	''' </summary>
	Private Function _consultarComandoExcluir( ByRef conexao As System.Data.Common.DbConnection, ByRef CdCarCob As Int32 , ByRef CdPessoaUsuaria As Int32  ) As System.Data.Common.DbCommand
		Dim Sql As String = CarCobDALSQL._consultarSQLDelete()
		Dim Cmd As New SqlCommand(Sql, conexao)

	    Cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
	    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return Cmd
	End Function

	''' <summary>
	''' Prepares the single-row checksum update. The caller sets both key values.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF( ByRef conexao As System.Data.Common.DbConnection  ) As System.Data.Common.DbCommand
		Dim Sql As String = CarCobDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim Cmd As New SqlCommand(Sql, conexao)

	    Cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
	    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return Cmd
	End Function

	''' <summary>
	''' The table-wide checksum SQL needs no parameters, so the command is returned as built.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF( ByRef conexao As System.Data.Common.DbConnection  ) As System.Data.Common.DbCommand
		Dim Sql As String = CarCobDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim Cmd As New SqlCommand(Sql, conexao)

		Return Cmd
	End Function

#End Region

End Class
