' Reads and writes person history rows in SQL Server by running statements whose text comes from
' HistoricoPessoaDALSQL, implementing IHistoricoPessoaDAL. Every method builds a SqlCommand on the
' SqlConnection held by BancoDeDados.Conexao. Insert and update first get a command with its
' parameter list from a private builder, then copy each HistoricoPessoaBO property into the
' matching parameter. The reader, scalar and non-query methods run the statement directly. A
' SqlException is always rewrapped as ExecuteSqlException with a message from
' ParaString.MergeSqlEParametro, while any other exception is rethrown.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' BDados.Conexao must hold a SqlConnection, since each method casts it with CType, which throws
''' InvalidCastException for any other DbConnection. SqlClient also requires the connection to be
''' open before any command here executes.
''' </summary>
Public Class HistoricoPessoaDALSqlServer
	Implements IHistoricoPessoaDAL

	''' <summary>
	''' Returns the reader for the consultation select still open on the caller's connection. The
	''' caller consumes and closes it. Until then, SqlClient will not run another command on that
	''' connection unless multiple active result sets are enabled.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IHistoricoPessoaDAL._consultar
		Dim declaracaoSQL As String = HistoricoPessoaDALSQL._consultarSQLSelect()
		Dim Comando As New SqlCommand(declaracaoSQL, CType(BDados.Conexao, SqlConnection))
		Try
			Return Comando.ExecuteReader()
		Catch e As SqlException
			' The merged text combines the command with the SQL error, and e stays as the inner
			' exception, so callers can catch ExecuteSqlException alone for database failures.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Works like _consultar but uses the obter select. The same ownership rule for the open reader
	''' applies.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IHistoricoPessoaDAL._obter
		Dim declaracaoSQL As String = HistoricoPessoaDALSQL._obterSQLSelect()
		Dim Comando As New SqlCommand(declaracaoSQL, CType(BDados.Conexao, SqlConnection))
		Try
			Return Comando.ExecuteReader()
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Fills the insert command's parameters from the BO and executes it once. Each parameter name
	''' used below must match one added in _consultarComandoIncluir, because SqlParameterCollection
	''' throws IndexOutOfRangeException for an unknown name.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO) Implements IHistoricoPessoaDAL._incluir
		Dim Comando As System.Data.Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
		With HistoricoPessoaBO
			' In VB, "= Nothing" compares against the type's default value, not only a null
			' reference. A default value, such as 0 for a number or an empty string for text, is
			' therefore stored as NULL. For example, CdBairro = 0 sends DBNull.
			If Not .CdBairro = Nothing Then
				Comando.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
				Comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
			End If

			If Not .CdBairroCob = Nothing Then
				Comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob
			Else
				Comando.Parameters("@Cd_BairroCob").Value = Convert.DBNull
			End If

			' "Is Nothing" tests only for a null reference. An empty string here is sent as an
			' empty string, not as NULL, unlike the "= Nothing" checks above.
			If Not .CdCgcCpf Is Nothing Then
				Comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
				Comando.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
			End If

			If Not .CdCidade = Nothing Then
				Comando.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
				Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
			End If

			If Not .CdCidadeCob = Nothing Then
				Comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
			Else
				Comando.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
			End If

			If Not .CdEp Is Nothing Then
				Comando.Parameters("@Cd_Ep").Value = .CdEp
			Else
				Comando.Parameters("@Cd_Ep").Value = Convert.DBNull
			End If

			If Not .CdEpCob Is Nothing Then
				Comando.Parameters("@Cd_EpCob").Value = .CdEpCob
			Else
				Comando.Parameters("@Cd_EpCob").Value = Convert.DBNull
			End If

			If Not .CdIEstRg Is Nothing Then
				Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
				Comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
			End If

			If Not .CdIMunicipal Is Nothing Then
				Comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
			Else
				Comando.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
			End If

			If Not .CdPessoa = Nothing Then
				Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			If Not .CdTelefone Is Nothing Then
				Comando.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
				Comando.Parameters("@Cd_Telefone").Value = Convert.DBNull
			End If

			If Not .CdTipoLogradouro = Nothing Then
				Comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
				Comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
			End If

			If Not .CdUF = Nothing Then
				Comando.Parameters("@Cd_UF").Value = .CdUF
			Else
				Comando.Parameters("@Cd_UF").Value = Convert.DBNull
			End If

			If Not .CdUfCob = Nothing Then
				Comando.Parameters("@Cd_UfCob").Value = .CdUfCob
			Else
				Comando.Parameters("@Cd_UfCob").Value = Convert.DBNull
			End If

			If Not .DsComplemento Is Nothing Then
				Comando.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
				Comando.Parameters("@Ds_Complemento").Value = Convert.DBNull
			End If

			If Not .DsComplementoCob Is Nothing Then
				Comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
			Else
				Comando.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
			End If

			If Not .DtAlteracao = Nothing Then
				Comando.Parameters("@Dt_Alteracao").Value = .DtAlteracao
			Else
				Comando.Parameters("@Dt_Alteracao").Value = Convert.DBNull
			End If

			If Not .DtFundNasc = Nothing Then
				Comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
				Comando.Parameters("@Dt_FundNasc").Value = Convert.DBNull
			End If

			If Not .DtInclusao = Nothing Then
				Comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
				Comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
			End If

			' This property becomes NULL only when it holds DBNull.Value. Any other value,
			' including 0 or False, is passed through unchanged.
			If Not IsDBNull(.FlIssRetido) Then
				Comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido
			Else
				Comando.Parameters("@Fl_IssRetido").Value = Convert.DBNull
			End If

			If Not .NmFantasia Is Nothing Then
				Comando.Parameters("@Nm_Fantasia").Value = .NmFantasia
			Else
				Comando.Parameters("@Nm_Fantasia").Value = Convert.DBNull
			End If

			If Not .NmFiliacao Is Nothing Then
				Comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
				Comando.Parameters("@Nm_Filiacao").Value = Convert.DBNull
			End If

			If Not .NmLogradouro Is Nothing Then
				Comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
				Comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
			End If

			If Not .NmPessoa Is Nothing Then
				Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
				Comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoImovel) Then
				Comando.Parameters("@No_Imovel").Value = .NoImovel
			Else
				Comando.Parameters("@No_Imovel").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoImovelCob) Then
				Comando.Parameters("@No_ImovelCob").Value = .NoImovelCob
			Else
				Comando.Parameters("@No_ImovelCob").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoTipoPessoa) Then
				Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
				Comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
			End If

		End With
		' A failed insert, such as a constraint violation, arrives as SqlException and leaves
		' through the ExecuteSqlException wrapper with the parameter-merged message.
		Try
			Comando.ExecuteNonQuery()
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Sub

	''' <summary>
	''' Performs the same property-to-parameter mapping as _incluir, but on the update command from
	''' _consultarComandoAtualizar. A change to one mapping must be repeated in the other and in
	''' both builders, or the statements will diverge.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO) Implements IHistoricoPessoaDAL._alterar
		Dim Comando As System.Data.Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
		With HistoricoPessoaBO
			' The same null rules as in _incluir apply: "= Nothing" fields send NULL for default
			' values, "Is Nothing" fields only for null references, and IsDBNull fields only for
			' DBNull.Value.
			If Not .CdBairro = Nothing Then
				Comando.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
				Comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
			End If

			If Not .CdBairroCob = Nothing Then
				Comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob
			Else
				Comando.Parameters("@Cd_BairroCob").Value = Convert.DBNull
			End If

			If Not .CdCgcCpf Is Nothing Then
				Comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
				Comando.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
			End If

			If Not .CdCidade = Nothing Then
				Comando.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
				Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
			End If

			If Not .CdCidadeCob = Nothing Then
				Comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
			Else
				Comando.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
			End If

			If Not .CdEp Is Nothing Then
				Comando.Parameters("@Cd_Ep").Value = .CdEp
			Else
				Comando.Parameters("@Cd_Ep").Value = Convert.DBNull
			End If

			If Not .CdEpCob Is Nothing Then
				Comando.Parameters("@Cd_EpCob").Value = .CdEpCob
			Else
				Comando.Parameters("@Cd_EpCob").Value = Convert.DBNull
			End If

			If Not .CdIEstRg Is Nothing Then
				Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
				Comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
			End If

			If Not .CdIMunicipal Is Nothing Then
				Comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
			Else
				Comando.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
			End If

			If Not .CdPessoa = Nothing Then
				Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			If Not .CdTelefone Is Nothing Then
				Comando.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
				Comando.Parameters("@Cd_Telefone").Value = Convert.DBNull
			End If

			If Not .CdTipoLogradouro = Nothing Then
				Comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
				Comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
			End If

			If Not .CdUF = Nothing Then
				Comando.Parameters("@Cd_UF").Value = .CdUF
			Else
				Comando.Parameters("@Cd_UF").Value = Convert.DBNull
			End If

			If Not .CdUfCob = Nothing Then
				Comando.Parameters("@Cd_UfCob").Value = .CdUfCob
			Else
				Comando.Parameters("@Cd_UfCob").Value = Convert.DBNull
			End If

			If Not .DsComplemento Is Nothing Then
				Comando.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
				Comando.Parameters("@Ds_Complemento").Value = Convert.DBNull
			End If

			If Not .DsComplementoCob Is Nothing Then
				Comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
			Else
				Comando.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
			End If

			If Not .DtAlteracao = Nothing Then
				Comando.Parameters("@Dt_Alteracao").Value = .DtAlteracao
			Else
				Comando.Parameters("@Dt_Alteracao").Value = Convert.DBNull
			End If

			If Not .DtFundNasc = Nothing Then
				Comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
				Comando.Parameters("@Dt_FundNasc").Value = Convert.DBNull
			End If

			If Not .DtInclusao = Nothing Then
				Comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
				Comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
			End If

			If Not IsDBNull(.FlIssRetido) Then
				Comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido
			Else
				Comando.Parameters("@Fl_IssRetido").Value = Convert.DBNull
			End If

			If Not .NmFantasia Is Nothing Then
				Comando.Parameters("@Nm_Fantasia").Value = .NmFantasia
			Else
				Comando.Parameters("@Nm_Fantasia").Value = Convert.DBNull
			End If

			If Not .NmFiliacao Is Nothing Then
				Comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
				Comando.Parameters("@Nm_Filiacao").Value = Convert.DBNull
			End If

			If Not .NmLogradouro Is Nothing Then
				Comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
				Comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
			End If

			If Not .NmPessoa Is Nothing Then
				Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
				Comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoImovel) Then
				Comando.Parameters("@No_Imovel").Value = .NoImovel
			Else
				Comando.Parameters("@No_Imovel").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoImovelCob) Then
				Comando.Parameters("@No_ImovelCob").Value = .NoImovelCob
			Else
				Comando.Parameters("@No_ImovelCob").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoTipoPessoa) Then
				Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
				Comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
			End If

		End With
		Try
			Comando.ExecuteNonQuery()
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Sub

	''' <summary>
	''' Runs the delete statement without binding any parameters. The rows it removes are decided
	''' entirely by the SQL text from HistoricoPessoaDALSQL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IHistoricoPessoaDAL._excluir
		Dim Comando As System.Data.Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao)
		Try
			Comando.ExecuteNonQuery()
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Sub

	''' <summary>
	''' Reports whether the existence select returns non-empty text in its first column of the first
	''' row.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IHistoricoPessoaDAL._existe
		Dim comandoSQL As String = HistoricoPessoaDALSQL._existeSQLSelect()
		Dim Comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
		Try
			' ExecuteScalar yields Nothing when there is no row. Assigning that to a String keeps
			' Nothing.
			Dim nome As String = Comando.ExecuteScalar()
			' VB string comparison treats Nothing as equal to String.Empty. So no row gives False,
			' an empty string gives False, and any other text gives True.
			If Not nome = String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Returns the scalar from the identifier select as an Integer. CInt turns Nothing, meaning no
	''' row, into 0, and throws InvalidCastException for a NULL column.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IHistoricoPessoaDAL._consultarIdentificador
		Dim declaracaoSQL As String = HistoricoPessoaDALSQL._consultarSQLSelectIdentificador()
		Dim Comando As New SqlCommand(declaracaoSQL, CType(BDados.Conexao, SqlConnection))
		Try
			Return CInt(Comando.ExecuteScalar())
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Returns the stored checksum, mapping a NULL result to 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IHistoricoPessoaDAL._obterNoCheckSum
		Dim declaracaoSQL As String = HistoricoPessoaDALSQL._obterNoCheckSumSQLSelect()
		Dim Comando As New SqlCommand(declaracaoSQL, CType(BDados.Conexao, SqlConnection))
		Try
			' The scalar query runs here for the NULL test, then runs again on the next branch to
			' read the value, so each non-null call makes two round trips.
			If IsDBNull(Comando.ExecuteScalar()) Then
				Return 0
			Else
				Return CInt(Comando.ExecuteScalar())
			End If
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Executes the record checksum update statement. No BO properties are bound to the command, so
	''' the statement runs exactly as HistoricoPessoaDALSQL supplies it.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO) Implements IHistoricoPessoaDAL._atualizarCheckSumDeRegistroPAF
		Dim Comando As System.Data.Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With HistoricoPessoaBO
		End With
		Try
			Comando.ExecuteNonQuery()
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Sub

	''' <summary>
	''' Executes the table checksum update command built by
	''' _obterComandoAtualizarCheckSumDeTabelaPAF, with no parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IHistoricoPessoaDAL._atualizarCheckSumDeTabelaPAF
		Dim Comando As System.Data.Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		Try
			Comando.ExecuteNonQuery()
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Sub

	''' <summary>
	''' Returns True only when the validation select's scalar equals 0. For example, 0 gives True
	''' and 3 gives False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IHistoricoPessoaDAL._validarCheckSumDeTabelaPAF
		Dim comandoSQL As String = HistoricoPessoaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim Comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
		Dim Retorno As Boolean = False
		Try
			' The Object returned by ExecuteScalar is compared with 0 through late binding. No row
			' (Nothing) compares equal to 0 and gives True. Text that cannot be read as a number
			' throws InvalidCastException.
			If Comando.ExecuteScalar() = 0 Then
				Retorno = True
			End If
			Return Retorno
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Evaluates the record checksum validation select. No BO values are bound, so the result
	''' depends only on the SQL text.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO) As Boolean Implements IHistoricoPessoaDAL._validarCheckSumDeRegistroPAF
		Dim comandoSQL As String = HistoricoPessoaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim Comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
		' Retorno starts as False by default, so only a scalar equal to 0 sets it to True.
		Dim Retorno As Boolean
		With HistoricoPessoaBO
		End With
		Try
			If Comando.ExecuteScalar() = 0 Then
				Retorno = True
			End If
			Return Retorno
		Catch e As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, e), e)
		Catch x As System.Exception
			Throw x
		End Try
	End Function

	''' <summary>
	''' Builds the insert command and declares every parameter that _incluir later fills by name.
	''' Values are not set here, so the command cannot run until the caller assigns them.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String = HistoricoPessoaDALSQL._consultarSQLInsert()
		Dim Comando As New SqlCommand(SQL, CType(conexao, SqlConnection))

		' Parameters.Add takes name, SQL type, size and source column. The source column only
		' matters if a data adapter uses the command. In this file values are always assigned
		' directly.
		Comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

		Comando.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")

		' For VarChar the size caps the text sent, here at 18 characters. SqlClient truncates a
		' longer string value to this length instead of rejecting it.
		Comando.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")

		Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

		Comando.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")

		Comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")

		Comando.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")

		Comando.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")

		Comando.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")

		Comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

		Comando.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")

		Comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

		Comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

		Comando.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")

		Comando.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")

		Comando.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")

		Comando.Parameters.Add("@Dt_Alteracao", SqlDbType.DateTime, 10, "Dt_Alteracao")

		Comando.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")

		Comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")

		' For fixed-length types such as Bit, Int and DateTime, SqlClient ignores the size
		' argument. The 6 and 10 values have no effect on what is sent.
		Comando.Parameters.Add("@Fl_IssRetido", SqlDbType.Bit, 6, "Fl_IssRetido")

		Comando.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")

		Comando.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")

		Comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")

		Comando.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")

		Comando.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")

		Comando.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")

		Comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")


		Return Comando
	End Function

	''' <summary>
	''' Builds the update command with the same names, types and sizes as the insert builder,
	''' because _alterar fills it with identical code.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String = HistoricoPessoaDALSQL._consultarSQLUpdate()
		Dim Comando As New SqlCommand(SQL, CType(conexao, SqlConnection))

		Comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

		Comando.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")

		Comando.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")

		Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

		Comando.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")

		Comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")

		Comando.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")

		Comando.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")

		Comando.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")

		Comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

		Comando.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")

		Comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

		Comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

		Comando.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")

		Comando.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")

		Comando.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")

		Comando.Parameters.Add("@Dt_Alteracao", SqlDbType.DateTime, 10, "Dt_Alteracao")

		Comando.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")

		Comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")

		Comando.Parameters.Add("@Fl_IssRetido", SqlDbType.Bit, 6, "Fl_IssRetido")

		Comando.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")

		Comando.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")

		Comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")

		Comando.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")

		Comando.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")

		Comando.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")

		Comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")


		Return Comando
	End Function

	''' <summary>
	''' Returns the delete command with an empty parameter collection. Adding placeholders to the
	''' delete SQL would require adding and filling matching parameters here and in _excluir.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String = HistoricoPessoaDALSQL._consultarSQLDelete()
		Dim Comando As New SqlCommand(SQL, CType(conexao, SqlConnection))

		Return Comando
	End Function

	''' <summary>
	''' Wraps the record checksum update SQL in a command on the given connection, with no
	''' parameters.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String = HistoricoPessoaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim Comando As New SqlCommand(SQL, CType(conexao, SqlConnection))
		Return Comando
	End Function

	''' <summary>
	''' Wraps the table checksum update SQL in a command on the given connection. It is executed
	''' only by _atualizarCheckSumDeTabelaPAF.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String = HistoricoPessoaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim Comando As New SqlCommand(SQL, CType(conexao, SqlConnection))
		Return Comando
	End Function

End Class
