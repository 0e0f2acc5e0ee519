' Implements ITipoCaixaDAL on SQL Server for box-type records. Each method takes SQL text from
' TipoCaixaDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados, binds the code
' or record fields as parameters, and runs it as a reader, a scalar or a non-query. Write commands
' get their parameters declared by the private builders at the end of the class, and values are
' filled in afterwards. Opening and closing the connection is left to the caller. A SqlException
' is rethrown as ExecuteSqlException, whose message merges the command text and parameters.
Imports BriviLio.Valor.Impl.Persistencia
Imports BriviLio.Valor.Impl.Persistencia.DALSQL

Public Class TipoCaixaDALSqlServer
    Implements ITipoCaixaDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCaixa As Byte = nothing) As Common.DbDataReader Implements ITipoCaixaDAL._consultar

        Dim sql As String = TipoCaixaDALSQL._consultarSQLSelect(CdTipoCaixa)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Comparing to Nothing tests for 0, so code 0 is never bound here.
        If CdTipoCaixa <> nothing Then
            With cmd
                .Parameters.Add("@CdTipoCaixa", SqlDbType.int)
                .Parameters("@CdTipoCaixa").Value = CdTipoCaixa
            End With
        End If
        
		Try

			Return cmd.ExecuteReader

		Catch ex As SqlClient.SqlException

			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)

		Catch ex As Exception

			Throw ex

		End Try
	End Function

	''' <summary>
	''' Unlike _consultar, the code is required, but a code of 0 still skips the parameter, as
	''' below.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa as Byte) As Common.DbDataReader Implements ITipoCaixaDAL._obter

        Dim sql As String = TipoCaixaDALSQL._obterSQLSelect(CdTipoCaixa)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdTipoCaixa <> nothing Then
            With cmd
                .Parameters.Add("@CdTipoCaixa", SqlDbType.int)
                .Parameters("@CdTipoCaixa").Value = CdTipoCaixa
            End With
        End If
        
		Try

			Return cmd.ExecuteReader

		Catch ex As SqlClient.SqlException

			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)

		Catch ex As Exception

			Throw ex

		End Try
	End Function

	''' <summary>
	''' The command comes from _consultarComandoIncluir with all three parameters already declared,
	''' so this only assigns their values. A value that counts as empty is sent as SQL NULL.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO as TipoCaixaBO) Implements ITipoCaixaDAL._incluir
		Dim comand As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With TipoCaixaBO
			' A code of 0 is stored as NULL, not as 0.
			If .CdTipoCaixa <> nothing Then
                comand.Parameters("@Cd_TipoCaixa").Value = .CdTipoCaixa
            Else
                comand.Parameters("@Cd_TipoCaixa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The parameter was declared VarChar with size 21, so SqlClient sends a longer name
            ' cut to 21 characters.
            If Not .NmTipoCaixa Is Nothing Then
                comand.Parameters("@Nm_TipoCaixa").Value = .NmTipoCaixa
            Else
                comand.Parameters("@Nm_TipoCaixa").Value = Convert.DBNull
            End If
        End With

        Try

			comand.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException

			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(comand, ex),
				ex)

		Catch ex As Exception

			Throw ex

		End Try
	End Sub

	''' <summary>
	''' Binds the same three parameters as _incluir, using the same rules for empty values.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO as TipoCaixaBO) Implements ITipoCaixaDAL._alterar
		Dim comand As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With TipoCaixaBO
			If .CdTipoCaixa <> nothing Then
                comand.Parameters("@Cd_TipoCaixa").Value = .CdTipoCaixa
            Else
                comand.Parameters("@Cd_TipoCaixa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmTipoCaixa Is Nothing Then
                comand.Parameters("@Nm_TipoCaixa").Value = .NmTipoCaixa
            Else
                comand.Parameters("@Nm_TipoCaixa").Value = Convert.DBNull
            End If
        End With

        Try

			comand.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException

			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(comand, ex),
				ex)

		Catch ex As Exception

			Throw ex

		End Try
	End Sub

	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa As Byte) Implements ITipoCaixaDAL._excluir
		Dim comand As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoCaixa)
		' The value is assigned directly, so code 0 is sent as 0 here, not as NULL as in _alterar.
		comand.Parameters("@Cd_TipoCaixa").Value = CdTipoCaixa
		Try

			comand.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException

			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(comand, ex),
				ex)

		Catch ex As Exception

			Throw ex

		End Try
	End Sub

	''' <summary>
	''' Returns True when the first column of the first row converts to a non-empty string.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, byRef CdTipoCaixa as Byte) As Boolean implements ITipoCaixaDAL._existe
        Dim sql As String = TipoCaixaDALSQL._existeSQLSelect(CdTipoCaixa)
        
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdTipoCaixa <> nothing Then
            With cmd
                .Parameters.Add("@CdTipoCaixa", SqlDbType.int)
                .Parameters("@CdTipoCaixa").Value = CdTipoCaixa
            End With
        End If

        Dim qtd As String

        Try
            ' With no rows, ExecuteScalar gives Nothing, and VB compares a Nothing string equal to
            ' String.Empty, so the result is False.
            qtd = cmd.ExecuteScalar
            If qtd <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted implicitly to Integer, so a query returning no row (Nothing) yields
    ''' 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer implements ITipoCaixaDAL._consultarIdentificador
        Dim sql As String = TipoCaixaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa As Byte) As Integer implements ITipoCaixaDAL._obterNoCheckSum
        Dim sql As String = TipoCaixaDALSQL._obterNoCheckSumSQLSelect(CdTipoCaixa)

		Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdTipoCaixa <> nothing Then
			With cmd
				.Parameters.Add("@CdTipoCaixa", SqlDbType.int)
				.Parameters("@CdTipoCaixa").Value = CdTipoCaixa
			End With
		End If

		Try
			' The query runs twice, once to test for NULL and once more to read the value. A NULL
			' result returns 0.
			if IsDBNull(cmd.ExecuteScalar) Then
				Return 0
			End If
			' No row gives Nothing here, which converts to 0 as well.
			Return cmd.ExecuteScalar
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)
		Catch ex As Exception
			Throw ex
        End Try
    End Function
    
	''' <summary>
	''' Only the record code is bound. A code of 0 goes as NULL.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO As TipoCaixaBO) Implements ITipoCaixaDAL._atualizarCheckSumDeRegistroPAF
        Dim comand As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With TipoCaixaBO
			If .CdTipoCaixa <> nothing Then
                comand.Parameters("@Cd_TipoCaixa").Value = .CdTipoCaixa
            Else
                comand.Parameters("@Cd_TipoCaixa").Value = Convert.DBNull
            End If
        End With

		Try

			comand.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
					Comum.Conversor.ParaString.MergeSqlEParametro(comand, ex),
					ex)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Takes no parameters and runs the table-level checksum update once over the connection.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoCaixaDAL._atualizarCheckSumDeTabelaPAF
        Dim comand As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		
		Try

			comand.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
					Comum.Conversor.ParaString.MergeSqlEParametro(comand, ex),
					ex)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean implements ITipoCaixaDAL._validarCheckSumDeTabelaPAF
        
		Dim sql As String = TipoCaixaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

		Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

		Dim RTN As Boolean = False

		Try
			' True only when the scalar equals 0. Under late-bound comparison a missing row
			' (Nothing) also counts as 0. For example, a result of 3 leaves RTN False.
			If cmd.ExecuteScalar = 0 Then
				RTN = True
			End If

			Return RTN
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO as TipoCaixaBO ) As Boolean implements ITipoCaixaDAL._validarCheckSumDeRegistroPAF
        
		Dim sql As String = TipoCaixaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

		Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
		' Declared before any value is set, so the NULL-or-code choice below only fills it in.
		cmd.Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")

        ' RTN starts as False, so any non-zero scalar returns False.
        Dim RTN As Boolean 
		With TipoCaixaBO
			If .CdTipoCaixa <> nothing Then
				cmd.Parameters("@Cd_TipoCaixa").Value = .CdTipoCaixa
			Else
				cmd.Parameters("@Cd_TipoCaixa").Value = Convert.DBNull
			End If
		End With

		Try
			If cmd.ExecuteScalar = 0 Then
				RTN = True
			End If

			Return RTN
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(
				Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex),
				ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = TipoCaixaDALSQL._consultarSQLInsert()

		Dim cmd As New SqlClient.SqlCommand(sql, conexao)

		cmd.Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@Nm_TipoCaixa", SqlDbType.VarChar, 21, "Nm_TipoCaixa")

		Return cmd
    End Function

	''' <summary>
	''' Declares the same parameter set as the insert builder, so _alterar and _incluir can fill
	''' them the same way.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = TipoCaixaDALSQL._consultarSQLUpdate()

		Dim cmd As New SqlClient.SqlCommand(sql, conexao)
		
		cmd.Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@Nm_TipoCaixa", SqlDbType.VarChar, 21, "Nm_TipoCaixa")

		Return cmd
    End Function
	
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdTipoCaixa As Byte) As Common.DbCommand

        Dim sql As String = TipoCaixaDALSQL._consultarSQLDelete()

		Dim cmd As New SqlClient.SqlCommand(sql, conexao)

		cmd.Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")

		Return cmd

    End Function

	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = TipoCaixaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

		Dim cmd As New SqlClient.SqlCommand(sql, conexao)

		cmd.Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")
		return cmd

    End Function
	
	''' <summary>
	''' No parameters are declared, since the table-level update text is run as is.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = TipoCaixaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

		Dim cmd As New SqlClient.SqlCommand(sql, conexao)
		
		return cmd

    End Function
End Class
