' Reads and writes price-negotiation-per-product rows in SQL Server and implements
' INegociacaoDePrecoProdutoDAL. The caller passes in a BancoDeDados, and every command runs on its
' Conexao. SQL text comes from NegociacaoDePrecoProdutoDALSQL: the query methods bind parameters
' named without underscores (@CdProduto), while insert, update, delete and the checksum commands
' use underscored names (@Cd_Produto) from the private builders. Across the interface methods, a
' SqlException is rethrown as ExecuteSqlException and other exceptions are rethrown as they are.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.Comum.Comum
Imports BriviLio.Valor.DFe
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' The class holds no fields, so each call builds a new command over the caller's connection. That
''' connection must already be open, because ADO.NET command execution requires it.
''' </summary>
Public Class NegociacaoDePrecoProdutoDALSqlServer
	Implements INegociacaoDePrecoProdutoDAL

#Region "INegociacaoDePrecoProdutoDAL"
	''' <summary>
	''' Returns an open DbDataReader filtered by any nonzero arguments. The caller must read and
	''' close it, and on a connection without MARS no other command can run until it is closed.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdNegociacaoDePreco as Integer = 0, Optional CdPessoaUsuaria as Integer = 0, Optional CdProduto as Integer = 0, Optional NoTipoNegociacao as Integer = 0) As DbDataReader Implements INegociacaoDePrecoProdutoDAL._consultar
		' The SQL builder gets the same four values the parameters are built from, so the
		' placeholders in its text and the parameters added below stay in step.
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._consultarSQLSelect(CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto, NoTipoNegociacao)

		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)
		' A zero argument adds no parameter at all. For example, with only CdProduto = 5, the
		' command carries just @CdProduto = 5.
		If CdNegociacaoDePreco <> 0 Then
			With sqlComm
				.Parameters.Add("@CdNegociacaoDePreco", SqlDbType.Int)
				.Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With sqlComm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProduto <> 0 Then
			With sqlComm
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If
		If NoTipoNegociacao <> 0 Then
			With sqlComm
				.Parameters.Add("@NoTipoNegociacao", SqlDbType.Int)
				.Parameters("@NoTipoNegociacao").Value = NoTipoNegociacao
			End With
		End If

		Try
			Return sqlComm.ExecuteReader()
		Catch ex As SqlException
			' The message comes from Conversor.ParaString.MergeSqlEParametro, built from the
			' command and the SQL error. The original SqlException is kept as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Works like _consultar but takes the three key values only, with no negotiation-type filter.
	''' The ByRef arguments are only read, never written back.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco as Integer, ByRef CdPessoaUsuaria as Integer, ByRef CdProduto as Integer) As DbDataReader Implements INegociacaoDePrecoProdutoDAL._obter
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._obterSQLSelect(CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto)

		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)
		' A zero key is left out of the parameter list in the same way as in _consultar.
		If CdNegociacaoDePreco <> 0 Then
			With sqlComm
				.Parameters.Add("@CdNegociacaoDePreco", SqlDbType.Int)
				.Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With sqlComm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProduto <> 0 Then
			With sqlComm
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If

		Try
			Return sqlComm.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Fills the insert command from _consultarComandoIncluir with the business object's values and
	''' runs it. Nothing is returned, and no generated identifier is read back here.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO as NegociacaoDePrecoProdutoBO) Implements INegociacaoDePrecoProdutoDAL._incluir
		Dim sqlComm As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With NegociacaoDePrecoProdutoBO
			' A zero key is sent as DBNull rather than 0. For example, CdProduto = 0 gives
			' @Cd_Produto = DBNull, so the database receives NULL for that column.
			If .CdNegociacaoDePreco <> 0 Then
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = .CdNegociacaoDePreco
			Else
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdProduto <> 0 Then
				sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
			' For the non-key fields, the only check is whether the value itself is DBNull. Zero
			' or False values are sent unchanged.
			If Not IsDBNull(.IcSincronizado) Then
				sqlComm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				sqlComm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoTipoNegociacao) Then
				sqlComm.Parameters("@No_TipoNegociacao").Value = .NoTipoNegociacao
			Else
				sqlComm.Parameters("@No_TipoNegociacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlNegociacao) Then
				sqlComm.Parameters("@Vl_Negociacao").Value = .VlNegociacao
			Else
				sqlComm.Parameters("@Vl_Negociacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlPreco) Then
				sqlComm.Parameters("@Vl_Preco").Value = .VlPreco
			Else
				sqlComm.Parameters("@Vl_Preco").Value = Convert.DBNull
			End If
		End With

		Try
			sqlComm.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Uses the same value mapping as _incluir, but on the command from _consultarComandoAtualizar.
	''' Which row changes depends on how the update text matches the three key parameters.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO as NegociacaoDePrecoProdutoBO) Implements INegociacaoDePrecoProdutoDAL._alterar
		Dim sqlComm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With NegociacaoDePrecoProdutoBO
			If .CdNegociacaoDePreco <> 0 Then
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = .CdNegociacaoDePreco
			Else
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdProduto <> 0 Then
				sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				sqlComm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				sqlComm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoTipoNegociacao) Then
				sqlComm.Parameters("@No_TipoNegociacao").Value = .NoTipoNegociacao
			Else
				sqlComm.Parameters("@No_TipoNegociacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlNegociacao) Then
				sqlComm.Parameters("@Vl_Negociacao").Value = .VlNegociacao
			Else
				sqlComm.Parameters("@Vl_Negociacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlPreco) Then
				sqlComm.Parameters("@Vl_Preco").Value = .VlPreco
			Else
				sqlComm.Parameters("@Vl_Preco").Value = Convert.DBNull
			End If
		End With

		Try
			sqlComm.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs the delete command from _consultarComandoExcluir with the three key values.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco as Integer, ByRef CdPessoaUsuaria as Integer, ByRef CdProduto as Integer) Implements INegociacaoDePrecoProdutoDAL._excluir
		Dim sqlComm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto)

		' Keys are assigned directly, with no zero-to-DBNull mapping as in _incluir. A zero key is
		' therefore sent as the number 0.
		sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = CdNegociacaoDePreco
		sqlComm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		sqlComm.Parameters("@Cd_Produto").Value = CdProduto

		Try
			sqlComm.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs the existence query, binding only nonzero keys, and reads the single scalar result.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco as Integer, ByRef CdPessoaUsuaria as Integer, ByRef CdProduto as Integer) As Boolean Implements INegociacaoDePrecoProdutoDAL._existe
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._existeSQLSelect(CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto)

		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)
		Dim strExiste As String
		If CdNegociacaoDePreco <> 0 Then
			With sqlComm
				.Parameters.Add("@CdNegociacaoDePreco", SqlDbType.Int)
				.Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With sqlComm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProduto <> 0 Then
			With sqlComm
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If

		Try
			strExiste = sqlComm.ExecuteScalar()
			' When no row comes back, ExecuteScalar gives Nothing. VB string comparison treats
			' Nothing as equal to String.Empty, so the result is False. Any non-empty value, such
			' as "1", gives True.
			If strExiste <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs the identifier query, which takes no parameters, and converts its scalar result with
	''' CInt.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements INegociacaoDePrecoProdutoDAL._consultarIdentificador
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._consultarSQLSelectIdentificador()

		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)

		Try
			Return CInt(sqlComm.ExecuteScalar())
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the stored checksum for the row matched by the nonzero keys.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco as Integer, ByRef CdPessoaUsuaria as Integer, ByRef CdProduto as Integer) As Integer Implements INegociacaoDePrecoProdutoDAL._obterNoCheckSum
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._obterNoCheckSumSQLSelect(CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto)
		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)
		If CdNegociacaoDePreco <> 0 Then
			With sqlComm
				.Parameters.Add("@CdNegociacaoDePreco", SqlDbType.Int)
				.Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With sqlComm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProduto <> 0 Then
			With sqlComm
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If
		Try
			' A DBNull scalar is reported as 0. Otherwise the value is converted with CInt.
			If IsDBNull(sqlComm.ExecuteScalar) Then Return CInt(0)
			Return CInt(sqlComm.ExecuteScalar)
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Binds the three keys to the command from _obterComandoCheckSumDeRegistroPAF, with zero sent
	''' as DBNull as in _incluir, and runs it.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO as NegociacaoDePrecoProdutoBO) Implements INegociacaoDePrecoProdutoDAL._atualizarCheckSumDeRegistroPAF
		Dim sqlComm As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With NegociacaoDePrecoProdutoBO
			If .CdNegociacaoDePreco <> 0 Then
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = .CdNegociacaoDePreco
			Else
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdProduto <> 0 Then
				sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
		End With
		Try
			sqlComm.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs the table-level checksum command from _obterComandoAtualizarCheckSumDeTabelaPAF. The
	''' command has no parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INegociacaoDePrecoProdutoDAL._atualizarCheckSumDeTabelaPAF
		Dim sqlComm As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		Try
			sqlComm.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' The result starts as False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INegociacaoDePrecoProdutoDAL._validarCheckSumDeTabelaPAF
		Dim strSQL As String
		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)
		Dim ret As Boolean = False
		Try
			' The method returns True only when the scalar result equals 0.
			If sqlComm.ExecuteScalar = 0 Then ret = True
			Return ret
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Binds only the nonzero keys of the business object, then treats a scalar result of 0 as
	''' valid.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO as NegociacaoDePrecoProdutoBO) As Boolean Implements INegociacaoDePrecoProdutoDAL._validarCheckSumDeRegistroPAF
		Dim strSQL As String
		Dim sqlComm As New SqlCommand(strSQL, BDados.Conexao)
		' ret is a Boolean, so it is False unless the scalar comparison below sets it.
		Dim ret As Boolean
		With NegociacaoDePrecoProdutoBO
			If .CdNegociacaoDePreco <> 0 Then
				sqlComm.Parameters("@Cd_NegociacaoDePreco").Value = .CdNegociacaoDePreco
			End If
			If .CdPessoaUsuaria <> 0 Then
				sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			End If
			If .CdProduto <> 0 Then
				sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
			End If
		End With

		Try
			If sqlComm.ExecuteScalar = 0 Then ret = True
			Return ret
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#End Region

#Region "Private"
	''' <summary>
	''' Builds the insert command with all seven column parameters declared and no values set.
	''' _incluir must fill every one of them before execution.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._consultarSQLInsert()
		Dim sqlComm As New SqlCommand(strSQL, conexao)

		' Each Add gives the parameter name, the SQL type, the size, and the source column that a
		' data adapter would map to. These names must match the placeholders in
		' _consultarSQLInsert.
		sqlComm.Parameters.Add("@Cd_NegociacaoDePreco", SqlDbType.Int, 10, "Cd_NegociacaoDePreco")
		sqlComm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		sqlComm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		sqlComm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		sqlComm.Parameters.Add("@No_TipoNegociacao", SqlDbType.Int, 10, "No_TipoNegociacao")
		sqlComm.Parameters.Add("@Vl_Negociacao", SqlDbType.Decimal, 15, "Vl_Negociacao")
		sqlComm.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")
		Return sqlComm
	End Function

	''' <summary>
	''' Declares the same seven parameters as the insert builder, matched to the text from
	''' _consultarSQLUpdate. _alterar fills every one of them.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._consultarSQLUpdate()
		Dim sqlComm As New SqlCommand(strSQL, conexao)

		sqlComm.Parameters.Add("@Cd_NegociacaoDePreco", SqlDbType.Int, 10, "Cd_NegociacaoDePreco")
		sqlComm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		sqlComm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		sqlComm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		sqlComm.Parameters.Add("@No_TipoNegociacao", SqlDbType.Int, 10, "No_TipoNegociacao")
		sqlComm.Parameters.Add("@Vl_Negociacao", SqlDbType.Decimal, 15, "Vl_Negociacao")
		sqlComm.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")
		Return sqlComm
	End Function

	''' <summary>
	''' Declares only the three key parameters, which _excluir fills.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdNegociacaoDePreco as Integer, ByRef CdPessoaUsuaria as Integer, ByRef CdProduto as Integer) As DbCommand
		Dim strSQL As String = NegociacaoDePrecoProdutoDALSQL._consultarSQLDelete()
		Dim sqlComm As New SqlCommand(strSQL, conexao)

		sqlComm.Parameters.Add("@Cd_NegociacaoDePreco", SqlDbType.Int, 10, "Cd_NegociacaoDePreco")
		sqlComm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		sqlComm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		Return sqlComm
	End Function


	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
		Dim sqlComm As DbCommand
		Return sqlComm
	End Function

	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
		Dim sqlComm As DbCommand

		Return sqlComm
	End Function
#End Region

End Class
