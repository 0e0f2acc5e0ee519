Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server implementation of IBandeiraEDIDAL. The SQL text comes from BandeiraEDIDALSQL, and
''' every SqlException is rethrown as ExecuteSqlException with the command and its parameters merged
''' into the message.
''' </summary>
Public Class BandeiraEDIDALSqlServer
	Implements IBandeiraEDIDAL
	
	''' <summary>
	''' Consulta dados na tabela BandeiraEDIDAL
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, _
		Optional ByVal IdBandeira as Integer = 0, _
		Optional ByVal NmBandeira as String = "") As DbDataReader _
		 Implements IBandeiraEDIDAL._consultar
		
		' declarações
		Dim comando As SqlCommand
		Dim SQL As String
		Dim datareader As SqlDataReader
		
		' obtém o comando SQL select
		SQL = BandeiraEDIDALSQL._consultarSQLSelect(IdBandeira, _
										NmBandeira)
		comando = New SqlCommand(SQL, BDados.Conexao)
		
		' cria os parametros
		If IdBandeira<>0 Then
			With comando
					.Parameters.Add("@IdBandeira", SqlDbType.Int)
					.Parameters("@IdBandeira").Value = IdBandeira
			End With
		End If

		' NmBandeira must not be Nothing, or Trim throws before the command runs. A name of only
		' spaces counts as absent, but a name that is kept is sent untrimmed.
		If NmBandeira.Trim <> "" Then
			With comando
					.Parameters.Add("@NmBandeira", SqlDbType.VarChar)
					.Parameters("@NmBandeira").Value = NmBandeira
			End With
		End If

		Try
			' executa
			datareader = comando.ExecuteReader
			' The reader is returned open and the caller must close it. While it stays open it
			' holds BDados.Conexao, so the same connection cannot open another reader.
			Return datareader
			
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Function

	''' <summary>
	''' Obtém dados da tabela BandeiraEDIDAL
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados) As Global.System.Data.Common.DbDataReader _
		 Implements IBandeiraEDIDAL._obter
		
		' declarações
		Dim comando As SqlCommand
		Dim SQL As String
		Dim datareader As SqlDataReader
		
		' obtém o comando SQL select
		SQL = BandeiraEDIDALSQL._obterSQLSelect()
		comando = New SQLCommand(SQL, BDados.Conexao)
		
		Try
			' executa
			datareader = comando.ExecuteReader
			Return datareader
			
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Function

	''' <summary>
	''' Inclui dados na tabela BandeiraEDIDAL
	''' </summary>
	private Sub _incluir(ByRef BDados As BancoDeDados, _
		ByRef BandeiraEDIBO As BandeiraEDIBO) _
			 Implements IBandeiraEDIDAL._incluir

		' declarações
		Dim comando As DbCommand

 		' obtém o comando
 		comando = _consultarComandoIncluir(BDados.Conexao)
 		with BandeiraEDIBO
  		' valores dos parametros
  		if not ISDBNull(.IdBandeira) then
   			comando.Parameters("@IdBandeira").Value = .IdBandeira
  		else
   			comando.Parameters("@IdBandeira").Value = convert.dbnull
  		end if
  		' A Nothing name is stored as an empty string, never as NULL.
  		if .NmBandeira isnot nothing then
   			comando.Parameters("@NmBandeira").Value = .NmBandeira
  		else
   			comando.Parameters("@NmBandeira").Value = String.Empty
  		end if
 		end with

		Try
			' executa
			comando.ExecuteNonQuery
			
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Sub
	
	''' <summary>
	''' Altera dados na tabela BandeiraEDIDAL
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, _
		ByRef BandeiraEDIBO As BandeiraEDIBO) _
			 Implements IBandeiraEDIDAL._alterar

		' declarações
		Dim comando As DbCommand
		
 		' obtém o comando
 		comando = _consultarComandoAtualizar(BDados.Conexao)
 		with BandeiraEDIBO 
  		' valores dos parametros
  		if not ISDBNull(.IdBandeira) then
   			comando.Parameters("@IdBandeira").Value = .IdBandeira
  		else
   			comando.Parameters("@IdBandeira").Value = convert.dbnull
  		end if
  		' This follows the same rule as _incluir: a Nothing name is sent as an empty string.
  		if .NmBandeira isnot nothing then
   			comando.Parameters("@NmBandeira").Value = .NmBandeira
  		else
   			comando.Parameters("@NmBandeira").Value = String.Empty
  		end if
 		end with

		Try
			' executa
			comando.ExecuteNonQuery
			
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Sub

	''' <summary>
	''' Exclui dados na tabela BandeiraEDIDAL
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados) _
			 Implements IBandeiraEDIDAL._excluir

		' declarações
		Dim comando As DbCommand
		
 		' obtém o comando
 		comando = _consultarComandoExcluir(BDados.Conexao)
 

		Try
			' executa
			comando.ExecuteNonQuery
			
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Sub

	''' <summary>
	''' Verifica se o objeto existe
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados) As Boolean _
		 Implements IBandeiraEDIDAL._existe
		
		' declarações
		Dim comando As SQLCommand
		Dim SQL As String
		
		' obtém o comando SQL select
		SQL = BandeiraEDIDALSQL._existeSQLSelect()
		comando = New SQLCommand(SQL, BDados.Conexao)
		
		Try
			' executa
			dim NomeTabela as String
			NomeTabela = CType(comando.ExecuteScalar, String)
			' When no row comes back, ExecuteScalar gives Nothing. VB compares Nothing as equal to
			' String.Empty, so the result is False.
			If NomeTabela <> String.Empty Then
				Return True
			Else
				Return False
			End If
			
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Function
	
	''' <summary>
	''' Consulta o último identificador existente na tabela
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
		 Implements IBandeiraEDIDAL._consultarIdentificador
		
		' declarações
		Dim comando As SQLCommand
		Dim SQL As String
		
		' obtém o comando SQL select
		SQL = BandeiraEDIDALSQL._consultarSQLSelectIdentificador()
		comando = New SQLCommand(SQL, BDados.Conexao)
		
		' No row gives 0. A DBNull result fails the Integer cast with InvalidCastException, which
		' the generic Catch rethrows.
		Try
			' executa
			Return CType(comando.ExecuteScalar, Integer)
				
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Function

	''' <summary>
	''' Obtém um número para checksum
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Int32 _
		 Implements IBandeiraEDIDAL._obterNoCheckSum
		
		' declarações
		Dim comando As SQLCommand
		Dim SQL As String
		
		' obtém o comando SQL select
		SQL = BandeiraEDIDALSQL._obterNoCheckSumSQLSelect()
		comando = New SQLCommand(SQL, BDados.Conexao)
		
		Try
			' executa
			If ISDBNull(comando.ExecuteScalar) Then
				' A DBNull result gives 0.
				Return 0
			Else
				' The query runs a second time here, so the value returned comes from this run,
				' not from the one tested above.
				Return CType(comando.ExecuteScalar, Int32)
			End If
					
		Catch exc As SqlException
			Throw New ExecuteSqlException( _
				ParaString.MergeSqlEParametro(comando, exc), _
					exc)
			
		Catch ex as Exception
			Throw ex

		End Try
		
	End Function
	
	''' <summary>
	''' Define os parâmetros do objeto DbCommand para a instrução INSERT
	''' </summary>
	private function _consultarComandoIncluir(byRef conexao as DbConnection) _
    	as DbCommand
    
		' declarações
		Dim SQL As String
		Dim comando As SqlCommand ' para conexão com SQL Server

		' obtém o comando SQL insert
		SQL = BandeiraEDIDALSQL._consultarSQLInsert()
		' conexao must be a SqlConnection, because it is converted to one when the command is
		' built.
		comando = New SqlCommand(SQL, conexao)

  		' parametros
  		comando.Parameters.Add("@IdBandeira",sqlDbType.Int,10,"IdBandeira")
  		' A name longer than 20 characters is truncated to the parameter size when sent. The last
  		' argument names a DataRow source column, which only a data adapter reads; _incluir and
  		' _alterar set the values directly.
  		comando.Parameters.Add("@NmBandeira",sqlDbType.VarChar,20,"NmBandeira")
		Return comando
	End function
	
	''' <summary>
	''' Define os parâmetros do objeto DbCommand para a instrução UPDATE
	''' </summary>
	private function _consultarComandoAtualizar(byRef conexao as DbConnection) _
    	as DbCommand
    
		' declarações
		Dim SQL As String
		Dim comando As SqlCommand ' para conexão com SQL Server

		' obtém o comando SQL update
		SQL = BandeiraEDIDALSQL._consultarSQLUpdate()
		comando = New SqlCommand(SQL, conexao)

  		' parametros
  		comando.Parameters.Add("@IdBandeira",sqlDbType.Int,10,"IdBandeira")
  		comando.Parameters.Add("@NmBandeira",sqlDbType.VarChar,20,"NmBandeira")
		Return comando
	End function
	
	''' <summary>
	''' Define os parâmetros do objeto DbCommand para a instrução DELETE
	''' </summary>
	private function _consultarComandoExcluir(byRef conexao as DbConnection) _
    	as DbCommand
    
		' declarações
		Dim SQL As String
		Dim comando As SqlCommand ' para conexão com SQL Server

		' obtém o comando SQL delete
		SQL = BandeiraEDIDALSQL._consultarSQLDelete()
		comando = New SqlCommand(SQL, conexao)

		Return comando
	End function
	
End Class
