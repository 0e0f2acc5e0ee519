' Reads and writes rows keyed by user person code, pipe-system code and stock date on SQL Server,
' implementing IEstoqueSisTubulacaoDAL over the connection held by a BancoDeDados. Each public
' method gets its SQL text from EstoqueSisTubulacaoDALSQL, or names a stored procedure, then
' builds a SqlCommand on BDados.Conexao, binds parameters and runs it as a reader, a scalar or a
' non-query. A key of 0 or Date.MinValue means "not supplied": lookup methods leave that parameter
' out, while most write methods send DBNull. Private builders at the end declare the parameter
' lists for insert, update, delete and checksum commands, and the public writers fill in the
' values. Each SqlException is rewrapped as ExecuteSqlException, whose message is merged from the
' command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class EstoqueSisTubulacaoDALSqlServer
	Implements IEstoqueSisTubulacaoDAL

#Region "Consultas"
	''' <summary>
	''' Returns an open reader over the rows that match whichever filters are set. A filter is unset
	''' when its argument holds its default: 0, Nothing (which equals Date.MinValue), or -1 for the
	''' flag. The caller owns the reader and must close it before the connection runs another
	''' command.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal DtEstoque As Date = Nothing, Optional ByVal FlCalcFecDiario As Integer = -1) As Common.DbDataReader Implements IEstoqueSisTubulacaoDAL._consultar

		' The SQL builder receives the same arguments, so the placeholders in its text must match
		' the parameters bound below. Its last argument is True when the flag filter is unset:
		' FlCalcFecDiario = -1 passes True, and 0 or 1 passes False.
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdSisTubulacao, DtEstoque, FlCalcFecDiario = -1)
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdSisTubulacao <> 0 Then
			With Comando
				' The Byte code is bound as Int, so values 1 to 255 pass unchanged. A value of 0
				' never reaches the database because it means no filter.
				.Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
				.Parameters("@CdSisTubulacao").Value = CdSisTubulacao
			End With
		End If
		' Nothing for a Date is the same value as Date.MinValue, so an omitted DtEstoque skips
		' this filter.
		If DtEstoque <> Date.MinValue Then
			With Comando
				.Parameters.Add("@DtEstoque", SqlDbType.DateTime)
				.Parameters("@DtEstoque").Value = DtEstoque
			End With
		End If
		' Any value other than -1 is bound as a Bit, where 0 becomes false and 1 becomes true.
		If FlCalcFecDiario <> -1 Then
			With Comando
				.Parameters.Add("@FlCalcFecDiario", SqlDbType.Bit)
				.Parameters("@FlCalcFecDiario").Value = FlCalcFecDiario
			End With
		End If
		' Only SqlException is wrapped, with a message built from the command and the error. Any
		' other exception is rethrown as it is.
		Try
			Return Comando.ExecuteReader()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Function
	''' <summary>
	''' Follows the same filter-and-bind pattern as _consultar, but uses only the three key fields
	''' and takes its SQL from _obterSQLSelect. The ByRef keys are not written to here.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) As Common.DbDataReader Implements IEstoqueSisTubulacaoDAL._obter


		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSisTubulacao, DtEstoque)
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdSisTubulacao <> 0 Then
			With Comando
				.Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
				.Parameters("@CdSisTubulacao").Value = CdSisTubulacao
			End With
		End If
		If DtEstoque <> Date.MinValue Then
			With Comando
				.Parameters.Add("@DtEstoque", SqlDbType.DateTime)
				.Parameters("@DtEstoque").Value = DtEstoque
			End With
		End If
		Try
			Return Comando.ExecuteReader()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Function
#End Region

#Region "Update Insert"
	''' <summary>
	''' Fills the insert command's twelve declared parameters from the BO. Key fields at 0 or
	''' Date.MinValue are sent as DBNull. The flag and quantity fields are sent as they are unless
	''' they already hold DBNull.
	''' </summary>
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO) Implements IEstoqueSisTubulacaoDAL._incluir
		' Parameter names here use underscores (@Cd_PessoaUsuaria), unlike the @CdPessoaUsuaria
		' names in the lookup methods. They must match the text of _consultarSQLInsert.
		Dim Comando = _consultarComandoIncluir(BDados.Conexao)
		With EstoqueSisTubulacaoBO
			' A code of 0 marks an unset key and becomes NULL in the written row.
			If Not .CdPessoaUsuaria = 0 Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not .CdProduto = 0 Then
				Comando.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
			If Not .CdSisTubulacao = 0 Then
				Comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
			Else
				Comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
			End If
			' Date.MinValue marks an unset stock date and is written as NULL.
			If Not .DtEstoque = Date.MinValue Then
				Comando.Parameters("@Dt_Estoque").Value = .DtEstoque
			Else
				Comando.Parameters("@Dt_Estoque").Value = Convert.DBNull
			End If
			' IsDBNull tests only for DBNull, so a property holding 0 or False is written as that
			' value, not as NULL.
			If Not IsDBNull(.FlCalcFecDiario) Then
				Comando.Parameters("@Fl_CalcFecDiario").Value = .FlCalcFecDiario
			Else
				Comando.Parameters("@Fl_CalcFecDiario").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtEntradas) Then
				Comando.Parameters("@Qt_Entradas").Value = .QtEntradas
			Else
				Comando.Parameters("@Qt_Entradas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtEstoque) Then
				Comando.Parameters("@Qt_Estoque").Value = .QtEstoque
			Else
				Comando.Parameters("@Qt_Estoque").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtEstoqueAnt) Then
				Comando.Parameters("@Qt_EstoqueAnt").Value = .QtEstoqueAnt
			Else
				Comando.Parameters("@Qt_EstoqueAnt").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtPerdas) Then
				Comando.Parameters("@Qt_Perdas").Value = .QtPerdas
			Else
				Comando.Parameters("@Qt_Perdas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtSaidas) Then
				Comando.Parameters("@Qt_Saidas").Value = .QtSaidas
			Else
				Comando.Parameters("@Qt_Saidas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtSobras) Then
				Comando.Parameters("@Qt_Sobras").Value = .QtSobras
			Else
				Comando.Parameters("@Qt_Sobras").Value = Convert.DBNull
			End If
		End With
		Try
			Comando.ExecuteNonQuery()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Sub
	''' <summary>
	''' Mirrors _incluir using the update command. Which row is updated and which columns change are
	''' decided by the text of _consultarSQLUpdate, which uses the same twelve parameters.
	''' </summary>
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO) Implements IEstoqueSisTubulacaoDAL._alterar
		Dim Comando = _consultarComandoAtualizar(BDados.Conexao)
		With EstoqueSisTubulacaoBO
			If Not .CdPessoaUsuaria = 0 Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not .CdProduto = 0 Then
				Comando.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
			If Not .CdSisTubulacao = 0 Then
				Comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
			Else
				Comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
			End If
			If Not .DtEstoque = Date.MinValue Then
				Comando.Parameters("@Dt_Estoque").Value = .DtEstoque
			Else
				Comando.Parameters("@Dt_Estoque").Value = Convert.DBNull
			End If
			If Not IsDBNull(.FlCalcFecDiario) Then
				Comando.Parameters("@Fl_CalcFecDiario").Value = .FlCalcFecDiario
			Else
				Comando.Parameters("@Fl_CalcFecDiario").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtEntradas) Then
				Comando.Parameters("@Qt_Entradas").Value = .QtEntradas
			Else
				Comando.Parameters("@Qt_Entradas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtEstoque) Then
				Comando.Parameters("@Qt_Estoque").Value = .QtEstoque
			Else
				Comando.Parameters("@Qt_Estoque").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtEstoqueAnt) Then
				Comando.Parameters("@Qt_EstoqueAnt").Value = .QtEstoqueAnt
			Else
				Comando.Parameters("@Qt_EstoqueAnt").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtPerdas) Then
				Comando.Parameters("@Qt_Perdas").Value = .QtPerdas
			Else
				Comando.Parameters("@Qt_Perdas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtSaidas) Then
				Comando.Parameters("@Qt_Saidas").Value = .QtSaidas
			Else
				Comando.Parameters("@Qt_Saidas").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtSobras) Then
				Comando.Parameters("@Qt_Sobras").Value = .QtSobras
			Else
				Comando.Parameters("@Qt_Sobras").Value = Convert.DBNull
			End If
		End With
		Try
			Comando.ExecuteNonQuery()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Sub
	''' <summary>
	''' Deletes by the three key fields. Unlike the other writers, it binds the values directly, so
	''' a zero code or a Date.MinValue is sent as given rather than as DBNull.
	''' </summary>
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) Implements IEstoqueSisTubulacaoDAL._excluir
		' The builder declares the three key parameters with their types; their values are
		' assigned after it returns.
		Dim Comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSisTubulacao, DtEstoque)
		With Comando
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Cd_SisTubulacao").Value = CdSisTubulacao
			.Parameters("@Dt_Estoque").Value = DtEstoque
		End With
		Try
			Comando.ExecuteNonQuery()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Sub
#End Region

	''' <summary>
	''' Reports whether the SQL from _existeSQLSelect yields a value for the given keys. Keys at 0
	''' or Date.MinValue are left unbound, as in _consultar.
	''' </summary>
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) As Boolean Implements IEstoqueSisTubulacaoDAL._existe
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSisTubulacao, DtEstoque)
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		Dim result As String
		If CdPessoaUsuaria <> 0 Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdSisTubulacao <> 0 Then
			With Comando
				.Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
				.Parameters("@CdSisTubulacao").Value = CdSisTubulacao
			End With
		End If
		If DtEstoque <> Date.MinValue Then
			With Comando
				.Parameters.Add("@DtEstoque", SqlDbType.DateTime)
				.Parameters("@DtEstoque").Value = DtEstoque
			End With
		End If
		Try
			' The scalar is converted to String. When no row comes back, ExecuteScalar returns
			' Nothing, which VB compares equal to "", so the method returns False. Any non-empty
			' text, such as "1", returns True.
			result = Comando.ExecuteScalar
			If result <> "" Then
				Return True
			Else
				Return False
			End If
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Function

#Region "Consulta individuais"

	''' <summary>
	''' Returns the single value produced by _consultarSQLSelectIdentificador, converted to Integer;
	''' the query takes no parameters.
	''' </summary>
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEstoqueSisTubulacaoDAL._consultarIdentificador
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._consultarSQLSelectIdentificador()
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		Try
			Return Comando.ExecuteScalar
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Function
#End Region

#Region "Class Servico"
	''' <summary>
	''' Returns the stored checksum number for a key, binding the keys the same way as _consultar.
	''' </summary>
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) As Integer Implements IEstoqueSisTubulacaoDAL._obterNoCheckSum


		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSisTubulacao, DtEstoque)
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdSisTubulacao <> 0 Then
			With Comando
				.Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
				.Parameters("@CdSisTubulacao").Value = CdSisTubulacao
			End With
		End If
		If DtEstoque <> Date.MinValue Then
			With Comando
				.Parameters.Add("@DtEstoque", SqlDbType.DateTime)
				.Parameters("@DtEstoque").Value = DtEstoque
			End With
		End If
		Try
			' A DBNull scalar, such as a NULL checksum column, yields 0. Otherwise ExecuteScalar
			' is called again and that result is converted to Integer, so the query runs twice on
			' that path.
			If IsDBNull(Comando.ExecuteScalar()) Then
				Return 0
			Else
				Return Comando.ExecuteScalar()
			End If
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Function

	''' <summary>
	''' Runs the per-row checksum update. Only the three key fields of the BO are bound, and a 0 or
	''' Date.MinValue is sent as DBNull.
	''' </summary>
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO) Implements IEstoqueSisTubulacaoDAL._atualizarCheckSumDeRegistroPAF
		Dim Comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With EstoqueSisTubulacaoBO
			If Not .CdPessoaUsuaria = 0 Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not .CdSisTubulacao = 0 Then
				Comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
			Else
				Comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
			End If
			If Not .DtEstoque = Date.MinValue Then
				Comando.Parameters("@Dt_Estoque").Value = .DtEstoque
			Else
				Comando.Parameters("@Dt_Estoque").Value = Convert.DBNull
			End If
		End With
		Try
			Comando.ExecuteNonQuery()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Sub

	''' <summary>
	''' Runs the table-level checksum statement. It takes no parameters, so its scope is whatever
	''' the SQL from _selectUpDateCheckSumDeTabelaPAFSQL defines.
	''' </summary>
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEstoqueSisTubulacaoDAL._atualizarCheckSumDeTabelaPAF
		Dim Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		Try
			Comando.ExecuteNonQuery()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Sub

	''' <summary>
	''' The scalar is compared with 0: a result of 0 returns True, and any other number, such as 3,
	''' returns False. The meaning of the number comes from the SQL text.
	''' </summary>
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEstoqueSisTubulacaoDAL._validarCheckSumDeTabelaPAF
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		Dim valido As Boolean = False
		Try
			If Comando.ExecuteScalar = 0 Then
				valido = True
			End If
			Return valido
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Function

	''' <summary>
	''' Applies the same scalar-equals-zero test as _validarCheckSumDeTabelaPAF, for one row. The
	''' three underscore-named parameters are declared inline here rather than by a private builder.
	''' </summary>
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO) As Boolean Implements IEstoqueSisTubulacaoDAL._validarCheckSumDeRegistroPAF
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		' valido starts as False by default, so any nonzero result leaves it False.
		Dim valido As Boolean
		Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
		Comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int)
		Comando.Parameters.Add("@Dt_Estoque", SqlDbType.DateTime)
		With EstoqueSisTubulacaoBO
			If Not .CdPessoaUsuaria = 0 Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not .CdSisTubulacao = 0 Then
				Comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
			Else
				Comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
			End If
			If Not .DtEstoque = Date.MinValue Then
				Comando.Parameters("@Dt_Estoque").Value = .DtEstoque
			Else
				Comando.Parameters("@Dt_Estoque").Value = Convert.DBNull
			End If
		End With
		Try
			If Comando.ExecuteScalar = 0 Then
				valido = True
			End If
			Return valido
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Function

#End Region

#Region "Métodos gerados exclusivamente para implementações de métodos Download WebApp NFe"

	''' <summary>
	''' Returns a reader over one user's rows between two dates. All three parameters are always
	''' bound, and because they are SqlDbType.Date, any time of day on DtInicial and DtFinal is
	''' dropped.
	''' </summary>
	Function _consultarEstoqueSisTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Common.DbDataReader Implements IEstoqueSisTubulacaoDAL._consultarEstoqueSisTubulacao

		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._selectEstoqueSistubulacaoSQL(CdPessoaUsuaria, DtInicial, DtFinal)
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		With Comando
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With
		With Comando
			.Parameters.Add("@DtInicial", SqlDbType.Date)
			.Parameters("@DtInicial").Value = DtInicial
		End With
		With Comando
			.Parameters.Add("@DtFinal", SqlDbType.Date)
			.Parameters("@DtFinal").Value = DtFinal
		End With
		Try
			Return Comando.ExecuteReader()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Function

	''' <summary>
	''' Calcula o estoque de produtos por sistema de tubulação
	''' </summary>
	''' <param name="BDados">Conexão</param>
	''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
	''' <param name="DtInicial">data inicial do cálculo do estoque</param>
	''' <param name="DtFechamentoDiario">data de fechamento diario. Parametro que indica para qual data o estoque será calculado.</param>
	''' <param name="FlCalcFecDiario">Flag que indica se o estoque deve ser calculado para o fechamento diário.</param>
	Function _calcularEstoqueSistemaTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFechamentoDiario As Date, FlCalcFecDiario As Boolean) As Integer Implements IEstoqueSisTubulacaoDAL._calcularEstoqueSistemaTubulacao

		' Runs the stored procedure pLmc_CalcularEstoqueSistemaTubulacao instead of text SQL. The
		' four inputs are always bound, and two output parameters receive a status code and error
		' text.
		Dim Comando As New SqlCommand("pLmc_CalcularEstoqueSistemaTubulacao", BDados.Conexao)
		Comando.CommandType = CommandType.StoredProcedure

		With Comando.Parameters
			.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
			.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Add("@Dt_Inicio", SqlDbType.Date).Direction = ParameterDirection.Input
			.Item("@Dt_Inicio").Value = DtInicial
			.Add("@Dt_FechamentoDiario", SqlDbType.Date).Direction = ParameterDirection.Input
			.Item("@Dt_FechamentoDiario").Value = DtFechamentoDiario
			.Add("@Fl_CalcFecDiario", SqlDbType.Bit).Direction = ParameterDirection.Input
			.Item("@Fl_CalcFecDiario").Value = FlCalcFecDiario
			.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
			.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
		End With

		Try

			' CommandTimeout is in seconds, so the procedure may run for up to 4000 seconds (about
			' 67 minutes) before the client stops waiting, instead of the 30-second default.
			Comando.CommandTimeout = 4000
			' Output parameters are populated only after execution completes, which is why they
			' are read after this call.
			Comando.ExecuteScalar()

			' A positive @No_Retorno, such as 1, raises an Exception whose message is the @Ds_Erro
			' text. A value of 0 or below lets the method finish. The raised Exception is caught
			' by the generic handler below and rethrown.
			If Comando.Parameters("@No_Retorno").Value > 0 Then
				Throw New Exception(Comando.Parameters("@Ds_Erro").Value.ToString())
			End If

		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try
	End Function


	''' <summary>
	''' The SQL text comes from a builder that takes no arguments. Each of the three filters is
	''' bound only when it is non-zero or not Date.MinValue. DtLmc is bound as Date, which drops any
	''' time part.
	''' </summary>
	Function _estoqueParaSistemaDeTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSisTubulacao As Integer, DtLmc As Date) As Common.DbDataReader Implements IEstoqueSisTubulacaoDAL._estoqueParaSistemaDeTubulacao
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._estoqueParaSistemaDeTubulacaoSQL()
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		If Not CdPessoaUsuaria = 0 Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If Not CdSisTubulacao = 0 Then
			With Comando
				.Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
				.Parameters("@CdSisTubulacao").Value = CdSisTubulacao
			End With
		End If
		If DtLmc <> Date.MinValue Then
			With Comando
				.Parameters.Add("@DtLmc", SqlDbType.Date)
				.Parameters("@DtLmc").Value = DtLmc
			End With
		End If
		Try
			Return Comando.ExecuteReader()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Function

	''' <summary>
	''' Sets the daily-closing flag using the SQL from
	''' _atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacaoSQL. The flag is always bound as Int,
	''' while the user filter is bound only when CdPessoaUsuaria is non-zero.
	''' </summary>
	Sub _atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, FlCalcFecDiario As Integer) Implements IEstoqueSisTubulacaoDAL._atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao

		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacaoSQL()
		Dim Comando = New SqlCommand(ComandoSQL, BDados.Conexao)
		If Not CdPessoaUsuaria = 0 Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		With Comando
			.Parameters.Add("@FlCalcFecDiario", SqlDbType.Int)
			.Parameters("@FlCalcFecDiario").Value = FlCalcFecDiario
		End With
		Try
			Comando.ExecuteNonQuery()
		Catch eSQL As SqlException
			Throw New BriviLio.Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, eSQL), eSQL)
		Catch e As Exception
			Throw e
		End Try

	End Sub

#End Region

#Region "Create Commands"

	''' <summary>
	''' Declares the twelve insert parameters with type, size and source column, leaving the values
	''' for _incluir to fill. The source-column names tie each parameter to a column if the command
	''' is used with a data adapter.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._consultarSQLInsert
		Dim Comando As New SqlCommand(ComandoSQL, conexao)
		Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		Comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
		' For DateTime and Float, the size argument does not constrain the value, because
		' SqlClient sizes these fixed-length types itself.
		Comando.Parameters.Add("@Dt_Estoque", SqlDbType.DateTime, 10, "Dt_Estoque")
		Comando.Parameters.Add("@Fl_CalcFecDiario", SqlDbType.Bit, 6, "Fl_CalcFecDiario")
		Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		Comando.Parameters.Add("@Qt_Entradas", SqlDbType.Float, 15, "Qt_Entradas")
		Comando.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")
		Comando.Parameters.Add("@Qt_EstoqueAnt", SqlDbType.Float, 15, "Qt_EstoqueAnt")
		Comando.Parameters.Add("@Qt_Perdas", SqlDbType.Float, 15, "Qt_Perdas")
		Comando.Parameters.Add("@Qt_Saidas", SqlDbType.Float, 15, "Qt_Saidas")
		Comando.Parameters.Add("@Qt_Sobras", SqlDbType.Float, 15, "Qt_Sobras")
		Return Comando
	End Function
	''' <summary>
	''' Declares the same parameter list as the insert builder, paired with _consultarSQLUpdate.
	''' Both lists must stay in step with their SQL texts and with the BO fields assigned in
	''' _alterar.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._consultarSQLUpdate
		Dim Comando As New SqlCommand(ComandoSQL, conexao)
		Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		Comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
		Comando.Parameters.Add("@Dt_Estoque", SqlDbType.DateTime, 10, "Dt_Estoque")
		Comando.Parameters.Add("@Fl_CalcFecDiario", SqlDbType.Bit, 6, "Fl_CalcFecDiario")
		Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		Comando.Parameters.Add("@Qt_Entradas", SqlDbType.Float, 15, "Qt_Entradas")
		Comando.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")
		Comando.Parameters.Add("@Qt_EstoqueAnt", SqlDbType.Float, 15, "Qt_EstoqueAnt")
		Comando.Parameters.Add("@Qt_Perdas", SqlDbType.Float, 15, "Qt_Perdas")
		Comando.Parameters.Add("@Qt_Saidas", SqlDbType.Float, 15, "Qt_Saidas")
		Comando.Parameters.Add("@Qt_Sobras", SqlDbType.Float, 15, "Qt_Sobras")
		Return Comando
	End Function
	''' <summary>
	''' Declares only the three key parameters that _consultarSQLDelete uses.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte, ByRef DtEstoque As Date) As Common.DbCommand
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._consultarSQLDelete
		Dim Comando As New SqlCommand(ComandoSQL, conexao)
		Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
		Comando.Parameters.Add("@Dt_Estoque", SqlDbType.DateTime, 10, "Dt_Estoque")
		Return Comando
	End Function

#End Region

#Region "Class Servico"

	''' <summary>
	''' Declares the key parameters for the per-row checksum update, which
	''' _atualizarCheckSumDeRegistroPAF fills in.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
		Dim Comando As New SqlCommand(ComandoSQL, conexao)
		Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
		Comando.Parameters.Add("@Dt_Estoque", SqlDbType.DateTime, 10, "Dt_Estoque")
		Return Comando
	End Function

	''' <summary>
	''' Wraps the table-level checksum SQL in a command with no parameters.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim ComandoSQL As String = EstoqueSisTubulacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		Dim Comando As New SqlCommand(ComandoSQL, conexao)
		Return Comando
	End Function

#End Region

End Class
