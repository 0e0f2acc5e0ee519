' Provides SQL Server data access for driver records and their person records through the
' IMotoristaDAL contract. Read methods get SQL text from MotoristaDALSQL (and from PessoaDALSQL
' for one existence check). They bind only the filters that carry a value and return an open
' reader or a scalar. Write methods get a command with its parameters already declared from a
' private builder, set every parameter value, and run it. All commands use the BancoDeDados
' connection supplied by the caller, and person writes first copy the driver object's person
' fields into a PessoaBO and bind from that copy. Every SqlException is rethrown as
' ExecuteSqlException, built by MergeSqlEParametro from the failing command and the original
' exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Most members are Private but implement IMotoristaDAL, so other code reaches them only through an
''' IMotoristaDAL reference and not through a variable of this class.
''' </summary>
Public Class MotoristaDALSqlServer
	Implements IMotoristaDAL

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As System.Data.Common.DbDataReader Implements IMotoristaDAL._consultar

		' The same three filter values go to the SQL builder and to the binding below. A zero code
		' or empty string means "not filtered" and adds no parameter, so the text and the bindings
		' must agree on which placeholders exist.
		Dim SQL As String = MotoristaDALSQL._consultarSQLSelect(CdPessoa, CdCgcCpf, NmPessoa)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		' Example: CdPessoa = 0 with CdCgcCpf set and NmPessoa empty binds only @CdCgcCpf.
		If CdPessoa <> 0 Then
			With oCmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		' VB compares Nothing as equal to String.Empty, so a null filter is skipped like an empty
		' one. The VarChar parameter has no declared size, so SqlClient infers it from the
		' assigned value.
		If CdCgcCpf <> String.Empty Then
			With oCmd
				.Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
				.Parameters("@CdCgcCpf").Value = CdCgcCpf
			End With
		End If

		If NmPessoa <> String.Empty Then
			With oCmd
				.Parameters.Add("@NmPessoa", SqlDbType.VarChar)
				.Parameters("@NmPessoa").Value = NmPessoa
			End With
		End If

		Try
			' The reader is returned open over BDados.Conexao. The caller owns it and must close
			' it before running another command on that connection, unless the connection allows
			' multiple active result sets.
			Return oCmd.ExecuteReader
		Catch ex As SqlException
			' Only SqlException is wrapped; the original stays as InnerException, and the message
			' is built from the command together with that exception.
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader Implements IMotoristaDAL._obter

		' Uses the same pattern as _consultar with a single key: a CdPessoa of zero leaves
		' @CdPessoa unbound.
		Dim SQL As String = MotoristaDALSQL._obterSQLSelect(CdPessoa)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		If CdPessoa <> 0 Then
			With oCmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		Try
			Return oCmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' The command comes from _consultarComandoIncluir with both parameters already declared, so
	''' only values are set here; looking up a parameter name that was not declared there throws.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO) Implements IMotoristaDAL._incluir


		Dim oCmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With MotoristaBO
			' A code of zero is written as DBNull rather than 0, so the insert sends NULL for
			' Cd_Pessoa in that case.
			If .CdPessoa <> 0 Then
				oCmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				oCmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If
			' IsDBNull tests only for DBNull.Value; any other value, such as False, is bound as it
			' is.
			If Not IsDBNull(.IcSincronizado) Then
				oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
		End With


		Try
			' The affected-row count is discarded, so a statement that touches no row is not
			' reported to the caller.
			oCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO) Implements IMotoristaDAL._alterar


		Dim oCmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With MotoristaBO
			If .CdPessoa <> 0 Then
				oCmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				oCmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
		End With

		Try
			oCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IMotoristaDAL._excluir

		Dim oCmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoa)

		' Unlike the insert and update paths, the key is bound without a zero check, so CdPessoa =
		' 0 is sent as 0 rather than NULL.
		oCmd.Parameters("@Cd_Pessoa").Value = CdPessoa

		Try
			oCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Existence is judged from the first column of the first row the query returns.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IMotoristaDAL._existe

		Dim SQL As String = MotoristaDALSQL._existeSQLSelect(CdPessoa)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		If CdPessoa <> 0 Then
			With oCmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		Dim Resultado As String
		Try
			' ExecuteScalar gives Nothing when no row comes back, and VB treats Nothing as equal
			' to String.Empty, so that case returns False. Example: a first column of 1 converts
			' to "1" and returns True, while an empty string in that column returns False.
			Resultado = oCmd.ExecuteScalar
			If Resultado <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMotoristaDAL._consultarIdentificador

		Dim SQL As String = MotoristaDALSQL._consultarSQLSelectIdentificador
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		Try
			' The scalar is converted implicitly to Integer on return, so the query must yield a
			' number; an empty result (Nothing) converts to 0.
			Return oCmd.ExecuteScalar
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Integer Implements IMotoristaDAL._obterNoCheckSum

		Dim SQL As String = MotoristaDALSQL._obterNoCheckSumSQLSelect(CdPessoa)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		If CdPessoa <> 0 Then
			With oCmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		Try
			' DBNull, as returned for a NULL column, maps to 0. Otherwise the command runs a
			' second time and that second result is returned, converted to Integer. The two runs
			' are separate round trips, so the value can differ if the row changes in between.
			' With no rows, the first run gives Nothing (not DBNull), and the second gives Nothing
			' again, which converts to 0.
			If IsDBNull(oCmd.ExecuteScalar) Then
				Return 0
			Else
				Return oCmd.ExecuteScalar
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Function _obterMotoristaPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String) As System.Data.Common.DbDataReader Implements IMotoristaDAL._obterMotoristaPeloCdCgcCpf

		Dim SQL As String = MotoristaDALSQL._obterMotoristaPeloCdCgcCpfSQL(CdCgcCpf)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		' Follows the same rule as the CgcCpf filter in _consultar: an empty or null value adds no
		' @CdCgcCpf parameter.
		If CdCgcCpf <> String.Empty Then
			With oCmd
				.Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
				.Parameters("@CdCgcCpf").Value = CdCgcCpf
			End With
		End If

		Try
			Return oCmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

#Region " Pessoa "
	''' <summary>
	''' Unlike most members here, this one is Public, so it is also callable on the class itself.
	''' Reader ownership is the same as in _consultar.
	''' </summary>
	Public Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader Implements IMotoristaDAL._obterPessoa
		Dim SQL As String = MotoristaDALSQL._obterPessoaSQL(CdPessoa)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		If CdPessoa <> 0 Then
			With oCmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		Try
			Return oCmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO) Implements IMotoristaDAL._incluirPessoa
		' Builds a PessoaBO on the same BancoDeDados and copies the driver's person fields into
		' it. The binding below reads only from this copy, not from MotoristaBO.
		Dim PessoaBO As New PessoaBO(BDados)

		With MotoristaBO
			PessoaBO.CdPessoa = .CdPessoa
			' Document codes, postal code, registration and phone are copied as they are, without
			' trimming.
			PessoaBO.CdCgcCpf = .CdCgcCpf
			PessoaBO.CdEp = .CdEp
			PessoaBO.CdIEstRg = .CdIEstRg
			PessoaBO.CdTelefone = .CdTelefone
			' CByte and CInt run before any SQL. A NoTipoPessoa outside 0 to 255, or a value for
			' the CInt fields outside the Integer range, raises an exception and nothing is sent.
			PessoaBO.NoTipoPessoa = CByte(.NoTipoPessoa)
			' Dates are copied only when they differ from the default Date value; otherwise
			' PessoaBO keeps what its constructor set.
			If .DtFundNasc <> Nothing Then PessoaBO.DtFundNasc = CDate(.DtFundNasc)
			' The <> String.Empty test is also false for Nothing, so Trim is never called on a
			' null string. An empty or null source leaves PessoaBO's own value in place, and Trim
			' turns "  X  " into "X".
			If .NmPessoa <> String.Empty Then PessoaBO.NmPessoa = .NmPessoa.Trim
			If .NmFiliacao <> String.Empty Then PessoaBO.NmFiliacao = .NmFiliacao.Trim
			PessoaBO.NoImovel = CInt(.NoImovel)
			PessoaBO.CdBairro = CInt(.CdBairro)
			PessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
			PessoaBO.CdUF = .CdUF
			PessoaBO.CdCidade = CInt(.CdCidade)
			If .DtInclusao <> Nothing Then PessoaBO.DtInclusao = CDate(.DtInclusao)
			If .DsComplemento <> String.Empty Then PessoaBO.DsComplemento = .DsComplemento.Trim
			If .NmLogradouro <> String.Empty Then PessoaBO.NmLogradouro = .NmLogradouro.Trim
			If .DsPontoDeReferencia <> String.Empty Then PessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
		End With
		Dim oCmd As System.Data.Common.DbCommand = _consultarPessoaComandoIncluir(BDados.Conexao)

		With PessoaBO
			' Integer codes use zero as "absent" and are sent as DBNull. For example, CdBairro = 0
			' binds NULL to @Cd_Bairro, while CdBairro = 12 binds 12.
			If .CdPessoa <> 0 Then
				oCmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				oCmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If
			If .CdBairro <> 0 Then
				oCmd.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
				oCmd.Parameters("@Cd_Bairro").Value = Convert.DBNull
			End If
			' Strings use Nothing as "absent", so an empty string is sent as an empty string, not
			' NULL.
			If .CdCgcCpf IsNot Nothing Then
				oCmd.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
				oCmd.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
			End If
			If .CdCidade <> 0 Then
				oCmd.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
				oCmd.Parameters("@Cd_Cidade").Value = Convert.DBNull
			End If
			If .CdEp IsNot Nothing Then
				oCmd.Parameters("@Cd_Ep").Value = .CdEp
			Else
				oCmd.Parameters("@Cd_Ep").Value = Convert.DBNull
			End If
			If .CdIEstRg IsNot Nothing Then
				oCmd.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
				oCmd.Parameters("@Cd_IEstRg").Value = Convert.DBNull
			End If
			If .CdTipoLogradouro <> 0 Then
				oCmd.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
				oCmd.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
			End If
			If .CdTelefone IsNot Nothing Then
				oCmd.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
				oCmd.Parameters("@Cd_Telefone").Value = Convert.DBNull
			End If
			' CdUF follows the zero-means-NULL rule like the other codes, though it was copied
			' without CInt.
			If .CdUF <> 0 Then
				oCmd.Parameters("@Cd_UF").Value = .CdUF
			Else
				oCmd.Parameters("@Cd_UF").Value = Convert.DBNull
			End If
			If .DsComplemento IsNot Nothing Then
				oCmd.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
				oCmd.Parameters("@Ds_Complemento").Value = Convert.DBNull
			End If
			' A Date equal to the default Date value is sent as NULL, so an unset date never
			' reaches the DateTime column, which could not hold that value.
			If .DtFundNasc <> Nothing Then
				oCmd.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
				oCmd.Parameters("@Dt_FundNasc").Value = Convert.DBNull
			End If
			If .DtInclusao <> Nothing Then
				oCmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
				oCmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
			End If
			' For IcSincronizado, NoImovel and NoTipoPessoa only DBNull.Value counts as absent. A
			' NoImovel of 0 is therefore sent as 0, unlike the zero-means-NULL rule for the codes
			' above.
			If Not IsDBNull(.IcSincronizado) Then
				oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NmFiliacao IsNot Nothing Then
				oCmd.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
				oCmd.Parameters("@Nm_Filiacao").Value = Convert.DBNull
			End If
			If .NmPessoa IsNot Nothing Then
				oCmd.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
				oCmd.Parameters("@Nm_Pessoa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoImovel) Then
				oCmd.Parameters("@No_Imovel").Value = .NoImovel
			Else
				oCmd.Parameters("@No_Imovel").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoTipoPessoa) Then
				oCmd.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
				oCmd.Parameters("@No_TipoPessoa").Value = Convert.DBNull
			End If
			If .NmLogradouro IsNot Nothing Then
				oCmd.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
				oCmd.Parameters("@Nm_Logradouro").Value = Convert.DBNull
			End If
			If .DsPontoDeReferencia IsNot Nothing Then
				oCmd.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
			Else
				oCmd.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
			End If
		End With

		Try
			' Driver rows and person rows are written by separate commands, and no transaction is
			' set on any command here, so the order and atomicity of those writes are up to the
			' caller.
			oCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Public Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO) Implements IMotoristaDAL._alterarPessoa
		' Applies the same copy and binding rules as _incluirPessoa, but to the update command.
		' When adding a field, change the copy block, the binding block and the builder's declared
		' parameters together, since each must name it.
		Dim PessoaBO As New PessoaBO(BDados)

		With MotoristaBO
			PessoaBO.CdPessoa = .CdPessoa
			PessoaBO.CdCgcCpf = .CdCgcCpf
			PessoaBO.CdEp = .CdEp
			PessoaBO.CdIEstRg = .CdIEstRg
			PessoaBO.CdTelefone = .CdTelefone
			PessoaBO.NoTipoPessoa = CByte(.NoTipoPessoa)
			If .DtFundNasc <> Nothing Then PessoaBO.DtFundNasc = CDate(.DtFundNasc)
			If .NmPessoa <> String.Empty Then PessoaBO.NmPessoa = .NmPessoa.Trim
			If .NmFiliacao <> String.Empty Then PessoaBO.NmFiliacao = .NmFiliacao.Trim
			PessoaBO.NoImovel = CInt(.NoImovel)
			PessoaBO.CdBairro = CInt(.CdBairro)
			PessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
			PessoaBO.CdUF = .CdUF
			PessoaBO.CdCidade = CInt(.CdCidade)
			If .DtInclusao <> Nothing Then PessoaBO.DtInclusao = CDate(.DtInclusao)
			If .DsComplemento <> String.Empty Then PessoaBO.DsComplemento = .DsComplemento.Trim
			If .NmLogradouro <> String.Empty Then PessoaBO.NmLogradouro = .NmLogradouro.Trim
			If .DsPontoDeReferencia <> String.Empty Then PessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
		End With

		Dim oCmd As System.Data.Common.DbCommand = _consultarPessoaComandoAtualizar(BDados.Conexao)

		With PessoaBO
			If .CdPessoa <> 0 Then
				oCmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				oCmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If
			If .CdBairro <> 0 Then
				oCmd.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
				oCmd.Parameters("@Cd_Bairro").Value = Convert.DBNull
			End If
			If .CdCgcCpf IsNot Nothing Then
				oCmd.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
				oCmd.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
			End If
			If .CdCidade <> 0 Then
				oCmd.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
				oCmd.Parameters("@Cd_Cidade").Value = Convert.DBNull
			End If
			If .CdEp IsNot Nothing Then
				oCmd.Parameters("@Cd_Ep").Value = .CdEp
			Else
				oCmd.Parameters("@Cd_Ep").Value = Convert.DBNull
			End If
			If .CdIEstRg IsNot Nothing Then
				oCmd.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
				oCmd.Parameters("@Cd_IEstRg").Value = Convert.DBNull
			End If
			If .CdTipoLogradouro <> 0 Then
				oCmd.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
				oCmd.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
			End If
			If .CdTelefone IsNot Nothing Then
				oCmd.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
				oCmd.Parameters("@Cd_Telefone").Value = Convert.DBNull
			End If
			If .CdUF <> 0 Then
				oCmd.Parameters("@Cd_UF").Value = .CdUF
			Else
				oCmd.Parameters("@Cd_UF").Value = Convert.DBNull
			End If
			If .DsComplemento IsNot Nothing Then
				oCmd.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
				oCmd.Parameters("@Ds_Complemento").Value = Convert.DBNull
			End If
			If .DtFundNasc <> Nothing Then
				oCmd.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
				oCmd.Parameters("@Dt_FundNasc").Value = Convert.DBNull
			End If
			If .DtInclusao <> Nothing Then
				oCmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
				oCmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NmFiliacao IsNot Nothing Then
				oCmd.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
				oCmd.Parameters("@Nm_Filiacao").Value = Convert.DBNull
			End If
			If .NmPessoa IsNot Nothing Then
				oCmd.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
				oCmd.Parameters("@Nm_Pessoa").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoImovel) Then
				oCmd.Parameters("@No_Imovel").Value = .NoImovel
			Else
				oCmd.Parameters("@No_Imovel").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoTipoPessoa) Then
				oCmd.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
				oCmd.Parameters("@No_TipoPessoa").Value = Convert.DBNull
			End If
			If .NmLogradouro IsNot Nothing Then
				oCmd.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
				oCmd.Parameters("@Nm_Logradouro").Value = Convert.DBNull
			End If
			If .DsPontoDeReferencia IsNot Nothing Then
				oCmd.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
			Else
				oCmd.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
			End If
		End With


		Try
			oCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Public Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IMotoristaDAL._excluirPessoa
		Dim oCmd As System.Data.Common.DbCommand = _consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

		' As in _excluir, the key is bound without a zero check.
		oCmd.Parameters("@Cd_Pessoa").Value = CdPessoa

		Try
			oCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Public Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IMotoristaDAL._existePessoa
		' The SQL text comes from PessoaDALSQL rather than MotoristaDALSQL, so the result depends
		' on that class's existence query; the True/False rule is the same as in _existe.
		Dim SQL As String = PessoaDALSQL._existeSQLSelect(CdPessoa)
		Dim oCmd As New SqlCommand(SQL, BDados.Conexao)

		If CdPessoa <> 0 Then
			With oCmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		Dim Resultado As String
		Try
			Resultado = oCmd.ExecuteScalar
			If Resultado <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region
	''' <summary>
	''' Cria o comando para executar o insert
	''' </summary>
	''' <param name="conexao">As informações necessárias da conexão</param>
	''' <returns>O Command criado</returns>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		' Each parameter is declared with type, size and source column, and its value is left for
		' the caller to set. Size is ignored for the fixed-length Int and Bit types. The
		' source-column names matter only when the command is used with a DataAdapter.
		Dim SQL As String = MotoristaDALSQL._consultarSQLInsert
		Dim oCmd As New SqlCommand(SQL, conexao)

		oCmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

		Return oCmd


	End Function
	''' <summary>
	''' Cria o comando para executar o update
	''' </summary>
	''' <param name="conexao">As informações necessárias da conexão</param>
	''' <returns>O Command criado</returns>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		' Declares the same two parameters as the insert builder, and _alterar fills them the same
		' way.
		Dim SQL As String = MotoristaDALSQL._consultarSQLUpdate
		Dim oCmd As New SqlCommand(SQL, conexao)

		oCmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

		Return oCmd

	End Function
	''' <summary>
	''' Cria o comando para executar o delete
	''' </summary>
	''' <param name="conexao">As informações necessárias da conexão</param>
	''' <returns>O Command criado</returns>
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Integer) As System.Data.Common.DbCommand

		Dim SQL As String = MotoristaDALSQL._consultarSQLDelete
		Dim oCmd As New SqlCommand(SQL, conexao)

		' Declares only @Cd_Pessoa; _excluir sets its value after this returns.
		oCmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

		Return oCmd

	End Function

#Region " Pessoa "
	''' <summary>
	''' Cria o comando para executar o insert
	''' </summary>
	''' <param name="conexao">As informações necessárias da conexão</param>
	''' <returns>O Command criado</returns>
	Private Function _consultarPessoaComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		' The declared parameter names must match the placeholders in the insert text and the
		' names _incluirPessoa sets.
		Dim SQL As String = MotoristaDALSQL._consultarPessoaSQLInsert
		Dim oCmd As New SqlCommand(SQL, conexao)

		oCmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		oCmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
		' The VarChar sizes cap the values sent. For example, a Cd_CgcCpf longer than 18
		' characters or a Cd_Ep longer than 9 is cut to that length when sent.
		oCmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
		oCmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
		oCmd.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
		oCmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
		oCmd.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
		oCmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
		oCmd.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
		oCmd.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
		oCmd.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
		oCmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
		' Here Ic_Sincronizado is VarChar with size 0, so its size is inferred from the value,
		' unlike the Bit parameter in the driver commands.
		oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
		oCmd.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
		oCmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
		oCmd.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
		' No_TipoPessoa is declared Int although the copy step produces a Byte; the Byte value
		' fits the Int parameter unchanged.
		oCmd.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
		oCmd.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
		oCmd.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")

		Return oCmd
	End Function
	''' <summary>
	''' Cria o comando para executar o update
	''' </summary>
	''' <param name="conexao">As informações necessárias da conexão</param>
	''' <returns>O Command criado</returns>
	Private Function _consultarPessoaComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		' Must declare every one of the nineteen parameters _alterarPessoa sets by name, using the
		' same types and sizes as the insert builder.
		Dim SQL As String = MotoristaDALSQL._consultarPessoaSQLUpdate
		Dim oCmd As New SqlCommand(SQL, conexao)

		oCmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		oCmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
		oCmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
		oCmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
		oCmd.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
		oCmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
		oCmd.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
		oCmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
		oCmd.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
		oCmd.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
		oCmd.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
		oCmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
		oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
		oCmd.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
		oCmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
		oCmd.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
		oCmd.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
		oCmd.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
		oCmd.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")


		Return oCmd

	End Function
	''' <summary>
	''' Cria o comando para executar o delete
	''' </summary>
	''' <param name="conexao">As informações necessárias da conexão</param>
	''' <returns>O Command criado</returns>
	Private Function _consultarPessoaComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Integer) As System.Data.Common.DbCommand

		' Declares only @Cd_Pessoa, whose value _excluirPessoa sets.
		Dim SQL As String = MotoristaDALSQL._consultarPessoaSQLDelete
		Dim oCmd As New SqlCommand(SQL, conexao)

		oCmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

		Return oCmd

	End Function
#End Region

End Class
