' Reads and writes ProdutoTransferencia rows in SQL Server, each row keyed by three integer codes,
' and maintains row and table checksums. Every method takes SQL text from
' ProdutoTransferenciaDALSQL, builds a SqlCommand on the SqlConnection held by BDados, binds
' parameters, executes, and rethrows any SqlException as ExecuteSqlException with the command and
' its parameter values merged into the message. A code of 0 means not supplied: query methods
' leave its parameter out, while insert, update and checksum writes bind DBNull. Write methods
' fill parameters by name, so each name must match one declared by the matching private command
' builder at the end of the class.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Conexao
Imports BriviLio.Valor.Comum


'''<summary>
''' Data access class for "ProdutoTransferencia" table.
'''</summary>
Public Class ProdutoTransferenciaDALSqlServer
	Implements IProdutoTransferenciaDAL

#Region "Consultar"
	''' <summary>
	''' Consulta registros e retorna um DbDataReader
	''' </summary>
	Private Function _consultar(ByRef BDados As Comum.BancoDeDados,
	 Optional ByVal CdPessoaUsuaria As Integer = 0,
	 Optional ByVal CdProdutoBaixa As Integer = 0,
	 Optional ByVal CdProdutoEntrada As Integer = 0) As Common.DbDataReader Implements IProdutoTransferenciaDAL._consultar

		' The same three codes go to the SQL builder so it can shape the filter, and a parameter
		' is bound below only for each nonzero code, so the text and the parameter list must agree
		' on which codes are skipped. Calling with all defaults binds no parameter at all.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)

		' BDados.Conexao is cast to SqlConnection, so this class works only when the shared
		' connection is a SQL Server one; a connection from another provider fails the cast with
		' InvalidCastException.
		Dim cmd As SqlCommand = New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))
		' Zero is the skip marker, so a stored key value of 0 can never be used as a filter here.
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProdutoBaixa <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoBaixa", SqlDbType.Int)
				.Parameters("@CdProdutoBaixa").Value = CdProdutoBaixa
			End With
		End If
		If CdProdutoEntrada <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoEntrada", SqlDbType.Int)
				.Parameters("@CdProdutoEntrada").Value = CdProdutoEntrada
			End With
		End If

		Try
			' The reader is returned open on the shared connection; the caller owns it and must
			' close it before that connection can run another command, unless the connection
			' allows multiple active result sets.
			Return cmd.ExecuteReader()
		Catch excecaoSQL As SqlException
			' MergeSqlEParametro combines the command with the SQL error so the wrapped exception
			' shows what was sent, and the original SqlException is kept as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function

	''' <summary>
	''' Resgata registro com indexador
	''' </summary>
	Private Function _obter(ByRef BDados As Comum.BancoDeDados,
	 ByRef CdPessoaUsuaria As Integer,
	 ByRef CdProdutoBaixa As Integer,
	 ByRef CdProdutoEntrada As Integer) As Common.DbDataReader Implements IProdutoTransferenciaDAL._obter
		' Same binding rules as _consultar, but the text comes from the single-record builder; the
		' ByRef codes are only read here, never changed.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)

		Dim cmd As SqlCommand = New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProdutoBaixa <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoBaixa", SqlDbType.Int)
				.Parameters("@CdProdutoBaixa").Value = CdProdutoBaixa
			End With
		End If
		If CdProdutoEntrada <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoEntrada", SqlDbType.Int)
				.Parameters("@CdProdutoEntrada").Value = CdProdutoEntrada
			End With
		End If

		Try
			' Returns an open reader; reading and closing it is left to the caller, as in
			' _consultar.
			Return cmd.ExecuteReader()
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function

#End Region

#Region "Incluir"
	Private Sub _incluir(ByRef BDados As Comum.BancoDeDados,
		ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO) Implements IProdutoTransferenciaDAL._incluir
		' The command arrives with all six parameters already declared, so the branches below only
		' assign values; a name not declared by the builder makes the parameter collection throw
		' instead of adding a new parameter.
		Dim cmd = _consultarComandoIncluir(BDados.Conexao)
		With ProdutoTransferenciaBO


			' Zero codes are written as NULL: CdProdutoBaixa = 0 stores NULL in Cd_ProdutoBaixa,
			' while 42 stores 42.
			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
			End If

			If .CdProdutoBaixa <> 0 Then
				cmd.Parameters("@Cd_ProdutoBaixa").Value = .CdProdutoBaixa
			Else
				cmd.Parameters("@Cd_ProdutoBaixa").Value = System.Convert.DBNull
			End If

			If .CdProdutoEntrada <> 0 Then
				cmd.Parameters("@Cd_ProdutoEntrada").Value = .CdProdutoEntrada
			Else
				cmd.Parameters("@Cd_ProdutoEntrada").Value = System.Convert.DBNull
			End If

			' IsDBNull is true only when the property holds DBNull.Value, so a flag that is False
			' passes this check and is stored as a bit 0, not NULL.
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.IcTransferenciaAutomatica) Then
				cmd.Parameters("@Ic_TransferenciaAutomatica").Value = .IcTransferenciaAutomatica
			Else
				cmd.Parameters("@Ic_TransferenciaAutomatica").Value = System.Convert.DBNull
			End If

			' A factor of zero is written as 0, not NULL, because only DBNull takes the NULL
			' branch; the builder types this parameter as Decimal.
			If Not IsDBNull(.QtFatorMultiplicacao) Then
				cmd.Parameters("@Qt_FatorMultiplicacao").Value = .QtFatorMultiplicacao
			Else
				cmd.Parameters("@Qt_FatorMultiplicacao").Value = System.Convert.DBNull
			End If

		End With

		Try
			' The affected-row count from ExecuteNonQuery is discarded, so an insert that changes
			' no row is not reported to the caller.
			cmd.ExecuteNonQuery()
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Sub
#End Region

#Region "Alterar"
	''' <summary>
	''' Altera registros com indexador
	''' </summary>
	Private Sub _alterar(ByRef BDados As Comum.BancoDeDados,
   ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO) Implements IProdutoTransferenciaDAL._alterar
		' Update fills the same six parameters as _incluir with the same zero-to-NULL rule; which
		' of them the update text uses as the key is decided by the SQL builder.
		Dim cmd = _consultarComandoAtualizar(BDados.Conexao)
		With ProdutoTransferenciaBO


			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
			End If

			If .CdProdutoBaixa <> 0 Then
				cmd.Parameters("@Cd_ProdutoBaixa").Value = .CdProdutoBaixa
			Else
				cmd.Parameters("@Cd_ProdutoBaixa").Value = System.Convert.DBNull
			End If

			If .CdProdutoEntrada <> 0 Then
				cmd.Parameters("@Cd_ProdutoEntrada").Value = .CdProdutoEntrada
			Else
				cmd.Parameters("@Cd_ProdutoEntrada").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.IcTransferenciaAutomatica) Then
				cmd.Parameters("@Ic_TransferenciaAutomatica").Value = .IcTransferenciaAutomatica
			Else
				cmd.Parameters("@Ic_TransferenciaAutomatica").Value = System.Convert.DBNull
			End If

			If Not IsDBNull(.QtFatorMultiplicacao) Then
				cmd.Parameters("@Qt_FatorMultiplicacao").Value = .QtFatorMultiplicacao
			Else
				cmd.Parameters("@Qt_FatorMultiplicacao").Value = System.Convert.DBNull
			End If

		End With

		Try
			' The affected-row count is ignored, so updating a key combination that does not exist
			' completes without an error.
			cmd.ExecuteNonQuery()
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Sub

#End Region

#Region "Excluir"
	''' <summary>
	''' exclui registros com indexador
	''' </summary>
	Private Sub _excluir(ByRef BDados As Comum.BancoDeDados,
		ByRef CdPessoaUsuaria As Integer,
		ByRef CdProdutoBaixa As Integer,
		ByRef CdProdutoEntrada As Integer) Implements IProdutoTransferenciaDAL._excluir
		' The codes are handed to the builder, which uses only the connection from them; the
		' values are bound on the following lines.
		Dim cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)
		' Unlike insert and update, a zero code is sent as the value 0 rather than as NULL.
		cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		cmd.Parameters("@Cd_ProdutoBaixa").Value = CdProdutoBaixa
		cmd.Parameters("@Cd_ProdutoEntrada").Value = CdProdutoEntrada
		Try
			cmd.ExecuteNonQuery()
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Sub

#End Region

#Region "Existentes"
	Private Function _existe(ByRef BDados As Comum.BancoDeDados,
		ByRef CdPessoaUsuaria As Integer,
		ByRef CdProdutoBaixa As Integer,
		ByRef CdProdutoEntrada As Integer) As Boolean Implements IProdutoTransferenciaDAL._existe
		' Filter text and parameters follow the same skip-zero rule as _consultar.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)
		Dim cmd As SqlCommand

		cmd = New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProdutoBaixa <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoBaixa", SqlDbType.Int)
				.Parameters("@CdProdutoBaixa").Value = CdProdutoBaixa
			End With
		End If
		If CdProdutoEntrada <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoEntrada", SqlDbType.Int)
				.Parameters("@CdProdutoEntrada").Value = CdProdutoEntrada
			End With
		End If

		Try
			' ExecuteScalar gives the first column of the first row, or Nothing when no row
			' matches; CStr(Nothing) yields Nothing, which VB string comparison treats as equal to
			' String.Empty, so no row means False. Any non-empty value, even "0", means True.
			Dim existe As String = CStr(cmd.ExecuteScalar())
			If existe <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function
#End Region

#Region "Propriedades adicionais"

#Region "Resgatar um Identificador único"
	Private Function _consultarIdentificador(ByRef BDados As Comum.BancoDeDados) As Integer Implements IProdutoTransferenciaDAL._consultarIdentificador
		' The identifier query takes no parameters; its scalar is converted with CInt, so a
		' non-numeric result raises InvalidCastException.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._consultarSQLSelectIdentificador()

		Dim cmd As New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))
		Try
			Return CInt(cmd.ExecuteScalar())
		Catch excecao As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function

#End Region

#Region "Propriedades adicionais no Check Sum"

	Private Function _obterNoCheckSum(ByRef BDados As Comum.BancoDeDados,
		ByRef CdPessoaUsuaria As Integer,
	   ByRef CdProdutoBaixa As Integer,
		ByRef CdProdutoEntrada As Integer) As Integer Implements IProdutoTransferenciaDAL._obterNoCheckSum
		' Filter text and parameters follow the same skip-zero rule as _consultar.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)

		Dim cmd As SqlCommand = New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProdutoBaixa <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoBaixa", SqlDbType.Int)
				.Parameters("@CdProdutoBaixa").Value = CdProdutoBaixa
			End With
		End If
		If CdProdutoEntrada <> 0 Then
			With cmd
				.Parameters.Add("@CdProdutoEntrada", SqlDbType.Int)
				.Parameters("@CdProdutoEntrada").Value = CdProdutoEntrada
			End With
		End If
		Try
			' A DBNull scalar returns 0; otherwise the query runs a second time and that result
			' goes through CInt. When no row matches, ExecuteScalar gives Nothing, which is not
			' DBNull, and CInt(Nothing) is 0, so that case also returns 0.
			If IsDBNull(cmd.ExecuteScalar()) Then
				Return 0
			Else
				Return CInt(cmd.ExecuteScalar())
			End If
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function

	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As Comum.BancoDeDados,
	   ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO) Implements IProdutoTransferenciaDAL._atualizarCheckSumDeRegistroPAF
		' Only the three key codes are bound, with zero mapped to NULL; no checksum value is
		' passed from this class, so the value written is whatever the builder's SQL text
		' produces.
		Dim cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With ProdutoTransferenciaBO


			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
			End If

			If .CdProdutoBaixa <> 0 Then
				cmd.Parameters("@Cd_ProdutoBaixa").Value = .CdProdutoBaixa
			Else
				cmd.Parameters("@Cd_ProdutoBaixa").Value = System.Convert.DBNull
			End If

			If .CdProdutoEntrada <> 0 Then
				cmd.Parameters("@Cd_ProdutoEntrada").Value = .CdProdutoEntrada
			Else
				cmd.Parameters("@Cd_ProdutoEntrada").Value = System.Convert.DBNull
			End If

		End With

		Try
			cmd.ExecuteNonQuery()
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Sub

	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) Implements IProdutoTransferenciaDAL._atualizarCheckSumDeTabelaPAF
		Dim cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			' Runs the table-wide checksum update; the command built for it has no parameters.
			cmd.ExecuteNonQuery()
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Sub

	''' <summary>
	''' Valida a coun de um select da tabela de t para garantir que o checksum será gerado
	''' </summary>
	''' <param name="BDados">Ligação com o banco de dados</param>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) As Boolean Implements IProdutoTransferenciaDAL._validarCheckSumDeTabelaPAF
		' The query takes no parameters; only its scalar result decides the outcome.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

		Dim cmd As New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))

		Dim ret As Boolean = False


		Try
			' ExecuteScalar returns Object and is compared to 0 through late binding, so a count
			' of 0 gives True and any other count, e.g. 3, leaves ret False.
			If cmd.ExecuteScalar = 0 Then
				ret = True
			End If
			Return ret
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As Comum.BancoDeDados,
	   ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO) As Boolean Implements IProdutoTransferenciaDAL._validarCheckSumDeRegistroPAF
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim cmd As New SqlCommand(sqlComando, CType(BDados.Conexao, SqlConnection))
		Dim ret As Boolean
		' Parameters are declared inline here rather than by a builder method; the source-column
		' argument only matters for DataAdapter updates and has no effect on ExecuteScalar.
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
		cmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
		With ProdutoTransferenciaBO

			' Same zero-to-NULL mapping as the write methods, so the key bound here matches the
			' one _atualizarCheckSumDeRegistroPAF writes for the same object.
			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
			End If

			If .CdProdutoBaixa <> 0 Then
				cmd.Parameters("@Cd_ProdutoBaixa").Value = .CdProdutoBaixa
			Else
				cmd.Parameters("@Cd_ProdutoBaixa").Value = System.Convert.DBNull
			End If

			If .CdProdutoEntrada <> 0 Then
				cmd.Parameters("@Cd_ProdutoEntrada").Value = .CdProdutoEntrada
			Else
				cmd.Parameters("@Cd_ProdutoEntrada").Value = System.Convert.DBNull
			End If

		End With

		Try
			' Same rule as the table check: True only when the scalar equals 0, otherwise ret
			' keeps its default of False.
			If cmd.ExecuteScalar = 0 Then
				ret = True
			End If
			Return ret
		Catch excecaoSQL As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecaoSQL), excecaoSQL)
		Catch excecao As Exception
			Throw excecao
		End Try

	End Function

#End Region


#End Region


#Region "Procedimentos geradores de comando padrão"

	''' <summary>
	''' Contém o padrão para inclusão de registros.
	''' </summary>
	''' <param name="conexao">Objeto de conexão com o banco de dados</param>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		' Declares every parameter the insert text expects; _incluir assigns values by these exact
		' names, so renaming one here needs the same change there and in the SQL text.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._consultarSQLInsert()
		Dim cmd As New SqlCommand(sqlComando, CType(conexao, SqlConnection))
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
		cmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@Ic_TransferenciaAutomatica", SqlDbType.Bit, 6, "Ic_TransferenciaAutomatica")
		' The builder types the factor as Decimal with size 15; the value assigned by _incluir is
		' passed through without rounding here.
		cmd.Parameters.Add("@Qt_FatorMultiplicacao", SqlDbType.Decimal, 15, "Qt_FatorMultiplicacao")
		Return cmd
	End Function

	''' <summary>
	''' Contém o padrão para atualização de registros.
	''' </summary>
	''' <param name="conexao">Objeto de conexão com o banco de dados</param>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		' Same parameter set as the insert builder; _alterar assigns values by these names, so the
		' two lists must stay aligned with the update text.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._consultarSQLUpdate()
		Dim cmd As New SqlCommand(sqlComando, CType(conexao, SqlConnection))
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
		cmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@Ic_TransferenciaAutomatica", SqlDbType.Bit, 6, "Ic_TransferenciaAutomatica")
		cmd.Parameters.Add("@Qt_FatorMultiplicacao", SqlDbType.Decimal, 15, "Qt_FatorMultiplicacao")
		Return cmd
	End Function

	''' <summary>
	''' Contém o padrão para exclusão registros.
	''' </summary>
	''' <param name="conexao">Objeto de conexão com o banco de dados</param>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
	   ByRef CdPessoaUsuaria As Integer,
	   ByRef CdProdutoBaixa As Integer,
	   ByRef CdProdutoEntrada As Integer) As Common.DbCommand
		' Only the three key parameters are declared; the key codes passed in are not used here,
		' and _excluir assigns the values.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._consultarSQLDelete()
		Dim cmd As New SqlCommand(sqlComando, CType(conexao, SqlConnection))
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
		cmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
		Return cmd
	End Function

	''' <summary>
	''' Contém o padrão para atualizão do checksum do registro.
	''' </summary>
	''' <param name="conexao">Objeto de conexão com o banco de dados</param>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		' Declares the three key parameters for the row checksum update, filled by
		' _atualizarCheckSumDeRegistroPAF with zero mapped to NULL.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim cmd As New SqlCommand(sqlComando, CType(conexao, SqlConnection))
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
		cmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
		Return cmd
	End Function

	''' <summary>
	''' Contém o padrão para atualizão do checksum da tabela.
	''' </summary>
	''' <param name="conexao">Objeto de conexão com o banco de dados</param>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		' The table checksum command has no parameters and is executed as built by
		' _atualizarCheckSumDeTabelaPAF.
		Dim sqlComando As String = ProdutoTransferenciaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim cmd As New SqlCommand(sqlComando, CType(conexao, SqlConnection))
		Return cmd
	End Function

#End Region

End Class
