' Runs three SQL commands for a user company, each taking its text from EmpresaUsuariaDALSQL and
' executing it on the connection held by BDados. Two run updates and return True; the third reads
' one integer. Each SqlException is rewrapped as ExecuteSqlException, with the SQL merged with its
' parameter values and the original kept as inner exception.
Imports System.Data.SqlClient


Partial Public Class EmpresaUsuariaDALSqlServer
	Implements IEmpresaUsuariaDAL

	#Region "Métodos que implementam a interface IEmpresaUsuariaDAL"

	Private Function _bloqueiaAutomaticamenteCreditoClienteEmAtraso(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Boolean Implements IEmpresaUsuariaDAL._bloqueiaAutomaticamenteCreditoClienteEmAtraso
		Dim Sql As String = EmpresaUsuariaDALSQL._bloqueiaAutomaticamenteCreditoClienteEmAtrasoSQL()
		Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

		With Cmd
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With

		Try
			' CommandTimeout counts seconds, so this command may run for up to 60000 seconds.
			Cmd.CommandTimeout = 60000
			Cmd.ExecuteNonQuery()
			' Any failure throws instead of returning, so the method never returns False.
			Return True
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Function _calcularVendaMediaDeProdutosUltimos30Dias(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Boolean Implements IEmpresaUsuariaDAL._calcularVendaMediaDeProdutosUltimos30Dias
		Dim Sql As String = EmpresaUsuariaDALSQL._calcularVendaMediaDeProdutosUltimos30DiasSQL()
		Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

		' With a zero code the parameter is not added, so the SQL gets no @CdPessoaUsuaria value.
		If CdPessoaUsuaria <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		With Cmd
			' The window is 31 whole days ending yesterday: on day D it runs from D-31 at 00:00:00
			' to D-1 at 23:59:59, leaving today out.
			Dim DtInicial As Date = Now.AddDays(-31)
			.Parameters.Add("@DtInicial", SqlDbType.DateTime)
			.Parameters("@DtInicial").Value = New Date(DtInicial.Year, DtInicial.Month, DtInicial.Day, 0, 0, 0)
		End With

		With Cmd
			Dim DtFinal As Date = Now.AddDays(-1)
			.Parameters.Add("@DtFinal", SqlDbType.DateTime)
			.Parameters("@DtFinal").Value = New Date(DtFinal.Year, DtFinal.Month, DtFinal.Day, 23, 59, 59)
		End With

		Try
			Cmd.CommandTimeout = 60000
			Cmd.ExecuteNonQuery()
			Return True
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Function _obterNumeroDoBancoDeDados(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Integer Implements IEmpresaUsuariaDAL._obterNumeroDoBancoDeDados
		Dim Sql As String = EmpresaUsuariaDALSQL._obterNumeroDoBancoDeDadosSQL()
		Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			' No result row makes ExecuteScalar return Nothing, which CInt turns into 0; a DBNull
			' value fails the conversion and is rethrown below.
			Return CInt(Cmd.ExecuteScalar)
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	#End Region

End Class
