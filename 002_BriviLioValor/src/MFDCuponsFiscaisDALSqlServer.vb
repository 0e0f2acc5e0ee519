' Stores and reads fiscal coupon records in SQL Server for the IMFDCuponsFiscaisDAL contract.
' Every SQL text comes from MFDCuponsFiscaisDALSQL and runs on the connection held by the caller's
' BancoDeDados. Query methods return an open DbDataReader or a scalar, while insert, update,
' delete and totalization run as non-queries. Insert and update follow one pattern: a private
' builder creates the command with named, typed parameters, then the interface method copies each
' MFDCuponsFiscaisBO property into them, mapping empty values to DBNull. Each SqlException is
' rethrown as ExecuteSqlException, and no state is kept between calls.
Imports BriviLio.Valor.Comum.Entidades.MFD
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Holds no fields; each call brings its own connection, which must be an open SqlConnection,
''' because every command casts BDados.Conexao to SqlConnection and a connection from a different
''' provider fails that cast.
''' </summary>
Public Class MFDCuponsFiscaisDALSqlServer
	Implements IMFDCuponsFiscaisDAL

#Region "Consultar"

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional contCOO As Integer = 0) As DbDataReader Implements IMFDCuponsFiscaisDAL._consultar

		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._consultarSQLSelect(contCOO)

		' _consultar: cria comando
		Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
		' _consultar: formata parâmetro
		If contCOO <> 0 Then
			With cmd
				.Parameters.Add("@contCOO", SqlDbType.Int)
				.Parameters("@contCOO").Value = contCOO
			End With
		End If

		' _consultar: executa SQL
		Try
			' ExecuteReader needs the connection to be open already; the SqlDataReader is returned
			' typed as its DbDataReader base, matching the interface signature.
			Dim dr As SqlDataReader
			dr = cmd.ExecuteReader()
			Return DirectCast(dr, DbDataReader)
		Catch ex As SqlException
			' Server errors are wrapped with a message built by ParaString.MergeSqlEParametro from
			' the command and the exception, and the original is kept as the inner exception;
			' other exceptions pass through.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Function

	''' <summary>
	''' Same reader pattern as _consultar, but the SQL from _consultarRecebimentoSQL has no
	''' parameters, so nothing is bound.
	''' </summary>
	Private Function _consultarRecebimento(ByRef BDados As BancoDeDados) As DbDataReader Implements IMFDCuponsFiscaisDAL._consultarRecebimento

		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._consultarRecebimentoSQL()

		' _consultarRecebimento: cria comando
		Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

		' _consultarRecebimento: executa SQL
		Try
			Dim dr As SqlDataReader
			dr = cmd.ExecuteReader()
			Return DirectCast(dr, DbDataReader)
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Function

	Private Function _obter(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As DbDataReader Implements IMFDCuponsFiscaisDAL._obter

		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._obterSQLSelect(contCOO)

		' _obter: cria comando
		Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
		' _obter: formata parâmetro
		If contCOO <> 0 Then
			With cmd
				.Parameters.Add("@contCOO", SqlDbType.Int)
				.Parameters("@contCOO").Value = contCOO
			End With
		End If

		' _obter: executa SQL
		Try
			Dim dr As SqlDataReader
			dr = cmd.ExecuteReader()
			Return DirectCast(dr, DbDataReader)
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Function

#End Region

#Region "Incluir"

	''' <summary>
	''' Inserts one coupon: it builds the insert command with all its parameters, fills each one
	''' from the business object, then runs it. The names used here must match those created in
	''' _consultarComandoIncluir, because indexing a parameter name that does not exist throws.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDCuponsFiscaisBO As MFDCuponsFiscaisBO) Implements IMFDCuponsFiscaisDAL._incluir

		Dim cmd = _consultarComandoIncluir(BDados.Conexao)

		' _incluir: formata parâmetro
		With MFDCuponsFiscaisBO
			' A property holding DBNull is sent as DBNull; any other value is sent unchanged.
			If Not IsDBNull(.Cancelado) Then
				cmd.Parameters("@Cancelado").Value = .Cancelado
			Else
				cmd.Parameters("@Cancelado").Value = Convert.DBNull
			End If
			' String fields are checked for Nothing instead: Nothing becomes DBNull, while an
			' empty string is still sent as a value.
			If Not .CNPJCPFConsumidor Is Nothing Then
				cmd.Parameters("@CNPJ_CPFConsumidor").Value = .CNPJCPFConsumidor
			Else
				cmd.Parameters("@CNPJ_CPFConsumidor").Value = Convert.DBNull
			End If
			If Not IsDBNull(.contCCF) Then
				cmd.Parameters("@contCCF").Value = .contCCF
			Else
				cmd.Parameters("@contCCF").Value = Convert.DBNull
			End If
			' contCOO uses zero as its empty marker, so 0 is stored as a null and 1234 is stored
			' as 1234.
			If .contCOO <> 0 Then
				cmd.Parameters("@contCOO").Value = .contCOO
			Else
				cmd.Parameters("@contCOO").Value = Convert.DBNull
			End If
			If Not IsDBNull(.contCRZ) Then
				cmd.Parameters("@contCRZ").Value = .contCRZ
			Else
				cmd.Parameters("@contCRZ").Value = Convert.DBNull
			End If
			If Not IsDBNull(.CupomAdicional) Then
				cmd.Parameters("@CupomAdicional").Value = .CupomAdicional
			Else
				cmd.Parameters("@CupomAdicional").Value = Convert.DBNull
			End If
			If Not IsDBNull(.DescontoISSDesabilitado) Then
				cmd.Parameters("@DescontoISSDesabilitado").Value = .DescontoISSDesabilitado
			Else
				cmd.Parameters("@DescontoISSDesabilitado").Value = Convert.DBNull
			End If
			If Not .Endereco Is Nothing Then
				cmd.Parameters("@Endereco").Value = .Endereco
			Else
				cmd.Parameters("@Endereco").Value = Convert.DBNull
			End If
			' For a Date, comparing with Nothing means comparing with the default Date value; only
			' that exact value is written as null.
			If .HoraInicio <> Nothing Then
				cmd.Parameters("@HoraInicio").Value = .HoraInicio
			Else
				cmd.Parameters("@HoraInicio").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not .Nome Is Nothing Then
				cmd.Parameters("@Nome").Value = .Nome
			Else
				cmd.Parameters("@Nome").Value = Convert.DBNull
			End If
			If Not IsDBNull(.SomaPgto) Then
				cmd.Parameters("@SomaPgto").Value = .SomaPgto
			Else
				cmd.Parameters("@SomaPgto").Value = Convert.DBNull
			End If
			If Not IsDBNull(.SubTotal) Then
				cmd.Parameters("@SubTotal").Value = .SubTotal
			Else
				cmd.Parameters("@SubTotal").Value = Convert.DBNull
			End If
			If Not .TextoSuplementar Is Nothing Then
				cmd.Parameters("@TextoSuplementar").Value = .TextoSuplementar
			Else
				cmd.Parameters("@TextoSuplementar").Value = Convert.DBNull
			End If
			If Not IsDBNull(.Total) Then
				cmd.Parameters("@Total").Value = .Total
			Else
				cmd.Parameters("@Total").Value = Convert.DBNull
			End If
			If Not IsDBNull(.Troco) Then
				cmd.Parameters("@Troco").Value = .Troco
			Else
				cmd.Parameters("@Troco").Value = Convert.DBNull
			End If
			If Not IsDBNull(.ValorAcrescimo) Then
				cmd.Parameters("@ValorAcrescimo").Value = .ValorAcrescimo
			Else
				cmd.Parameters("@ValorAcrescimo").Value = Convert.DBNull
			End If
			If Not IsDBNull(.ValorDesconto) Then
				cmd.Parameters("@ValorDesconto").Value = .ValorDesconto
			Else
				cmd.Parameters("@ValorDesconto").Value = Convert.DBNull
			End If
		End With

		' _incluir: executa SQL
		Try
			' The row count from ExecuteNonQuery is discarded, so a statement that affects no rows
			' raises nothing here.
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Sub

#End Region

#Region "Alterar"

	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDCuponsFiscaisBO As MFDCuponsFiscaisBO) Implements IMFDCuponsFiscaisDAL._alterar

		Dim cmd = _consultarComandoAtualizar(BDados.Conexao)

		With MFDCuponsFiscaisBO
			If Not IsDBNull(.Cancelado) Then
				cmd.Parameters("@Cancelado").Value = .Cancelado
			Else
				cmd.Parameters("@Cancelado").Value = Convert.DBNull
			End If
			If Not .CNPJCPFConsumidor Is Nothing Then
				cmd.Parameters("@CNPJ_CPFConsumidor").Value = .CNPJCPFConsumidor
			Else
				cmd.Parameters("@CNPJ_CPFConsumidor").Value = Convert.DBNull
			End If
			If Not IsDBNull(.contCCF) Then
				cmd.Parameters("@contCCF").Value = .contCCF
			Else
				cmd.Parameters("@contCCF").Value = Convert.DBNull
			End If
			' As in _incluir, a zero contCOO is sent as DBNull.
			If .contCOO <> 0 Then
				cmd.Parameters("@contCOO").Value = .contCOO
			Else
				cmd.Parameters("@contCOO").Value = Convert.DBNull
			End If
			If Not IsDBNull(.contCRZ) Then
				cmd.Parameters("@contCRZ").Value = .contCRZ
			Else
				cmd.Parameters("@contCRZ").Value = Convert.DBNull
			End If
			If Not IsDBNull(.CupomAdicional) Then
				cmd.Parameters("@CupomAdicional").Value = .CupomAdicional
			Else
				cmd.Parameters("@CupomAdicional").Value = Convert.DBNull
			End If
			If Not IsDBNull(.DescontoISSDesabilitado) Then
				cmd.Parameters("@DescontoISSDesabilitado").Value = .DescontoISSDesabilitado
			Else
				cmd.Parameters("@DescontoISSDesabilitado").Value = Convert.DBNull
			End If
			If Not .Endereco Is Nothing Then
				cmd.Parameters("@Endereco").Value = .Endereco
			Else
				cmd.Parameters("@Endereco").Value = Convert.DBNull
			End If
			If .HoraInicio <> Nothing Then
				cmd.Parameters("@HoraInicio").Value = .HoraInicio
			Else
				cmd.Parameters("@HoraInicio").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not .Nome Is Nothing Then
				cmd.Parameters("@Nome").Value = .Nome
			Else
				cmd.Parameters("@Nome").Value = Convert.DBNull
			End If
			If Not IsDBNull(.SomaPgto) Then
				cmd.Parameters("@SomaPgto").Value = .SomaPgto
			Else
				cmd.Parameters("@SomaPgto").Value = Convert.DBNull
			End If
			If Not IsDBNull(.SubTotal) Then
				cmd.Parameters("@SubTotal").Value = .SubTotal
			Else
				cmd.Parameters("@SubTotal").Value = Convert.DBNull
			End If
			If Not .TextoSuplementar Is Nothing Then
				cmd.Parameters("@TextoSuplementar").Value = .TextoSuplementar
			Else
				cmd.Parameters("@TextoSuplementar").Value = Convert.DBNull
			End If
			If Not IsDBNull(.Total) Then
				cmd.Parameters("@Total").Value = .Total
			Else
				cmd.Parameters("@Total").Value = Convert.DBNull
			End If
			If Not IsDBNull(.Troco) Then
				cmd.Parameters("@Troco").Value = .Troco
			Else
				cmd.Parameters("@Troco").Value = Convert.DBNull
			End If
			If Not IsDBNull(.ValorAcrescimo) Then
				cmd.Parameters("@ValorAcrescimo").Value = .ValorAcrescimo
			Else
				cmd.Parameters("@ValorAcrescimo").Value = Convert.DBNull
			End If
			If Not IsDBNull(.ValorDesconto) Then
				cmd.Parameters("@ValorDesconto").Value = .ValorDesconto
			Else
				cmd.Parameters("@ValorDesconto").Value = Convert.DBNull
			End If
		End With

		' _alterar: executa SQL
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Sub

#End Region

#Region "Excluir"

	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) Implements IMFDCuponsFiscaisDAL._excluir

		Dim cmd = _consultarComandoExcluir(BDados.Conexao, contCOO)

		cmd.Parameters("@contCOO").Value = contCOO

		' _excluir: executa SQL
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Sub

#End Region

#Region "Existe"

	Private Function _existe(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Boolean Implements IMFDCuponsFiscaisDAL._existe

		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._existeSQLSelect(contCOO)

		' _existe: cria comando
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		' _existe: formata parâmetro
		If contCOO <> 0 Then
			With cmd
				.Parameters.Add("@contCOO", SqlDbType.Int)
				.Parameters("@contCOO").Value = contCOO
			End With
		End If

		' _existe: executa SQL
		Try
			' ExecuteScalar gives the first column of the first row, or Nothing when there are no
			' rows. After conversion to String, VB compares Nothing as equal to String.Empty, so
			' no rows gives False and any non-empty text gives True.
			Dim Resultado As String = CType(cmd.ExecuteScalar, String)
			If Resultado <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

#End Region

#Region "ConsultarIdentificador"

	''' <summary>
	''' Returns the single value of the identifier query as an Integer; when the query yields no
	''' rows, ExecuteScalar returns Nothing, which CType turns into 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMFDCuponsFiscaisDAL._consultarIdentificador

		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._consultarSQLSelectIdentificador()

		' _consultarIdentificador: cria comando
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

		' _consultarIdentificador: executa SQL
		Try
			Return CType(cmd.ExecuteScalar, Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

#End Region

#Region "ObterNoCheckSum"

	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Integer Implements IMFDCuponsFiscaisDAL._obterNoCheckSum

		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._obterNoCheckSumSQLSelect(contCOO)

		' _obterNoCheckSum: cria comando
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
		' _obterNoCheckSum: formata parâmetro
		If contCOO <> 0 Then
			With cmd
				.Parameters.Add("@contCOO", SqlDbType.Int)
				.Parameters("@contCOO").Value = contCOO
			End With
		End If

		' _obterNoCheckSum: executa SQL
		Try
			' The first ExecuteScalar only tests for DBNull. When the value is not null, the query
			' runs a second time, and the returned Integer comes from that second run.
			If IsDBNull(cmd.ExecuteScalar()) Then
				Return 0
			Else
				Return CType(cmd.ExecuteScalar, Integer)
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Function


#End Region

#Region "Excluir"

	''' <summary>
	''' Parameterless overload of _excluir: it runs the text from _apagarTodosSQL with no parameters
	''' bound and ignores the row count.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IMFDCuponsFiscaisDAL._excluir
		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._apagarTodosSQL()
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#End Region

#Region "Totalizar Cupom Fiscal"

	Private Sub _totalizarCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal NoCupomFiscal As Integer, ByVal DtEmissao As Date) Implements IMFDCuponsFiscaisDAL._totalizarCupomFiscal
		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._totalizarCupomFiscalSql(CdPessoaUsuaria, NoImpressora, NoCupomFiscal, DtEmissao)
		Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

		' _totalizarCupomFiscal: formata parâmetro
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoImpressora <> 0 Then
			With cmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If
		If NoCupomFiscal <> 0 Then
			With cmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If DtEmissao <> Nothing Then
			With cmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#End Region

#Region "Protegidos"

	''' <summary>
	''' Builds the insert command with all 18 parameters declared and no values; _incluir fills them
	''' by name before running it. The last argument of each Add is a source-column name, which data
	''' adapters use and which the direct execution here does not.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._consultarSQLInsert()
		' _incluir: cria comando
		Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
		' _incluir: cria parâmetros
		With cmd
			.Parameters.Add("@Cancelado", SqlDbType.Bit, 6, "Cancelado")
			.Parameters.Add("@CNPJ_CPFConsumidor", SqlDbType.VarChar, 30, "CNPJ_CPFConsumidor")
			.Parameters.Add("@contCCF", SqlDbType.Int, 10, "contCCF")
			.Parameters.Add("@contCOO", SqlDbType.Int, 10, "contCOO")
			.Parameters.Add("@contCRZ", SqlDbType.Int, 10, "contCRZ")
			.Parameters.Add("@CupomAdicional", SqlDbType.Bit, 6, "CupomAdicional")
			.Parameters.Add("@DescontoISSDesabilitado", SqlDbType.Bit, 6, "DescontoISSDesabilitado")
			.Parameters.Add("@Endereco", SqlDbType.VarChar, 80, "Endereco")
			.Parameters.Add("@HoraInicio", SqlDbType.DateTime, 10, "HoraInicio")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@Nome", SqlDbType.VarChar, 30, "Nome")
			.Parameters.Add("@SomaPgto", SqlDbType.Decimal, 15, "SomaPgto")
			.Parameters.Add("@SubTotal", SqlDbType.Decimal, 15, "SubTotal")
			' Size -1 declares VarChar(max), so TextoSuplementar has no length limit here, while
			' the other VarChar sizes (30 and 80) limit how many characters are sent.
			.Parameters.Add("@TextoSuplementar", SqlDbType.VarChar, -1, "TextoSuplementar")
			.Parameters.Add("@Total", SqlDbType.Decimal, 15, "Total")
			.Parameters.Add("@Troco", SqlDbType.Decimal, 15, "Troco")
			.Parameters.Add("@ValorAcrescimo", SqlDbType.Decimal, 15, "ValorAcrescimo")
			.Parameters.Add("@ValorDesconto", SqlDbType.Decimal, 15, "ValorDesconto")
		End With

		Return cmd
	End Function

	''' <summary>
	''' Declares the same 18 parameters as _consultarComandoIncluir, but on the update text; these
	''' declarations and the value-filling code in _alterar must be changed together.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._consultarSQLUpdate()
		' _alterar: cria comando
		Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
		' _alterar: cria parâmetros
		With cmd
			.Parameters.Add("@Cancelado", SqlDbType.Bit, 6, "Cancelado")
			.Parameters.Add("@CNPJ_CPFConsumidor", SqlDbType.VarChar, 30, "CNPJ_CPFConsumidor")
			.Parameters.Add("@contCCF", SqlDbType.Int, 10, "contCCF")
			.Parameters.Add("@contCOO", SqlDbType.Int, 10, "contCOO")
			.Parameters.Add("@contCRZ", SqlDbType.Int, 10, "contCRZ")
			.Parameters.Add("@CupomAdicional", SqlDbType.Bit, 6, "CupomAdicional")
			.Parameters.Add("@DescontoISSDesabilitado", SqlDbType.Bit, 6, "DescontoISSDesabilitado")
			.Parameters.Add("@Endereco", SqlDbType.VarChar, 80, "Endereco")
			.Parameters.Add("@HoraInicio", SqlDbType.DateTime, 10, "HoraInicio")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@Nome", SqlDbType.VarChar, 30, "Nome")
			.Parameters.Add("@SomaPgto", SqlDbType.Decimal, 15, "SomaPgto")
			.Parameters.Add("@SubTotal", SqlDbType.Decimal, 15, "SubTotal")
			.Parameters.Add("@TextoSuplementar", SqlDbType.VarChar, -1, "TextoSuplementar")
			.Parameters.Add("@Total", SqlDbType.Decimal, 15, "Total")
			.Parameters.Add("@Troco", SqlDbType.Decimal, 15, "Troco")
			.Parameters.Add("@ValorAcrescimo", SqlDbType.Decimal, 15, "ValorAcrescimo")
			.Parameters.Add("@ValorDesconto", SqlDbType.Decimal, 15, "ValorDesconto")
		End With

		Return cmd
	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef contCOO As Integer) As DbCommand
		Dim sql As String
		sql = MFDCuponsFiscaisDALSQL._consultarSQLDelete()
		' _excluir: cria comando
		Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
		' _excluir: cria parâmetros
		With cmd
			.Parameters.Add("@contCOO", SqlDbType.Int, 10, "contCOO")
		End With

		Return cmd
	End Function

#End Region

End Class
