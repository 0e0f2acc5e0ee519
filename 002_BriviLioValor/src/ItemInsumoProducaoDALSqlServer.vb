' Data access for production input items on SQL Server. Each method builds a SqlCommand on the
' connection held by BDados, takes its SQL text from ItemInsumoProducaoDALSQL, and serves one
' IItemInsumoProducaoDAL member. An item is identified by three integer keys: CdPessoaUsuaria,
' CdProducaoProduto and CdProduto. In the read methods a key of 0 counts as not supplied. Insert
' and update fill the same seven parameters from an ItemInsumoProducaoBO, and delete fills only
' the three keys. Any SqlException raised while executing is rethrown as ExecuteSqlException, and
' the connection is used as given, with no open or close here.
Imports System.Data.Common

Public Class ItemInsumoProducaoDALSqlServer
	Implements IItemInsumoProducaoDAL

	''' <summary>
	''' Returns an open reader over the items that match the supplied keys. The caller owns the
	''' reader and must close it; with MARS off, no other command can run on the same connection
	''' until it is closed.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProducaoProduto As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing) As DbDataReader Implements IItemInsumoProducaoDAL._consultar
		' The SQL text is built from the same three values that decide below which parameters get
		' added. The text and the parameter list must agree, because a placeholder with no
		' matching parameter makes SQL Server reject the command.
		Dim sSQLSelect As String = ItemInsumoProducaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)
		'verifica por parametros
		If CdPessoaUsuaria <> Nothing Then
			' For an Integer, Nothing is 0, so a key passed as 0 (or left out) adds no parameter.
			' For example, CdPessoaUsuaria=5 with the other keys at 0 adds only @CdPessoaUsuaria.
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProducaoProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
				.Parameters("@CdProducaoProduto").Value = CdProducaoProduto
			End With
		End If
		If CdProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If
		' ExecuteReader runs inside the Try so that a database error can be rethrown with the
		' failing SQL and its parameter values attached.
		Try
			'retorna o SqlDataReader
			Return cmd.ExecuteReader
		Catch ex As SqlClient.SqlException
			' The new exception's message merges the command text with its parameter values, and
			' the original SqlException is kept as the inner exception.
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Same flow as _consultar, but the SQL comes from the single-item builder; the keys are passed
	''' ByRef yet never written. A key of 0 still adds no parameter.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As DbDataReader Implements IItemInsumoProducaoDAL._obter
		Dim sSQLSelect As String = ItemInsumoProducaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)
		'verifica por parametros
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProducaoProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
				.Parameters("@CdProducaoProduto").Value = CdProducaoProduto
			End With
		End If
		If CdProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If
		Try
			'retorna o SqlDataReader
			Return cmd.ExecuteReader
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Inserts one item. A new command with all seven parameters declared is built on every call,
	''' then each value is set from the business object.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemInsumoProducaoBO As ItemInsumoProducaoBO) Implements IItemInsumoProducaoDAL._incluir
		With BDados
			' The builder only declares the parameters, so every one of them must get a Value
			' below before executing.
			Dim cmd As DbCommand = Me._consultarComandoIncluir(.Conexao)
			With ItemInsumoProducaoBO
				' Fields tested with IsDBNull are sent as NULL when they hold DBNull.Value,
				' otherwise their value goes through unchanged.
				If Not IsDBNull(.CdKardex) Then
					cmd.Parameters("@Cd_Kardex").Value = .CdKardex
				Else
					cmd.Parameters("@Cd_Kardex").Value = Convert.DBNull
				End If
				' The three key fields use a zero test instead, so a key of 0 is stored as NULL
				' rather than 0.
				If Not .CdPessoaUsuaria = Nothing Then
					cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If
				If Not .CdProducaoProduto = Nothing Then
					cmd.Parameters("@Cd_ProducaoProduto").Value = .CdProducaoProduto
				Else
					cmd.Parameters("@Cd_ProducaoProduto").Value = Convert.DBNull
				End If
				If Not .CdProduto = Nothing Then
					cmd.Parameters("@Cd_Produto").Value = .CdProduto
				Else
					cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
				End If
				If Not IsDBNull(.CdProdutoProduzido) Then
					cmd.Parameters("@Cd_ProdutoProduzido").Value = .CdProdutoProduzido
				Else
					cmd.Parameters("@Cd_ProdutoProduzido").Value = Convert.DBNull
				End If
				If Not IsDBNull(.IcSincronizado) Then
					cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If
				If Not IsDBNull(.QtUnidade) Then
					cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
				Else
					cmd.Parameters("@Qt_Unidade").Value = Convert.DBNull
				End If
			End With

			' ExecuteNonQuery's affected-row count is discarded, so an insert that writes no row
			' raises nothing here.
			Try
				'executa o comando SQL
				cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Update counterpart of _incluir, with the same value mapping: DBNull becomes NULL for the
	''' data fields, and 0 becomes NULL for the three keys. Which row is changed depends only on the
	''' SQL text and the key values.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemInsumoProducaoBO As ItemInsumoProducaoBO) Implements IItemInsumoProducaoDAL._alterar
		With BDados
			Dim cmd As DbCommand = Me._consultarComandoAtualizar(.Conexao)
			With ItemInsumoProducaoBO
				If Not IsDBNull(.CdKardex) Then
					cmd.Parameters("@Cd_Kardex").Value = .CdKardex
				Else
					cmd.Parameters("@Cd_Kardex").Value = Convert.DBNull
				End If
				If Not .CdPessoaUsuaria = Nothing Then
					cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If
				If Not .CdProducaoProduto = Nothing Then
					cmd.Parameters("@Cd_ProducaoProduto").Value = .CdProducaoProduto
				Else
					cmd.Parameters("@Cd_ProducaoProduto").Value = Convert.DBNull
				End If
				If Not .CdProduto = Nothing Then
					cmd.Parameters("@Cd_Produto").Value = .CdProduto
				Else
					cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
				End If
				If Not IsDBNull(.CdProdutoProduzido) Then
					cmd.Parameters("@Cd_ProdutoProduzido").Value = .CdProdutoProduzido
				Else
					cmd.Parameters("@Cd_ProdutoProduzido").Value = Convert.DBNull
				End If
				If Not IsDBNull(.IcSincronizado) Then
					cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If
				If Not IsDBNull(.QtUnidade) Then
					cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
				Else
					cmd.Parameters("@Qt_Unidade").Value = Convert.DBNull
				End If
			End With

			Try
				'executa o comando SQL
				cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Deletes by the three keys. The affected-row count is ignored, so deleting an item that does
	''' not exist completes silently.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) Implements IItemInsumoProducaoDAL._excluir
		With BDados
			Dim cmd As DbCommand = Me._consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdProducaoProduto, CdProduto)
			'seta os valores dos parametros do SqlCommand
			cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			' Unlike insert and update, keys are assigned as they are, with no zero-to-NULL
			' mapping, so a 0 key is sent as the value 0.
			cmd.Parameters("@Cd_ProducaoProduto").Value = CdProducaoProduto
			cmd.Parameters("@Cd_Produto").Value = CdProduto
			Try
				'executa o comando SQL
				cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Runs a scalar query and reports whether it produced a non-empty value.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Boolean Implements IItemInsumoProducaoDAL._existe
		Dim sSQLSelect As String = ItemInsumoProducaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)
		Dim sResult As String
		'verifica por parametros
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProducaoProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
				.Parameters("@CdProducaoProduto").Value = CdProducaoProduto
			End With
		End If
		If CdProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If
		Try
			'executa o comando
			sResult = cmd.ExecuteScalar
			' In VB a string that is Nothing compares equal to String.Empty. So no row
			' (ExecuteScalar gives Nothing) returns False, an empty string also returns False, and
			' any other text such as "1" returns True.
			If sResult <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Reads a single integer identifier from a query that takes no parameters.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemInsumoProducaoDAL._consultarIdentificador
		Dim sSQLSelect As String = ItemInsumoProducaoDALSQL._consultarSQLSelectIdentificador
		Dim cmd As New SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)
		Try
			' CInt converts the scalar; a result of Nothing (no row) converts to 0.
			Return CInt(cmd.ExecuteScalar)
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the integer CheckSum for one item, with the same rule that a 0 key adds no
	''' parameter.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Integer Implements IItemInsumoProducaoDAL._obterNoCheckSum
		Dim sSQLSelect As String = ItemInsumoProducaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)
		'verifica por parametros
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProducaoProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
				.Parameters("@CdProducaoProduto").Value = CdProducaoProduto
			End With
		End If
		If CdProduto <> Nothing Then
			With cmd
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If
		Try
			'retorna o valor do campo calculado CheckSum
			If Not IsDBNull(cmd.ExecuteScalar) Then
				' The value returned comes from executing the command a second time, after the
				' first execution was used only for the DBNull test.
				Return CInt(cmd.ExecuteScalar)
			Else
				' A NULL CheckSum returns Nothing, which is 0 for Integer. No row also ends as 0,
				' since IsDBNull(Nothing) is False and CInt(Nothing) is 0, so callers cannot tell
				' these two cases apart.
				Return Nothing
			End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DirectCast(cmd, IDbCommand), ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	'Reparar que esta rotina nao verifica se o parametro da conexao é valido
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		' Declares the insert parameters with their types, sizes and source column names but no
		' values. The names must match the placeholders in the insert SQL and the names _incluir
		' assigns.
		Dim sSQLInsert As String = ItemInsumoProducaoDALSQL._consultarSQLInsert
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLInsert, conexao)

		'adiciona os parametros ao SqlCommand
		cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
		' Each name must match exactly, because _incluir looks the parameters up by name and an
		' unknown name throws.
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		cmd.Parameters.Add("@Cd_ProdutoProduzido", SqlDbType.Int, 10, "Cd_ProdutoProduzido")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")
		' Qt_Unidade is the only decimal parameter; size 15 is passed as the parameter size, while
		' precision and scale are left unset.
		cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")

		Return cmd
	End Function

	'Reparar que esta rotina nao verifica se o parametro da conexao é valido
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		' Same seven parameters as the insert command, paired with the update SQL; _alterar looks
		' them up by these names.
		Dim sSQLUpdate As String = ItemInsumoProducaoDALSQL._consultarSQLUpdate
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLUpdate, conexao)

		'adiciona os parametros ao SqlCommand
		cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		cmd.Parameters.Add("@Cd_ProdutoProduzido", SqlDbType.Int, 10, "Cd_ProdutoProduzido")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")
		cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")

		Return cmd
	End Function

	'Reparar que esta rotina nao verifica se o parametro da conexao é valido.
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As DbCommand
		' Declares only the three key parameters of the delete SQL; their values are set
		' afterwards by _excluir.
		Dim sSQLDelete As String = ItemInsumoProducaoDALSQL._consultarSQLDelete
		'cria o SqlCommand
		Dim cmd As New SqlClient.SqlCommand(sSQLDelete, conexao)
		'adiciona os parametros ao SqlCommand
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

		Return cmd
	End Function

End Class
