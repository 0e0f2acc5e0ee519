Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every method runs on BDados.Conexao, which must already be open. None of the commands sets
''' Transaction, so they cannot run while a local SqlTransaction is pending on that connection.
''' </summary>
Public Class ModoAutorizacaoRecebimentoDALSqlServer

	Implements IModoAutorizacaoRecebimentoDAL

#Region "Métodos Públicos"

	''' <summary>
	'''     Método responsável por consultar registros.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="CdModoAutorizacaoRecebimento">Identificador da tabela.</param>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdModoAutorizacaoRecebimento As Integer = 0) As Common.DbDataReader Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._consultar
		'Chama o método da classe de SQL que retorna o comando de consulta
		'de acordo com os parâmetros passados.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._consultarSQLSelect(CdModoAutorizacaoRecebimento)

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, BDados.Conexao)

		'Verifica se foi passado algum código por parâmetro.
		If CdModoAutorizacaoRecebimento <> 0 Then
			' The parameter is added only for a nonzero code, so the SQL text built from the same
			' value must reference @CdModoAutorizacaoRecebimento only in that case. Otherwise SQL
			' Server reports an undeclared parameter.
			With CMD

				'Adiciona ao objeto CMD um parâmetro para o código e o define
				'como do tipo inteiro.
				.Parameters.Add("@CdModoAutorizacaoRecebimento", SqlDbType.Int)


				'seta o valor recebido em CdModoAutorizacaoRecebimento no 
				'.Parameters ("@CdModoAutorizacaoRecebimento")
				.Parameters("@CdModoAutorizacaoRecebimento").Value = CdModoAutorizacaoRecebimento

			End With
		End If

		' The reader stays open after return and the caller must close it. Until then the
		' connection cannot run another command unless MARS is enabled.
		Try

			'Retorna o DataReader com os resultados obtidos da consulta.
			Return CMD.ExecuteReader()

		Catch ex As SqlException
			'Em casos de erros na execução dos comandos SQL é lançado uma exceção.
			'Isso deve acontecer para que a camada de negócio possa tratar qual
			'ação tomar em caso de erros.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			' Non-SQL failures, such as a closed connection, reach the caller unwrapped.
			Throw ex
		End Try

	End Function

	''' <summary>
	'''     Método responsável por obter uma linha da tabela.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="CdModoAutorizacaoRecebimento">Identificador da tabela.</param>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Integer) As Common.DbDataReader Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._obter
		'Chama o método da classe de SQL que retorna o comando de consulta
		'de acordo com os parâmetros passados.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._obterSQLSelect(CdModoAutorizacaoRecebimento)

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, BDados.Conexao)

		'Adiciona o parametro da tabela quando o código é informado.
		If CdModoAutorizacaoRecebimento <> 0 Then
			'Parametro PK

			With CMD
				'Adiciona ao objeto CMD um parâmetro para o código e o define
				'como do tipo inteiro.
				.Parameters.Add("@CdModoAutorizacaoRecebimento", SqlDbType.Int)


				'seta o valor recebido em CdModoAutorizacaoRecebimento no 
				'.Parameters ("@CdModoAutorizacaoRecebimento")
				.Parameters("@CdModoAutorizacaoRecebimento").Value = CdModoAutorizacaoRecebimento

			End With
		End If

		Try

			'Retorna o DataReader com os resultados obtidos da consulta.
			Return CMD.ExecuteReader()

		Catch ex As SqlException
			'Em casos de erros na execução dos comandos SQL é lançado uma exceção.
			'Isso deve acontecer para que a camada de negócio possa tratar qual
			'ação tomar em caso de erros.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	'''     Método responsável por incluir uma linha na tabela.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="ModoAutorizacaoRecebimentoBO">Objeto de transporte.</param>
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO) Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._incluir

		' Parameters are looked up by name, so each name here must match one added in
		' _consultarComandoIncluir. A missing name throws IndexOutOfRangeException. These names
		' use an underscore, unlike the @CdModoAutorizacaoRecebimento used by the queries.
		Dim CMD As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

		With ModoAutorizacaoRecebimentoBO

			' A code of 0 is sent as NULL, not as 0.
			If .CdModoAutorizacaoRecebimento <> 0 Then
				CMD.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = .CdModoAutorizacaoRecebimento
			Else : CMD.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = Convert.DBNull
			End If

			' Only Nothing becomes NULL, so an empty string is stored as an empty string.
			If .DsCaminhoRequisicao IsNot Nothing Then
				CMD.Parameters("@Ds_CaminhoRequisicao").Value = .DsCaminhoRequisicao
			Else : CMD.Parameters("@Ds_CaminhoRequisicao").Value = Convert.DBNull
			End If

			If .DsCaminhoResposta IsNot Nothing Then
				CMD.Parameters("@Ds_CaminhoResposta").Value = .DsCaminhoResposta
			Else : CMD.Parameters("@Ds_CaminhoResposta").Value = Convert.DBNull
			End If

			If .DsModoAutorizacaoRecebimento IsNot Nothing Then
				CMD.Parameters("@Ds_ModoAutorizacaoRecebimento").Value = .DsModoAutorizacaoRecebimento
			Else : CMD.Parameters("@Ds_ModoAutorizacaoRecebimento").Value = Convert.DBNull
			End If

			' The flag is tested with IsDBNull rather than IsNot Nothing, so only a DBNull value
			' is sent as NULL.
			If Not IsDBNull(.IcSincronizado) Then
				CMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else : CMD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

		End With

		Try
			'Executa o comando
			CMD.ExecuteNonQuery()
		Catch ex As SqlException
			' Only SqlException is wrapped with the statement and its parameters. Every other
			' exception goes up as it came.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	'''     Método responsável por alterar uma linha da tabela.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="ModoAutorizacaoRecebimentoBO">Objeto de transporte.</param>
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO) Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._alterar

		' Update uses the same parameter set and the same null rules as insert, including NULL for
		' a code of 0.
		Dim CMD As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

		With ModoAutorizacaoRecebimentoBO

			If .CdModoAutorizacaoRecebimento <> 0 Then
				CMD.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = .CdModoAutorizacaoRecebimento
			Else : CMD.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = Convert.DBNull
			End If

			If .DsCaminhoRequisicao IsNot Nothing Then
				CMD.Parameters("@Ds_CaminhoRequisicao").Value = .DsCaminhoRequisicao
			Else : CMD.Parameters("@Ds_CaminhoRequisicao").Value = Convert.DBNull
			End If

			If .DsCaminhoResposta IsNot Nothing Then
				CMD.Parameters("@Ds_CaminhoResposta").Value = .DsCaminhoResposta
			Else : CMD.Parameters("@Ds_CaminhoResposta").Value = Convert.DBNull
			End If

			If .DsModoAutorizacaoRecebimento IsNot Nothing Then
				CMD.Parameters("@Ds_ModoAutorizacaoRecebimento").Value = .DsModoAutorizacaoRecebimento
			Else : CMD.Parameters("@Ds_ModoAutorizacaoRecebimento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				CMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else : CMD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

		End With

		' The affected row count is ignored, so an update matching no row completes without error.
		Try
			'Executa o comando
			CMD.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	'''     Método responsável por excluir uma linha na tabela.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="CdModoAutorizacaoRecebimento">Identificador da tabela.</param>
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Integer) Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._excluir
		' The command only declares the parameter, and its value is set on the next line.
		Dim CMD As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdModoAutorizacaoRecebimento)

		'Adicionando o valor da variável ao parâmetro.
		CMD.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = CdModoAutorizacaoRecebimento

		' The affected row count is ignored, so deleting a code that does not exist completes
		' without error.
		Try
			'Executa a query
			CMD.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	'''     Método responsável por verificar se existe um registro.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="CdModoAutorizacaoRecebimento">Identificador da tabela.</param>
	Function _existe(ByRef BDados As BancoDeDados,
					 ByRef CdModoAutorizacaoRecebimento As Integer) As Boolean Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._existe
		'Chama o método da classe de SQL que retorna o comando de consulta
		'de acordo com os parâmetros passados.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._existeSQLSelect(CdModoAutorizacaoRecebimento)

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, BDados.Conexao)

		'Adiciona o parametro da tabela quando o código é informado.
		If CdModoAutorizacaoRecebimento <> 0 Then
			'Parametro PK

			With CMD
				'Adiciona ao objeto CMD um parâmetro para o código e o define
				'como do tipo inteiro.
				.Parameters.Add("@CdModoAutorizacaoRecebimento", SqlDbType.Int)


				'seta o valor recebido em CdModoAutorizacaoRecebimento no 
				'.Parameters ("@CdModoAutorizacaoRecebimento")
				.Parameters("@CdModoAutorizacaoRecebimento").Value = CdModoAutorizacaoRecebimento

			End With
		End If

		Try

			'Executa a consulta e obtém o resultado.
			Dim Resultado As String = CMD.ExecuteScalar()

			' When no row matches, ExecuteScalar gives Nothing, which VB string comparison treats
			' as equal to String.Empty, so the result is False. Any non-empty first column gives
			' True.
			If Resultado <> String.Empty Then Return True Else Return False

		Catch ex As SqlException
			'Em casos de erros na execução dos comandos SQL é lançado uma exceção.
			'Isso deve acontecer para que a camada de negócio possa tratar qual
			'ação tomar em caso de erros.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	'''     Método responsável por retornar o último identificador.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._consultarIdentificador
		'Chama o método da classe de SQL que retorna o comando de consulta
		'de acordo com os parâmetros passados.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._consultarSQLSelectIdentificador()

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, BDados.Conexao)

		' The scalar is converted to Integer on return, so Nothing from an empty result becomes 0.
		Try

			'Retorna o identificador obtido da consulta.
			Return CMD.ExecuteScalar()

		Catch ex As SqlException
			'Em casos de erros na execução dos comandos SQL é lançado uma exceção.
			'Isso deve acontecer para que a camada de negócio possa tratar qual
			'ação tomar em caso de erros.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function


	''' <summary>
	'''     Método responsável por obter o checksum de uma linha da tabela.
	''' </summary>
	''' <param name="BDados">O banco de Dados.</param>
	''' <param name="CdModoAutorizacaoRecebimento">Identificador da tabela.</param>
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Integer) As Integer Implements BriviLio.Valor.IModoAutorizacaoRecebimentoDAL._obterNoCheckSum
		'Chama o método da classe de SQL que retorna o comando de consulta
		'de acordo com os parâmetros passados.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._obterNoCheckSumSQLSelect(CdModoAutorizacaoRecebimento)

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, BDados.Conexao)

		'Adiciona o parametro da tabela quando o código é informado.
		If CdModoAutorizacaoRecebimento <> 0 Then
			'Parametro PK

			With CMD
				'Adiciona ao objeto CMD um parâmetro para o código e o define
				'como do tipo inteiro.
				.Parameters.Add("@CdModoAutorizacaoRecebimento", SqlDbType.Int)


				'seta o valor recebido em CdModoAutorizacaoRecebimento no 
				'.Parameters ("@CdModoAutorizacaoRecebimento")
				.Parameters("@CdModoAutorizacaoRecebimento").Value = CdModoAutorizacaoRecebimento

			End With
		End If

		' ExecuteScalar runs twice here, once for the DBNull test and again for the value
		' returned. A DBNull checksum returns 0, and so does no row at all, because Nothing
		' converts to 0 on the way out as Integer.
		Try

			'Retorna o checksum obtido da consulta.
			If IsDBNull(CMD.ExecuteScalar()) Then Return 0 Else Return CMD.ExecuteScalar()

		Catch ex As SqlException
			'Em casos de erros na execução dos comandos SQL é lançado uma exceção.
			'Isso deve acontecer para que a camada de negócio possa tratar qual
			'ação tomar em caso de erros.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CMD, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function


#End Region

#Region "Métodos Privados"

#Region "Métodos _consultarComando"

	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		'Chama o método da classe de SQL que retorna o comando de inclusão.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._consultarSQLInsert()

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, conexao)

		' SqlClient cuts VarChar values longer than the 50 given as size down to 50 before
		' sending. The sizes on Int and Bit have no effect because those types are fixed-size. The
		' source column names matter only when the command is used by a data adapter.
		With CMD

			'Cd_ModoAutorizacaoRecebimento
			.Parameters.Add("@Cd_ModoAutorizacaoRecebimento", SqlDbType.Int, 10, "Cd_ModoAutorizacaoRecebimento")

			'Ds_CaminhoRequisicao
			.Parameters.Add("@Ds_CaminhoRequisicao", SqlDbType.VarChar, 50, "Ds_CaminhoRequisicao")

			'Ds_CaminhoResposta
			.Parameters.Add("@Ds_CaminhoResposta", SqlDbType.VarChar, 50, "Ds_CaminhoResposta")

			'Ds_ModoAutorizacaoRecebimento
			.Parameters.Add("@Ds_ModoAutorizacaoRecebimento", SqlDbType.VarChar, 50, "Ds_ModoAutorizacaoRecebimento")

			'Ic_Sincronizado
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")


		End With

		Return CMD

	End Function

	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		'Chama o método da classe de SQL que retorna o comando de alteração.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._consultarSQLUpdate()

		'Cria uma instância da classe SqlCommand, passando como parametro a variável
		'sql e a conexao do banco de dados, e atribui para a variável CMD.
		Dim CMD As New SqlCommand(SQL, conexao)

		' This parameter list must stay identical to the insert list, since _alterar fills both
		' with the same code.
		With CMD

			'Cd_ModoAutorizacaoRecebimento
			.Parameters.Add("@Cd_ModoAutorizacaoRecebimento", SqlDbType.Int, 10, "Cd_ModoAutorizacaoRecebimento")

			'Ds_CaminhoRequisicao
			.Parameters.Add("@Ds_CaminhoRequisicao", SqlDbType.VarChar, 50, "Ds_CaminhoRequisicao")

			'Ds_CaminhoResposta
			.Parameters.Add("@Ds_CaminhoResposta", SqlDbType.VarChar, 50, "Ds_CaminhoResposta")

			'Ds_ModoAutorizacaoRecebimento
			.Parameters.Add("@Ds_ModoAutorizacaoRecebimento", SqlDbType.VarChar, 50, "Ds_ModoAutorizacaoRecebimento")

			'Ic_Sincronizado
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")


		End With

		Return CMD

	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdModoAutorizacaoRecebimento As Integer) As Common.DbCommand
		'Chama o método da classe de SQL que retorna o comando de exclusão.
		Dim SQL As String = ModoAutorizacaoRecebimentoDALSQL._consultarSQLDelete()
		Dim CMD As New SqlCommand(SQL, conexao)

		'Adiciona o parametro da PK válido.
		With CMD

			'Cd_ModoAutorizacaoRecebimento
			.Parameters.Add("@Cd_ModoAutorizacaoRecebimento", SqlDbType.Int, 10, "Cd_ModoAutorizacaoRecebimento")

		End With

		Return CMD

	End Function

#End Region

#End Region

End Class
