' Builds and runs SQL Server queries for LmcEmAndamento records, taking the SQL text from
' LmcEmAndamentoDALSQL, binding the filters as typed parameters and returning an open data reader.
' Both methods share the same parameter rules and error wrapping, and differ only in which SQL
' builder they call.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

Partial Public Class LmcEmAndamentoDALSqlServer
	Implements ILmcEmAndamentoDAL

	''' <summary>
	''' Omitted filters default to 0 for the integers and DateTime.MinValue for DtLmc, and each
	''' default counts as no filter, so a real code of 0 cannot be filtered on.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional CdProduto As Integer = Nothing, Optional DtLmc As System.DateTime = Nothing) As Common.DbDataReader Implements ILmcEmAndamentoDAL._consultar
		' Intancia objeto de consulta SQL
		Dim SQL As String = LmcEmAndamentoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)
		Dim Consulta As New SqlCommand(SQL, BDados.Conexao)

		' Adiciona parametros
		If (CdPessoaUsuaria <> Nothing) Then
			With Consulta
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If (CdProduto <> Nothing) Then
			With Consulta
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If

		If (DtLmc <> Nothing) Then
			With Consulta
				.Parameters.Add("@DtLmc", SqlDbType.DateTime)
				.Parameters("@DtLmc").Value = DtLmc
			End With
		End If

		' Executa consulta
		Try
			' ExecuteReader needs BDados.Conexao to be open already, and the caller must close the
			' returned reader.
			Return Consulta.ExecuteReader
		Catch Excecao As SqlException
			' SQL errors are rethrown as ExecuteSqlException, with the original kept as the inner
			' exception and a message built from the command.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, Excecao), Excecao)
		Catch Excecao As Exception
			Throw Excecao
		End Try
	End Function


	''' <summary>
	''' Uses the same parameter rules as _consultar, so a value of 0 or DateTime.MinValue still
	''' leaves its parameter unbound even though every argument is required here.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As System.DateTime) As Common.DbDataReader Implements ILmcEmAndamentoDAL._obter
		' Intancia objeto de consulta SQL
		Dim SQL As String = LmcEmAndamentoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)
		Dim Consulta As New SqlCommand(SQL, BDados.Conexao)

		' Adiciona parametros
		If (CdPessoaUsuaria <> Nothing) Then
			With Consulta
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If (CdProduto <> Nothing) Then
			With Consulta
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If

		If (DtLmc <> Nothing) Then
			With Consulta
				.Parameters.Add("@DtLmc", SqlDbType.DateTime)
				.Parameters("@DtLmc").Value = DtLmc
			End With
		End If

		' Executa consulta
		Try
			Return Consulta.ExecuteReader
		Catch Excecao As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, Excecao), Excecao)
		Catch Excecao As Exception
			Throw Excecao
		End Try
	End Function


End Class
