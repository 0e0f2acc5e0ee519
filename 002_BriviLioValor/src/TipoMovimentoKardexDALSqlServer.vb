' Provides SQL Server data access for TipoMovimentoKardex records. Each method gets its SQL text
' from TipoMovimentoKardexDALSQL, builds a SqlCommand on the connection held by BancoDeDados,
' binds parameters and runs the command. That connection is cast to SqlConnection, so it must be a
' SQL Server connection and, for execution to succeed, already open. Insert and update share one
' three-parameter layout, made by the factory functions near the end and then filled from a
' TipoMovimentoKardexBO. A SqlException is wrapped in ExecuteSqlException, with the original kept
' as the inner exception.
Imports BriviLio.Valor.Comum

Public Class TipoMovimentoKardexDALSqlServer
	Implements ITipoMovimentoKardexDAL

	''' <summary>
	''' Consulta de TipoMovimentoKardex
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, _
 Optional ByVal CdTipoMovimentoKardex As Integer = Nothing _
  ) As System.Data.Common.DbDataReader Implements ITipoMovimentoKardexDAL._consultar

		' The same key goes to the SQL builder and to the parameter below, so the generated text
		' and the parameter list must agree.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._consultarSQLSelect( _
		CdTipoMovimentoKardex _
		)

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

		'Definindo os parametros
		If CdTipoMovimentoKardex <> 0 Then
			With Comando
				.Parameters.Add("@CdTipoMovimentoKardex", System.Data.SqlDbType.Int)
				.Parameters("@CdTipoMovimentoKardex").Value = CdTipoMovimentoKardex
			End With
		End If

		Try
			' The reader is returned open and keeps the connection busy until the caller closes
			' it.
			Return Comando.ExecuteReader()
		Catch ex As System.Data.SqlClient.SqlException
			' The message is built from the command and the SQL error; other exception types pass
			' through unchanged.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Carrega um objeto TipoMovimentoKardex
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, _
	ByRef CdTipoMovimentoKardex As Integer _
	) As System.Data.Common.DbDataReader Implements ITipoMovimentoKardexDAL._obter

		' Uses the same parameter rule as _consultar: a key of 0 gets no parameter.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._obterSQLSelect( _
		CdTipoMovimentoKardex _
		)

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

		'Definindo os parametros
		If CdTipoMovimentoKardex <> 0 Then
			With Comando
				.Parameters.Add("@CdTipoMovimentoKardex", System.Data.SqlDbType.Int)
				.Parameters("@CdTipoMovimentoKardex").Value = CdTipoMovimentoKardex
			End With
		End If

		Try
			' Returns an open reader that the caller must read and close.
			Return Comando.ExecuteReader()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Inclui um objeto TipoMovimentoKardex no banco de dados
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, _
	  ByRef TipoMovimentoKardexBO As TipoMovimentoKardexBO _
	   ) Implements ITipoMovimentoKardexDAL._incluir

		With BDados
			Dim Comando As System.Data.Common.DbCommand = _consultarComandoIncluir(.Conexao)
			' A key of 0 is stored as NULL, and a Nothing description as NULL. IsDBNull is true
			' only when IcSincronizado holds DBNull.Value; any other value is sent as it is.
			With TipoMovimentoKardexBO
				'Definindo os parametros
				If .CdTipoMovimentoKardex <> 0 Then Comando.Parameters("@Cd_TipoMovimentoKardex").Value = .CdTipoMovimentoKardex Else Comando.Parameters("@Cd_TipoMovimentoKardex").Value = DBNull.Value
				If .DsTipoMovimentoKardex IsNot Nothing Then Comando.Parameters("@Ds_TipoMovimentoKardex").Value = .DsTipoMovimentoKardex Else Comando.Parameters("@Ds_TipoMovimentoKardex").Value = DBNull.Value
				If IsDBNull(.IcSincronizado) = False Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value

			End With
			'Executando o comando
			Try
				' The count of affected rows is ignored, so an insert that touches nothing is not
				' reported.
				Comando.ExecuteNonQuery()
			Catch ex As System.Data.SqlClient.SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Altera um objeto TipoMovimentoKardex no banco de dados
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, _
	  ByRef TipoMovimentoKardexBO As TipoMovimentoKardexBO _
	   ) Implements ITipoMovimentoKardexDAL._alterar

		With BDados
			Dim Comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(.Conexao)
			' Fills parameters with the same rules as _incluir; the names must match those that
			' _consultarComandoAtualizar declares, because they are looked up by name.
			With TipoMovimentoKardexBO
				'Definindo os parametros
				If .CdTipoMovimentoKardex <> 0 Then Comando.Parameters("@Cd_TipoMovimentoKardex").Value = .CdTipoMovimentoKardex Else Comando.Parameters("@Cd_TipoMovimentoKardex").Value = DBNull.Value
				If .DsTipoMovimentoKardex IsNot Nothing Then Comando.Parameters("@Ds_TipoMovimentoKardex").Value = .DsTipoMovimentoKardex Else Comando.Parameters("@Ds_TipoMovimentoKardex").Value = DBNull.Value
				If IsDBNull(.IcSincronizado) = False Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value

			End With
			'Executando o comando
			Try
				' Zero affected rows, for example an unknown key, raises no error here.
				Comando.ExecuteNonQuery()
			Catch ex As System.Data.SqlClient.SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Exclui um objeto TipoMovimentoKardex no banco de dados
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, _
		ByRef CdTipoMovimentoKardex As Integer _
		 ) Implements ITipoMovimentoKardexDAL._excluir
		With BDados
			' The factory only declares the parameter; its value is assigned on the next step.
			' Unlike insert and update, a key of 0 is sent as 0, not NULL.
			Dim Comando As System.Data.Common.DbCommand = _consultarComandoExcluir( _
			 .Conexao, CdTipoMovimentoKardex _
			  )
			'Definindo os parametros
			Comando.Parameters("@Cd_TipoMovimentoKardex").Value = CdTipoMovimentoKardex

			'Executando o comando
			Try
				' Deleting a missing key affects no rows and is not reported.
				Comando.ExecuteNonQuery()
			Catch ex As System.Data.SqlClient.SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Verifica se o objeto de TipoMovimentoKardex existe
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, _
   ByRef CdTipoMovimentoKardex As Integer _
	) As Boolean Implements ITipoMovimentoKardexDAL._existe

		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._existeSQLSelect( _
		CdTipoMovimentoKardex _
		)

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
		'Definindo os parametros
		If CdTipoMovimentoKardex <> 0 Then
			With Comando
				.Parameters.Add("@CdTipoMovimentoKardex", System.Data.SqlDbType.Int)
				.Parameters("@CdTipoMovimentoKardex").Value = CdTipoMovimentoKardex
			End With
		End If
		' The scalar is the first column of the first row. It is Nothing when the query returns no
		' rows.
		Dim _carregado As String
		Try
			_carregado = CType(Comando.ExecuteScalar(), String)
			' In VB a Nothing string compares equal to String.Empty, so no row gives False. A row
			' whose first column converts to, say, "1" gives True.
			If _carregado <> String.Empty Then
				Return True
			End If
			Return False
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Obtem o identificador para inserir o próximo TipoMovimentoKardex
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoMovimentoKardexDAL._consultarIdentificador

		' Takes no parameters; whatever scalar the query returns is cast to Integer.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._consultarSQLSelectIdentificador()

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

		Try
			' A NULL or non-numeric scalar makes the cast throw, and that is not a SqlException,
			' so it passes through unwrapped.
			Return CType(Comando.ExecuteScalar(), Integer)
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Obtem o valor a ser utilizado para checksum 
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
	 ByRef CdTipoMovimentoKardex As Integer _
		 ) As Integer Implements ITipoMovimentoKardexDAL._obterNoCheckSum
		' Same parameter rule as the other reads: a key of 0 adds no parameter.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._obterNoCheckSumSQLSelect( _
		CdTipoMovimentoKardex _
		)

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

		'Definindo os parametros
		If CdTipoMovimentoKardex <> 0 Then
			With Comando
				.Parameters.Add("@CdTipoMovimentoKardex", System.Data.SqlDbType.Int)
				.Parameters("@CdTipoMovimentoKardex").Value = CdTipoMovimentoKardex
			End With
		End If

		Try
			' The query runs once for the NULL check and again for the value. A NULL result
			' becomes 0, and a result of 57 is read a second time and returned as 57.
			If IsDBNull(Comando.ExecuteScalar()) Then ' acertar para valores nulos
				Return 0
			End If
			Return CType(Comando.ExecuteScalar(), Integer)
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Define o comando de inserção de objetos TipoMovimentoKardex
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		' Declares the parameters with type, size and source column but no values; _incluir sets
		' each value after this returns.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._consultarSQLInsert()

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))

		With Comando
			' The sizes on Int and Bit do not limit those fixed-size types. The VarChar size of 40
			' cuts longer descriptions to 40 characters when sent.
			.Parameters.Add("@Cd_TipoMovimentoKardex", System.Data.SqlDbType.Int, 10, "Cd_TipoMovimentoKardex")
			.Parameters.Add("@Ds_TipoMovimentoKardex", System.Data.SqlDbType.VarChar, 40, "Ds_TipoMovimentoKardex")
			.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
		End With

		Return Comando
	End Function

	''' <summary>
	''' Define o comando de atualização de objetos TipoMovimentoKardex
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		' Declares the same three parameters as the insert command, and _alterar relies on these
		' exact names.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._consultarSQLUpdate()

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))

		With Comando
			' The key parameter is declared like the other columns; how it is used depends on the
			' text from _consultarSQLUpdate.
			.Parameters.Add("@Cd_TipoMovimentoKardex", System.Data.SqlDbType.Int, 10, "Cd_TipoMovimentoKardex")
			.Parameters.Add("@Ds_TipoMovimentoKardex", System.Data.SqlDbType.VarChar, 40, "Ds_TipoMovimentoKardex")
			.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
		End With

		Return Comando
	End Function


	''' <summary>
	''' Define o comando de exclusão do objeto TipoMovimentoKardex
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, _
ByRef CdTipoMovimentoKardex As Integer _
) As System.Data.Common.DbCommand


		' Only the key parameter is declared, and _excluir assigns its value.
		Dim comandoSQL As String = TipoMovimentoKardexDALSQL._consultarSQLDelete()

		Dim Comando As New System.Data.SqlClient.SqlCommand(comandoSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
		With Comando
			.Parameters.Add("@Cd_TipoMovimentoKardex", System.Data.SqlDbType.Int, 10, "Cd_TipoMovimentoKardex")
		End With

		Return Comando
	End Function


End Class
