' Implements the SQL Server side of IVendaCartaoPorCupomFiscalDAL for rows identified by six key
' values: CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal and NoImpressora. Read
' methods take their SQL text from VendaCartaoPorCupomFiscalDALSQL, bind only the keys that differ
' from their type's default, and run on BDados.Conexao, returning a reader, a flag or a scalar.
' Write methods get a parameter set from the helper functions at the bottom and fill it from a
' VendaCartaoPorCupomFiscalBO, turning default values into DBNull. Each SqlException is rewrapped
' as ExecuteSqlException with a message built by ParaString.MergeSqlEParametro. No method opens or
' closes the connection, so it must already be usable when any of them is called.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Public Class VendaCartaoPorCupomFiscalDALSqlServer
	Implements IVendaCartaoPorCupomFiscalDAL

#Region " Métodos de acesso ao banco de dados "


#Region " _consultar "
	''' <summary>
	''' Returns an open reader over the rows matching whichever keys are supplied. The caller owns
	''' the reader and must close it before this connection can run another command.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados _
	, Optional ByVal CdCartao As Integer = Nothing _
	, Optional ByVal CdPessoaUsuaria As Integer = Nothing _
	, Optional ByVal CdTipoCartao As Integer = Nothing _
	, Optional ByVal DtEmissao As Date = #12:00:00 AM# _
 , Optional ByVal NoCupomFiscal As Integer = Nothing _
 , Optional ByVal NoImpressora As Byte = Nothing _
	) As Data.Common.DbDataReader Implements IVendaCartaoPorCupomFiscalDAL._consultar

		' The same six values decide both the text returned by the builder and which parameters
		' are bound below, so the two must stay in step. A name used in the text but not bound
		' here fails at execution.
		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._consultarSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

		' VB compares a value type with Nothing against its default. A key is therefore treated as
		' absent when it is 0, or, for DtEmissao, the minimum Date, which is also the Optional
		' default above. Example: CdCartao = 0 adds no @CdCartao, while CdCartao = 15 binds 15.
		If CdCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdCartao", SqlDbType.Int)
				.Parameters("@CdCartao").Value = CdCartao
			End With
		End If
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If
		' Bound as SqlDbType.DateTime, whose SQL Server range begins in the year 1753. A
		' non-default date earlier than that fails when the command runs.
		If DtEmissao <> Nothing Then
			With cmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> Nothing Then
			With cmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		' NoImpressora is a Byte (0 to 255) but is bound as SqlDbType.Int; the widening loses
		' nothing. A printer number of 0 counts as absent, like the other keys.
		If NoImpressora <> Nothing Then
			With cmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			Return cmd.ExecuteReader
		Catch ex As SqlException
			' SQL errors are rewrapped with the command text and parameters merged into the
			' message, and the original SqlException is kept as the inner exception. Any other
			' exception is rethrown as it is.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region
#Region " _obter "
	''' <summary>
	''' Same conditional binding and returned reader as _consultar, but every key is required by the
	''' signature and the text comes from _obterSQLSelect. A key passed as 0 or as the minimum Date
	''' still goes unbound. The ByRef arguments are only read here.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados _
		, ByRef CdCartao As Integer _
		, ByRef CdPessoaUsuaria As Integer _
		, ByRef CdTipoCartao As Integer _
		, ByRef DtEmissao As Date _
		, ByRef NoCupomFiscal As Integer _
		, ByRef NoImpressora As Byte _
	) As Data.Common.DbDataReader Implements IVendaCartaoPorCupomFiscalDAL._obter

		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._obterSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

		If CdCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdCartao", SqlDbType.Int)
				.Parameters("@CdCartao").Value = CdCartao
			End With
		End If
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If
		If DtEmissao <> Nothing Then
			With cmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> Nothing Then
			With cmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If NoImpressora <> Nothing Then
			With cmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			Return cmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region

#Region " _incluir "
	''' <summary>
	''' Inserts one row from the business object. Fields are copied into the nine parameters that
	''' _consultarComandoIncluir declared by name, so a name used below but not declared there makes
	''' the collection indexer throw.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados _
		, ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO _
	) Implements IVendaCartaoPorCupomFiscalDAL._incluir

		Dim cmd As Data.Common.DbCommand
		cmd = _consultarComandoIncluir(BDados.Conexao)

		With VendaCartaoPorCupomFiscalBO
			' Numeric and Date fields at their default (0 or the minimum Date) are written as NULL
			' rather than as the value itself. Example: NoCupomFiscal = 0 stores NULL, while
			' NoCupomFiscal = 123 stores 123.
			If .CdCartao <> Nothing Then
				cmd.Parameters("@Cd_Cartao").Value = .CdCartao
			Else
				cmd.Parameters("@Cd_Cartao").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> Nothing Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoCartao <> Nothing Then
				cmd.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				cmd.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
			If .DtAprovacao <> Nothing Then
				cmd.Parameters("@Dt_Aprovacao").Value = .DtAprovacao
			Else
				cmd.Parameters("@Dt_Aprovacao").Value = Convert.DBNull
			End If
			If .DtEmissao <> Nothing Then
				cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
			Else
				cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
			End If
			' The two flags are tested with IsDBNull instead of Nothing. A False flag is therefore
			' sent as bit 0, and only a DBNull value becomes NULL.
			If Not IsDBNull(.IcAprovado) Then
				cmd.Parameters("@Ic_Aprovado").Value = .IcAprovado
			Else
				cmd.Parameters("@Ic_Aprovado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NoCupomFiscal <> Nothing Then
				cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			Else
				cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			End If
			If .NoImpressora <> Nothing Then
				cmd.Parameters("@No_Impressora").Value = .NoImpressora
			Else
				cmd.Parameters("@No_Impressora").Value = Convert.DBNull
			End If
		End With

		' The affected-row count from ExecuteNonQuery is discarded, so a statement that affects no
		' rows raises nothing here.
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region " _alterar "
	''' <summary>
	''' Updates a row with the same field-to-parameter mapping as _incluir, using the parameter set
	''' from _consultarComandoAtualizar. Which row changes is decided by the text from
	''' _consultarSQLUpdate, matched against these same parameters.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados _
	, ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO _
) Implements IVendaCartaoPorCupomFiscalDAL._alterar

		Dim cmd As Data.Common.DbCommand
		cmd = _consultarComandoAtualizar(BDados.Conexao)

		' As in _incluir, default numbers and dates become NULL, and the two flags become NULL
		' only when they hold DBNull. A key field left at 0 is therefore sent as NULL.
		With VendaCartaoPorCupomFiscalBO
			If .CdCartao <> Nothing Then
				cmd.Parameters("@Cd_Cartao").Value = .CdCartao
			Else
				cmd.Parameters("@Cd_Cartao").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> Nothing Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoCartao <> Nothing Then
				cmd.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				cmd.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
			If .DtAprovacao <> Nothing Then
				cmd.Parameters("@Dt_Aprovacao").Value = .DtAprovacao
			Else
				cmd.Parameters("@Dt_Aprovacao").Value = Convert.DBNull
			End If
			If .DtEmissao <> Nothing Then
				cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
			Else
				cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcAprovado) Then
				cmd.Parameters("@Ic_Aprovado").Value = .IcAprovado
			Else
				cmd.Parameters("@Ic_Aprovado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NoCupomFiscal <> Nothing Then
				cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			Else
				cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			End If
			If .NoImpressora <> Nothing Then
				cmd.Parameters("@No_Impressora").Value = .NoImpressora
			Else
				cmd.Parameters("@No_Impressora").Value = Convert.DBNull
			End If
		End With

		Try
			' As with the insert, an update that matches no row is not reported to the caller.
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region " _excluir "
	''' <summary>
	''' Deletes the rows matched by the DELETE text from _consultarSQLDelete, bound to the six key
	''' values passed in.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados _
		, ByRef CdCartao As Integer _
		, ByRef CdPessoaUsuaria As Integer _
		, ByRef CdTipoCartao As Integer _
		, ByRef DtEmissao As Date _
		, ByRef NoCupomFiscal As Integer _
		, ByRef NoImpressora As Byte _
	) Implements IVendaCartaoPorCupomFiscalDAL._excluir

		Dim cmd As Data.Common.DbCommand
		' The helper returns the command with its six parameters declared but empty; their values
		' are assigned in the lines below.
		cmd = _consultarComandoExcluir(BDados.Conexao, CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)

		' Every key is bound unconditionally here. A value of 0 or the minimum Date is sent as
		' that literal value, not omitted as in the read methods and not turned into NULL as in
		' the write methods.
		cmd.Parameters("@Cd_Cartao").Value = CdCartao
		cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		cmd.Parameters("@Cd_TipoCartao").Value = CdTipoCartao
		cmd.Parameters("@Dt_Emissao").Value = DtEmissao
		cmd.Parameters("@No_CupomFiscal").Value = NoCupomFiscal
		cmd.Parameters("@No_Impressora").Value = NoImpressora


		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
#End Region

#Region " _existe "
	''' <summary>
	''' Reports whether the key matches a row. It uses the same conditional binding as _consultar,
	''' so keys at their default value are left unbound.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados _
		, ByRef CdCartao As Integer _
		, ByRef CdPessoaUsuaria As Integer _
		, ByRef CdTipoCartao As Integer _
		, ByRef DtEmissao As Date _
		, ByRef NoCupomFiscal As Integer _
		, ByRef NoImpressora As Byte _
	) As Boolean Implements IVendaCartaoPorCupomFiscalDAL._existe

		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._existeSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)
		' i is a String and receives the Object from ExecuteScalar through VB's implicit
		' conversion. The test below therefore works on the text of the first column of the first
		' row.
		Dim i As String

		If CdCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdCartao", SqlDbType.Int)
				.Parameters("@CdCartao").Value = CdCartao
			End With
		End If
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If
		If DtEmissao <> Nothing Then
			With cmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> Nothing Then
			With cmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If NoImpressora <> Nothing Then
			With cmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			i = cmd.ExecuteScalar()
			' With no row, ExecuteScalar yields Nothing, and VB's string comparison treats Nothing
			' as equal to String.Empty, giving False. A returned 1 becomes "1" and gives True.
			If i <> String.Empty Then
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

#Region " _consultarIdentificador "
	''' <summary>
	''' Runs the identifier query with no parameters and converts the single scalar to Integer
	''' implicitly. When no row comes back, Nothing converts to 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IVendaCartaoPorCupomFiscalDAL._consultarIdentificador

		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._consultarSQLSelectIdentificador()
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

		Try
			Return cmd.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region
#Region " _obterNoCheckSum "
	''' <summary>
	''' Reads the stored checksum for one key, binding keys conditionally as _consultar does. It
	''' returns 0 when the query yields DBNull.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
		, ByRef CdCartao As Integer _
		, ByRef CdPessoaUsuaria As Integer _
		, ByRef CdTipoCartao As Integer _
		, ByRef DtEmissao As Date _
		, ByRef NoCupomFiscal As Integer _
		, ByRef NoImpressora As Byte _
	) As Integer Implements IVendaCartaoPorCupomFiscalDAL._obterNoCheckSum

		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._obterNoCheckSumSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

		If CdCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdCartao", SqlDbType.Int)
				.Parameters("@CdCartao").Value = CdCartao
			End With
		End If
		If CdPessoaUsuaria <> Nothing Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCartao <> Nothing Then
			With cmd
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If
		If DtEmissao <> Nothing Then
			With cmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> Nothing Then
			With cmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If NoImpressora <> Nothing Then
			With cmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			' The query is executed twice: the first run only tests for DBNull, and a second run
			' supplies the value that is returned. With no row the result is Nothing rather than
			' DBNull; that case falls through and also converts to 0.
			If IsDBNull(cmd.ExecuteScalar) Then
				Return 0
			End If
			Return cmd.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region
#Region " _atualizarCheckSumDeRegistroPAF "
	''' <summary>
	''' Recomputes the stored checksum of one row through the statement from
	''' _selectUpDateCheckSumDeRegistroPAFSQL. Only the six key fields of the business object are
	''' bound.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
	, ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO _
) Implements IVendaCartaoPorCupomFiscalDAL._atualizarCheckSumDeRegistroPAF

		Dim cmd As Data.Common.DbCommand
		cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		' Default key values become NULL here, as in _incluir, and not literal values as in
		' _excluir.
		With VendaCartaoPorCupomFiscalBO
			If .CdCartao <> Nothing Then
				cmd.Parameters("@Cd_Cartao").Value = .CdCartao
			Else
				cmd.Parameters("@Cd_Cartao").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> Nothing Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoCartao <> Nothing Then
				cmd.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				cmd.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
			If .DtEmissao <> Nothing Then
				cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
			Else
				cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
			End If
			If .NoCupomFiscal <> Nothing Then
				cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			Else
				cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			End If
			If .NoImpressora <> Nothing Then
				cmd.Parameters("@No_Impressora").Value = .NoImpressora
			Else
				cmd.Parameters("@No_Impressora").Value = Convert.DBNull
			End If
		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region
#Region " _atualizarCheckSumDeTabelaPAF "
	''' <summary>
	''' Runs the table-level checksum statement with no parameters. It takes no key, so which rows
	''' it covers is set entirely by the SQL text.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IVendaCartaoPorCupomFiscalDAL._atualizarCheckSumDeTabelaPAF
		Dim cmd As Data.Common.DbCommand
		cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region
#Region " _validarCheckSumDeTabelaPAF "
	''' <summary>
	''' Validates the table checksum: the result is True only when the scalar compares equal to 0.
	''' Example: a result of 0 gives True and 3 gives False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IVendaCartaoPorCupomFiscalDAL._validarCheckSumDeTabelaPAF

		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)
		Dim Retorno As Boolean = False
		Try
			' The Object from ExecuteScalar is compared with 0 through VB's late-bound comparison,
			' so a numeric result of any integer type is accepted.
			If cmd.ExecuteScalar = 0 Then
				Retorno = True
			End If
			Return Retorno
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region
#Region " _validarCheckSumDeRegistroPAF "
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
		, ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO _
	) As Boolean Implements IVendaCartaoPorCupomFiscalDAL._validarCheckSumDeRegistroPAF
		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)
		Dim Retorno As Boolean
		With cmd
			' Size and source column are passed as in the helper functions. Neither limits the Int
			' and DateTime values bound here.
			.Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
			.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
			.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
			.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		End With
		' Default keys become NULL exactly as in _atualizarCheckSumDeRegistroPAF, so both
		' row-checksum methods bind the same values for the same business object.
		With VendaCartaoPorCupomFiscalBO
			If .CdCartao <> Nothing Then
				cmd.Parameters("@Cd_Cartao").Value = .CdCartao
			Else
				cmd.Parameters("@Cd_Cartao").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> Nothing Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoCartao <> Nothing Then
				cmd.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				cmd.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
			If .DtEmissao <> Nothing Then
				cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
			Else
				cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
			End If
			If .NoCupomFiscal <> Nothing Then
				cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			Else
				cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			End If
			If .NoImpressora <> Nothing Then
				cmd.Parameters("@No_Impressora").Value = .NoImpressora
			Else
				cmd.Parameters("@No_Impressora").Value = Convert.DBNull
			End If
		End With

		Try
			' Retorno starts False and becomes True only when the scalar equals 0, mirroring
			' _validarCheckSumDeTabelaPAF.
			If cmd.ExecuteScalar = 0 Then
				Retorno = True
			End If
			Return Retorno
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region
#End Region

	#Region " Métodos auxiliares "
	''' <summary>
	''' Builds the INSERT command and declares its nine parameters without values. _incluir assigns
	''' them by these exact names, so renaming one here needs the same change there.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._consultarSQLInsert()
        Dim cmd As SqlCommand = New SqlCommand(Sql, conexao)


        With cmd
            ' Parameters.Add takes a name, type, size and source column. The size does not
            ' constrain fixed-length types such as Int, Bit and DateTime, and the source column
            ' matters only when the command is used with a data adapter.
            .Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
            .Parameters.Add("@Dt_Aprovacao", SqlDbType.DateTime, 10, "Dt_Aprovacao")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            ' Both flags are declared as Bit. _incluir sends either the flag's own value or DBNull
            ' into these two parameters.
            .Parameters.Add("@Ic_Aprovado", SqlDbType.Bit, 6, "Ic_Aprovado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same nine parameters as _consultarComandoIncluir, for the UPDATE text. _alterar
    ''' fills the same names as _incluir, so the two lists must stay identical.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._consultarSQLUpdate()
        Dim cmd As SqlCommand = New SqlCommand(Sql, conexao)

        With cmd
            .Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
            .Parameters.Add("@Dt_Aprovacao", SqlDbType.DateTime, 10, "Dt_Aprovacao")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Ic_Aprovado", SqlDbType.Bit, 6, "Ic_Aprovado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the six key parameters for the DELETE text. _excluir then sets their values by
    ''' these names.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection _
											   , ByRef CdCartao As Integer _
											   , ByRef CdPessoaUsuaria As Integer _
											   , ByRef CdTipoCartao As Integer _
											   , ByRef DtEmissao As Date _
											   , ByRef NoCupomFiscal As Integer _
											   , ByRef NoImpressora As Byte _
											   ) As Data.Common.DbCommand
		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._consultarSQLDelete()
		Dim cmd As SqlCommand = New SqlCommand(Sql, conexao)

		With cmd
			.Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
			.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
			.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
			.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		End With

		Return cmd
	End Function
	''' <summary>
	''' Declares the six key parameters for the row checksum update run by
	''' _atualizarCheckSumDeRegistroPAF. The names must match the ones that method fills.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim cmd As SqlCommand = New SqlCommand(Sql, conexao)

		With cmd
			.Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
			.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
			.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
			.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		End With

		Return cmd
	End Function
	''' <summary>
	''' Returns the command for the table checksum update used by _atualizarCheckSumDeTabelaPAF. It
	''' has no parameters, since that statement takes no key.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
		Dim Sql As String = VendaCartaoPorCupomFiscalDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Return New SqlCommand(Sql, conexao)
	End Function

#End Region

End Class
