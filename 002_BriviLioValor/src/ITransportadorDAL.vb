' Moves transporter and person data between business objects and SQL Server through SqlClient
' commands on the connection held by BancoDeDados. Query text comes from TransportadorDALSQL, and
' from PessoaDALSQL for one existence check. This class builds each SqlCommand, adds typed
' parameters, fills them from a TransportadorBO or from a PessoaBO copied out of it, and runs the
' command. Searches return an open DbDataReader to the caller, writes use ExecuteNonQuery, and
' single-value checks use ExecuteScalar. Every SQL Server error raised while executing is rethrown
' as an ExecuteSqlException carrying text merged from the command and the error.
Imports System.Data.Common

''' <summary>
''' VB lets a Private method implement an interface member, so the Private methods here are reached
''' only through an ITransportadorDAL reference, while the Public ones can also be called on the
''' class directly.
''' </summary>
Public Class TransportadorDALSqlServer
	Implements ITransportadorDAL

#Region "Implementação da Interface ITransportadorDAL"

	''' <summary>
	''' Builds a filtered search: an argument left at its default (0 or an empty string) adds no
	''' parameter, and each supplied one gets a typed parameter. The reader is returned open on
	''' BDados.Conexao, so the caller must read and close it before that connection can run another
	''' command, unless the connection allows multiple active result sets.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados,
						Optional ByVal CdPessoa As Integer = 0,
						Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As DbDataReader Implements ITransportadorDAL._consultar

		Dim SQL As String
		Dim Command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarSQLSelect(CdPessoa,
								 CdCgcCpf, NmPessoa)

		' requisita um objeto SqlCommand
		Command = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdPessoa <> 0 Then

			' The text from _consultarSQLSelect is built from the same three arguments, so any
			' @CdPessoa it contains needs this parameter; with CdPessoa = 0 nothing is added here.
			With Command
				' adiciona o parâmetro
				.Parameters.Add(("@CdPessoa"), SqlDbType.Int)
				' popula o parâmetro com o valor
				.Parameters("@CdPessoa").Value = CdPessoa

			End With

		End If
		' A Nothing CdCgcCpf compares equal to String.Empty in VB, so it adds no parameter, just
		' as an empty string does.
		If CdCgcCpf <> String.Empty Then

			With Command
				' adiciona o parâmetro
				.Parameters.Add(("@CdCgcCpf"), SqlDbType.VarChar)
				' popula o parâmetro com o valor
				.Parameters("@CdCgcCpf").Value = CdCgcCpf

			End With

		End If
		' No size is given for this VarChar parameter, so its length is taken from the value; a
		' five-character name is sent as five characters.
		If NmPessoa <> String.Empty Then

			With Command
				' adiciona o parâmetro
				.Parameters.Add(("@NmPessoa"), SqlDbType.VarChar)
				' popula o parâmetro com o valor
				.Parameters("@NmPessoa").Value = NmPessoa

			End With

		End If

		Try

			' ExecuteReader needs BDados.Conexao to be open already; nothing here opens it.
			Return Command.ExecuteReader

		Catch errSql As SqlClient.SqlException

			' The original SqlException is kept as the inner exception, and the message is built
			' by MergeSqlEParametro from the command and the error.
			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, errSql), errSql)

		Catch ex As Exception

			' Any other failure is rethrown with its type unchanged.
			Throw ex

		End Try

	End Function


	Private Function _obter(ByRef BDados As BancoDeDados, _
				ByRef CdPessoa As Integer) As DbDataReader Implements ITransportadorDAL._obter

		Dim SQL As String

		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._obterSQLSelect(CdPessoa)

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdPessoa <> 0 Then

			With command
				' adiciona o parâmetro
				.Parameters.Add(("@CdPessoa"), SqlDbType.Int)
				' popula o parâmetro com o valor
				.Parameters("@CdPessoa").Value = CdPessoa

			End With

		End If


		Try

			' As with the other readers, the result goes to the caller still open.
			Return command.ExecuteReader

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try

	End Function

	''' <summary>
	''' Writes the transporter row. The command and its four typed parameters come from
	''' _consultarComandoIncluir, and this method only assigns values and executes. Each parameter
	''' name used here must match a name declared there exactly, or the lookup by name throws before
	''' anything is sent.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados,
			  ByRef TransportadorBO As TransportadorBO) Implements ITransportadorDAL._incluir

		Dim comandoIncluir As DbCommand

		comandoIncluir = _consultarComandoIncluir(BDados.Conexao)

		With comandoIncluir
			With TransportadorBO


				' A key of 0 is sent as NULL rather than as the number 0.
				If .CdPessoa <> 0 Then
					comandoIncluir.Parameters("@Cd_Pessoa").Value = .CdPessoa
				Else

					comandoIncluir.Parameters("@Cd_Pessoa").Value = Convert.DBNull
				End If


				' IsDBNull is true only for a DBNull value, so a property holding DBNull goes out
				' as NULL and any other value is sent as it is.
				If IsDBNull(.IcSincronizado) = False Then
					comandoIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else

					comandoIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If


				If IsDBNull(.NoRNTRC) = False Then
					comandoIncluir.Parameters("@No_RNTRC").Value = .NoRNTRC
				Else

					comandoIncluir.Parameters("@No_RNTRC").Value = Convert.DBNull
				End If


				If IsDBNull(.NoTipoProprietario) = False Then
					comandoIncluir.Parameters("@No_TipoProprietario").Value = .NoTipoProprietario
				Else

					comandoIncluir.Parameters("@No_TipoProprietario").Value = Convert.DBNull
				End If

			End With
		End With

		Try

			' The affected-row count from ExecuteNonQuery is discarded, so an insert that touches
			' no rows raises nothing here.
			comandoIncluir.ExecuteNonQuery()

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comandoIncluir, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try

	End Sub

	''' <summary>
	''' Same shape as _incluir, but uses the update text from _consultarSQLUpdate. The same four
	''' parameters are filled by the same rules, so the two methods must change together when a
	''' column is added.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados,
			 ByRef TransportadorBO As TransportadorBO) Implements ITransportadorDAL._alterar

		Dim comandoAtualizar As DbCommand

		comandoAtualizar = _consultarComandoAtualizar(BDados.Conexao)

		With comandoAtualizar
			With TransportadorBO



				' With CdPessoa = 0 the key is sent as NULL.
				If .CdPessoa <> 0 Then
					comandoAtualizar.Parameters("@Cd_Pessoa").Value = .CdPessoa
				Else

					comandoAtualizar.Parameters("@Cd_Pessoa").Value = Convert.DBNull
				End If


				If IsDBNull(.IcSincronizado) = False Then
					comandoAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else

					comandoAtualizar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If


				If IsDBNull(.NoRNTRC) = False Then
					comandoAtualizar.Parameters("@No_RNTRC").Value = .NoRNTRC
				Else

					comandoAtualizar.Parameters("@No_RNTRC").Value = Convert.DBNull
				End If


				If IsDBNull(.NoTipoProprietario) = False Then
					comandoAtualizar.Parameters("@No_TipoProprietario").Value = .NoTipoProprietario
				Else

					comandoAtualizar.Parameters("@No_TipoProprietario").Value = Convert.DBNull
				End If

			End With
		End With

		Try

			' The affected-row count is discarded, so updating a key that matches no row ends
			' without error.
			comandoAtualizar.ExecuteNonQuery()

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comandoAtualizar, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try

	End Sub

	Private Sub _excluir(ByRef BDados As BancoDeDados, _
				 ByRef CdPessoa As Integer) Implements ITransportadorDAL._excluir

		Dim comandoExcluir As DbCommand

		comandoExcluir = _consultarComandoExcluir(BDados.Conexao, CdPessoa)

		With comandoExcluir

			.Parameters("@Cd_Pessoa").Value = CdPessoa

		End With

		Try

			comandoExcluir.ExecuteNonQuery()

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comandoExcluir, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try

	End Sub

	''' <summary>
	''' Answers whether a transporter exists by reading the first column of the first row returned
	''' by the text from _existeSQLSelect.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, _
				 ByRef CdPessoa As Integer) As Boolean Implements ITransportadorDAL._existe

		Dim SQL As String
		Dim comando As SqlClient.SqlCommand
		Dim resultado As String

		SQL = TransportadorDALSQL._existeSQLSelect(CdPessoa)

		comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdPessoa <> 0 Then
			' The parameter is added only for a non-zero key, so a call with 0 runs the text
			' without any @CdPessoa value.
			With comando
				' adiciona o parâmetro
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				' popula o parâmetro com o valor
				.Parameters("@CdPessoa").Value = CdPessoa

			End With

		End If

		Try

			' ExecuteScalar gives Nothing when no row comes back, and assigning that to a String
			' keeps Nothing. A returned number such as 1 becomes the text "1".
			resultado = comando.ExecuteScalar()

			' VB compares Nothing equal to String.Empty, so no row gives False; any non-empty
			' first column, for example "1", gives True.
			If resultado <> String.Empty Then
				Return True
			Else
				Return False

			End If

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Function

	''' <summary>
	''' Runs the parameterless text from _consultarSQLSelectIdentificador and returns its single
	''' value converted to Integer. If no row comes back, Nothing converts to 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITransportadorDAL._consultarIdentificador

		Dim SQL As String

		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarSQLSelectIdentificador()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, BDados.Conexao)


		Try

			' ExecuteScalar para selects que retornam apenas um campo e apenas um registro
			Return command.ExecuteScalar

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try

	End Function

	''' <summary>
	''' Returns the stored checksum for a transporter as an Integer, with 0 standing for a NULL
	''' result.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
		   ByRef CdPessoa As Integer) As Integer Implements ITransportadorDAL._obterNoCheckSum

		Dim SQL As String

		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._obterNoCheckSumSQLSelect(CdPessoa)

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdPessoa <> 0 Then

			With command
				' adiciona o parâmetro
				.Parameters.Add(("@CdPessoa"), SqlDbType.Int)
				' popula o parâmetro com o valor
				.Parameters("@CdPessoa").Value = CdPessoa

			End With

		End If


		Try

			' A DBNull from the first execution returns 0. Otherwise the query runs a second time,
			' and that second result is converted to Integer. When no row comes back, Nothing is
			' not DBNull, so the second execution also gives Nothing, which converts to 0.
			If IsDBNull(command.ExecuteScalar) Then
				Return 0
			Else

				Return command.ExecuteScalar
			End If


		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Function

	Private Function _obterTransportadorPeloCdCgcCpf(ByRef BDados As BancoDeDados,
						ByVal CdCgcCpf As String) As DbDataReader Implements ITransportadorDAL._obterTransportadorPeloCdCgcCpf

		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._obterTransportadorPeloCdCgcCpfSQL(CdCgcCpf)

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdCgcCpf <> String.Empty Then

			With command
				' adiciona o parâmetro
				.Parameters.Add(("@CdCgcCpf"), SqlDbType.VarChar)
				' popula o parâmetro com o valor
				.Parameters("@CdCgcCpf").Value = CdCgcCpf

			End With

		End If

		' executa o comando
		Try

			Return command.ExecuteReader

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try

	End Function

#End Region

#Region "Implementação de Métodos Chamados Internamente"

	''' <summary>
	''' Reads by CdPessoa with the text from _obterPessoaSQL, following the same parameter and
	''' open-reader rules as _obter.
	''' </summary>
	Public Function _obterPessoa(ByRef BDados As BancoDeDados,
			   ByRef CdPessoa As Integer) As DbDataReader Implements ITransportadorDAL._obterPessoa
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._obterPessoaSQL(CdPessoa)

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdPessoa <> 0 Then

			With command
				' adiciona o parâmetro
				.Parameters.Add(("@CdPessoa"), SqlDbType.Int)
				' popula o parâmetro com o valor
				.Parameters("@CdPessoa").Value = CdPessoa

			End With

		End If

		' executa o comando
		Try
			Return command.ExecuteReader

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Function
	''' <summary>
	''' Writes person data in two stages. First it copies the matching TransportadorBO properties
	''' into a new PessoaBO tied to BDados, trimming text. Then it sends that PessoaBO's values
	''' through the twenty-parameter insert from _consultarPessoaComandoIncluir.
	''' </summary>
	Private Sub _IncluirPessoa(ByRef BDados As BancoDeDados, ByRef TransportadorBO As TransportadorBO) Implements ITransportadorDAL._IncluirPessoa
		Dim pessoaBO As New PessoaBO(BDados)

		With TransportadorBO
			pessoaBO.CdPessoa = .CdPessoa
			pessoaBO.CdCgcCpf = .CdCgcCpf
			pessoaBO.CdEp = .CdEp
			pessoaBO.CdIEstRg = .CdIEstRg
			pessoaBO.CdTelefone = .CdTelefone
			pessoaBO.NoTipoPessoa = .NoTipoPessoa
			pessoaBO.IcSincronizado = .IcSincronizado

			' A value equal to Nothing (for a Date, its default value) is not copied, so PessoaBO
			' keeps whatever it already holds.
			If .DtFundNasc <> Nothing Then
				pessoaBO.DtFundNasc = .DtFundNasc
			End If


			' Nothing and empty strings both fail this test, so only text with content is trimmed
			' and copied, and Trim is never called on Nothing.
			If .NmPessoa <> String.Empty Then
				pessoaBO.NmPessoa = .NmPessoa.Trim
			End If


			If .NmFantasia <> String.Empty Then
				pessoaBO.NmFantasia = .NmFantasia.Trim
			End If


			If .NmFiliacao <> String.Empty Then
				pessoaBO.NmFiliacao = .NmFiliacao.Trim
			End If

			' These codes are copied even when they are 0; the zero-to-NULL test happens later,
			' when the parameters are filled.
			pessoaBO.NoImovel = .NoImovel
			pessoaBO.CdBairro = .CdBairro
			pessoaBO.CdTipoLogradouro = .CdTipoLogradouro
			pessoaBO.CdUF = .CdUF
			pessoaBO.CdCidade = .CdCidade


			If .DtInclusao <> Nothing Then
				pessoaBO.DtInclusao = .DtInclusao
			End If


			If .DsComplemento <> String.Empty Then
				pessoaBO.DsComplemento = .DsComplemento.Trim
			End If


			If .NmLogradouro <> String.Empty Then
				pessoaBO.NmLogradouro = .NmLogradouro.Trim
			End If


			If .DsPontoDeReferencia <> String.Empty Then
				pessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
			End If

		End With

		Dim comandoIncluir As DbCommand

		' The command only declares parameters. Every value is assigned below from pessoaBO, not
		' from TransportadorBO, so a field left out of the copy above reaches the database as
		' PessoaBO's own value.
		comandoIncluir = _consultarPessoaComandoIncluir(BDados.Conexao)

		With comandoIncluir
			With pessoaBO


				If .CdPessoa <> 0 Then
					comandoIncluir.Parameters("@Cd_Pessoa").Value = .CdPessoa
				Else

					comandoIncluir.Parameters("@Cd_Pessoa").Value = Convert.DBNull
				End If


				' Zero codes become NULL: CdBairro = 0 is stored as NULL, and CdBairro = 12 is
				' stored as 12.
				If .CdBairro <> 0 Then
					comandoIncluir.Parameters("@Cd_Bairro").Value = .CdBairro
				Else

					comandoIncluir.Parameters("@Cd_Bairro").Value = Convert.DBNull
				End If


				' String fields are tested only for Nothing, so an empty string that reached
				' pessoaBO is sent as an empty value, not as NULL.
				If .CdCgcCpf IsNot Nothing Then
					comandoIncluir.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
				Else

					comandoIncluir.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
				End If


				If .CdCidade <> 0 Then
					comandoIncluir.Parameters("@Cd_Cidade").Value = .CdCidade
				Else

					comandoIncluir.Parameters("@Cd_Cidade").Value = Convert.DBNull
				End If


				If .CdEp IsNot Nothing Then
					comandoIncluir.Parameters("@Cd_Ep").Value = .CdEp
				Else

					comandoIncluir.Parameters("@Cd_Ep").Value = Convert.DBNull
				End If


				If .CdIEstRg IsNot Nothing Then
					comandoIncluir.Parameters("@Cd_IEstRg").Value = .CdIEstRg
				Else

					comandoIncluir.Parameters("@Cd_IEstRg").Value = Convert.DBNull
				End If


				If .CdTipoLogradouro <> 0 Then
					comandoIncluir.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
				Else

					comandoIncluir.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
				End If


				If .CdTelefone IsNot Nothing Then
					comandoIncluir.Parameters("@Cd_Telefone").Value = .CdTelefone
				Else

					comandoIncluir.Parameters("@Cd_Telefone").Value = Convert.DBNull
				End If


				If .CdUF <> 0 Then
					comandoIncluir.Parameters("@Cd_UF").Value = .CdUF
				Else

					comandoIncluir.Parameters("@Cd_UF").Value = Convert.DBNull
				End If


				If .DsComplemento IsNot Nothing Then
					comandoIncluir.Parameters("@Ds_Complemento").Value = .DsComplemento
				Else

					comandoIncluir.Parameters("@Ds_Complemento").Value = Convert.DBNull
				End If


				' A DtFundNasc equal to Nothing is sent as NULL, and any other date is sent as it
				' is.
				If .DtFundNasc <> Nothing Then
					comandoIncluir.Parameters("@Dt_FundNasc").Value = .DtFundNasc
				Else

					comandoIncluir.Parameters("@Dt_FundNasc").Value = Convert.DBNull
				End If


				If .DtInclusao <> Nothing Then
					comandoIncluir.Parameters("@Dt_Inclusao").Value = .DtInclusao
				Else

					comandoIncluir.Parameters("@Dt_Inclusao").Value = Convert.DBNull
				End If


				If IsDBNull(.IcSincronizado) = False Then
					comandoIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else

					comandoIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If


				If .NmFantasia IsNot Nothing Then
					comandoIncluir.Parameters("@Nm_Fantasia").Value = .NmFantasia
				Else

					comandoIncluir.Parameters("@Nm_Fantasia").Value = Convert.DBNull
				End If


				If .NmFiliacao IsNot Nothing Then
					comandoIncluir.Parameters("@Nm_Filiacao").Value = .NmFiliacao
				Else

					comandoIncluir.Parameters("@Nm_Filiacao").Value = Convert.DBNull
				End If


				If .NmPessoa IsNot Nothing Then
					comandoIncluir.Parameters("@Nm_Pessoa").Value = .NmPessoa
				Else

					comandoIncluir.Parameters("@Nm_Pessoa").Value = Convert.DBNull
				End If


				' NoImovel is tested with IsDBNull rather than against zero, so a 0 is sent as 0,
				' unlike the code fields above.
				If IsDBNull(.NoImovel) = False Then
					comandoIncluir.Parameters("@No_Imovel").Value = .NoImovel
				Else

					comandoIncluir.Parameters("@No_Imovel").Value = Convert.DBNull
				End If


				If IsDBNull(.NoTipoPessoa) = False Then
					comandoIncluir.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
				Else

					comandoIncluir.Parameters("@No_TipoPessoa").Value = Convert.DBNull
				End If


				If .NmLogradouro IsNot Nothing Then
					comandoIncluir.Parameters("@Nm_Logradouro").Value = .NmLogradouro
				Else

					comandoIncluir.Parameters("@Nm_Logradouro").Value = Convert.DBNull
				End If


				If .DsPontoDeReferencia IsNot Nothing Then
					comandoIncluir.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
				Else

					comandoIncluir.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
				End If

			End With
		End With

		Try

			' The affected-row count is discarded, as in _incluir.
			comandoIncluir.ExecuteNonQuery()

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comandoIncluir, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Sub

	''' <summary>
	''' Same two-stage copy and fill as _IncluirPessoa, using the update text from
	''' _consultarPessoaSQLUpdate. The field rules (trimming, zero to NULL, Nothing to NULL) are
	''' identical, so the two methods must change together.
	''' </summary>
	Public Sub _alterarPessoa(ByRef BDados As BancoDeDados,
			   ByRef TransportadorBO As TransportadorBO) Implements ITransportadorDAL._alterarPessoa
		Dim pessoaBO As New PessoaBO(BDados)

		With TransportadorBO
			pessoaBO.CdPessoa = .CdPessoa
			pessoaBO.CdCgcCpf = .CdCgcCpf
			pessoaBO.CdEp = .CdEp
			pessoaBO.CdIEstRg = .CdIEstRg
			pessoaBO.CdTelefone = .CdTelefone
			pessoaBO.NoTipoPessoa = .NoTipoPessoa
			pessoaBO.IcSincronizado = .IcSincronizado

			If .DtFundNasc <> Nothing Then
				pessoaBO.DtFundNasc = .DtFundNasc
			End If


			If .NmPessoa <> String.Empty Then
				pessoaBO.NmPessoa = .NmPessoa.Trim
			End If


			If .NmFantasia <> String.Empty Then
				pessoaBO.NmFantasia = .NmFantasia.Trim
			End If


			If .NmFiliacao <> String.Empty Then
				pessoaBO.NmFiliacao = .NmFiliacao.Trim
			End If

			pessoaBO.NoImovel = .NoImovel
			pessoaBO.CdBairro = .CdBairro
			pessoaBO.CdTipoLogradouro = .CdTipoLogradouro
			pessoaBO.CdUF = .CdUF
			pessoaBO.CdCidade = .CdCidade


			If .DtInclusao <> Nothing Then
				pessoaBO.DtInclusao = .DtInclusao
			End If


			If .DsComplemento <> String.Empty Then
				pessoaBO.DsComplemento = .DsComplemento.Trim
			End If


			If .NmLogradouro <> String.Empty Then
				pessoaBO.NmLogradouro = .NmLogradouro.Trim
			End If


			If .DsPontoDeReferencia <> String.Empty Then
				pessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
			End If

		End With

		Dim comandoAtualizar As DbCommand

		comandoAtualizar = _consultarPessoaComandoAtualizar(BDados.Conexao)

		With comandoAtualizar
			With pessoaBO

				If .CdPessoa <> 0 Then
					comandoAtualizar.Parameters("@Cd_Pessoa").Value = .CdPessoa
				Else

					comandoAtualizar.Parameters("@Cd_Pessoa").Value = Convert.DBNull
				End If


				If .CdBairro <> 0 Then
					comandoAtualizar.Parameters("@Cd_Bairro").Value = .CdBairro
				Else

					comandoAtualizar.Parameters("@Cd_Bairro").Value = Convert.DBNull
				End If


				If .CdCgcCpf IsNot Nothing Then
					comandoAtualizar.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
				Else

					comandoAtualizar.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
				End If


				If .CdCidade <> 0 Then
					comandoAtualizar.Parameters("@Cd_Cidade").Value = .CdCidade
				Else

					comandoAtualizar.Parameters("@Cd_Cidade").Value = Convert.DBNull
				End If


				If .CdEp IsNot Nothing Then
					comandoAtualizar.Parameters("@Cd_Ep").Value = .CdEp
				Else

					comandoAtualizar.Parameters("@Cd_Ep").Value = Convert.DBNull
				End If


				If .CdIEstRg IsNot Nothing Then
					comandoAtualizar.Parameters("@Cd_IEstRg").Value = .CdIEstRg
				Else

					comandoAtualizar.Parameters("@Cd_IEstRg").Value = Convert.DBNull
				End If


				If .CdTipoLogradouro <> 0 Then
					comandoAtualizar.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
				Else

					comandoAtualizar.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
				End If


				If .CdTelefone IsNot Nothing Then
					comandoAtualizar.Parameters("@Cd_Telefone").Value = .CdTelefone
				Else

					comandoAtualizar.Parameters("@Cd_Telefone").Value = Convert.DBNull
				End If


				If .CdUF <> 0 Then
					comandoAtualizar.Parameters("@Cd_UF").Value = .CdUF
				Else

					comandoAtualizar.Parameters("@Cd_UF").Value = Convert.DBNull
				End If


				If .DsComplemento IsNot Nothing Then
					comandoAtualizar.Parameters("@Ds_Complemento").Value = .DsComplemento
				Else

					comandoAtualizar.Parameters("@Ds_Complemento").Value = Convert.DBNull
				End If


				If .DtFundNasc <> Nothing Then
					comandoAtualizar.Parameters("@Dt_FundNasc").Value = .DtFundNasc
				Else

					comandoAtualizar.Parameters("@Dt_FundNasc").Value = Convert.DBNull
				End If


				If .DtInclusao <> Nothing Then
					comandoAtualizar.Parameters("@Dt_Inclusao").Value = .DtInclusao
				Else

					comandoAtualizar.Parameters("@Dt_Inclusao").Value = Convert.DBNull
				End If


				If IsDBNull(.IcSincronizado) = False Then
					comandoAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else

					comandoAtualizar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If


				If .NmFantasia IsNot Nothing Then
					comandoAtualizar.Parameters("@Nm_Fantasia").Value = .NmFantasia
				Else

					comandoAtualizar.Parameters("@Nm_Fantasia").Value = Convert.DBNull
				End If


				If .NmFiliacao IsNot Nothing Then
					comandoAtualizar.Parameters("@Nm_Filiacao").Value = .NmFiliacao
				Else

					comandoAtualizar.Parameters("@Nm_Filiacao").Value = Convert.DBNull
				End If


				If .NmPessoa IsNot Nothing Then
					comandoAtualizar.Parameters("@Nm_Pessoa").Value = .NmPessoa
				Else

					comandoAtualizar.Parameters("@Nm_Pessoa").Value = Convert.DBNull
				End If


				If IsDBNull(.NoImovel) = False Then
					comandoAtualizar.Parameters("@No_Imovel").Value = .NoImovel
				Else

					comandoAtualizar.Parameters("@No_Imovel").Value = Convert.DBNull
				End If


				If IsDBNull(.NoTipoPessoa) = False Then
					comandoAtualizar.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
				Else

					comandoAtualizar.Parameters("@No_TipoPessoa").Value = Convert.DBNull
				End If


				If .NmLogradouro IsNot Nothing Then
					comandoAtualizar.Parameters("@Nm_Logradouro").Value = .NmLogradouro
				Else

					comandoAtualizar.Parameters("@Nm_Logradouro").Value = Convert.DBNull
				End If


				If .DsPontoDeReferencia IsNot Nothing Then
					comandoAtualizar.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
				Else

					comandoAtualizar.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
				End If

			End With
		End With

		Try

			comandoAtualizar.ExecuteNonQuery()

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comandoAtualizar, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Sub
	''' <summary>
	''' Deletes with the text from _consultarPessoaSQLDelete; the key is assigned after the command
	''' is built and is sent even when it is 0.
	''' </summary>
	Public Sub _excluirPessoa(ByRef BDados As BancoDeDados,
				 ByRef CdPessoa As Integer) Implements ITransportadorDAL._excluirPessoa
		Dim comandoExcluir As DbCommand

		comandoExcluir = _consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

		With comandoExcluir

			.Parameters("@Cd_Pessoa").Value = CdPessoa

		End With

		Try

			comandoExcluir.ExecuteNonQuery()

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comandoExcluir, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Sub
	''' <summary>
	''' Same existence test as _existe, including the Nothing-equals-empty result for no row, but
	''' the query text comes from PessoaDALSQL._existeSQLSelect instead of TransportadorDALSQL.
	''' </summary>
	Public Function _existePessoa(ByRef BDados As BancoDeDados,
				 ByRef CdPessoa As Integer) As Boolean Implements ITransportadorDAL._existePessoa
		Dim SQL As String
		Dim comando As SqlClient.SqlCommand
		Dim resultado As String

		SQL = PessoaDALSQL._existeSQLSelect(CdPessoa)

		comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' cria os parâmetros de acordo com os dados informados
		If CdPessoa <> 0 Then
			With comando
				' adiciona o parâmetro
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				' popula o parâmetro com o valor
				.Parameters("@CdPessoa").Value = CdPessoa

			End With

		End If

		Try

			resultado = comando.ExecuteScalar()

			If resultado <> String.Empty Then
				Return True
			Else
				Return False

			End If

		Catch errSql As SqlClient.SqlException

			Throw New ExecuteSqlException( _
			  BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, errSql), errSql)

		Catch ex As Exception

			Throw ex

		End Try
	End Function

#End Region

#Region "Parâmetros Command da Tabela do User"

	''' <summary>
	''' Builds, but does not run, the insert command. Each parameter gets a SQL Server type, a size
	''' and a source column name. The source column matters only when the command is used with a
	''' data adapter; here _incluir sets the values by name.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarSQLInsert()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, conexao)

		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		' Sizes on fixed-length types such as Int and Bit do not change the value sent.
		command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		command.Parameters.Add("@No_RNTRC", SqlDbType.Int, 10, "No_RNTRC")
		command.Parameters.Add("@No_TipoProprietario", SqlDbType.Int, 10, "No_TipoProprietario")


		Return command
	End Function

	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarSQLUpdate()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, conexao)

		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		command.Parameters.Add("@No_RNTRC", SqlDbType.Int, 10, "No_RNTRC")
		command.Parameters.Add("@No_TipoProprietario", SqlDbType.Int, 10, "No_TipoProprietario")


		Return command
	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoa As Integer) As DbCommand
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarSQLDelete()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, conexao)

		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

		Return command
	End Function

#End Region

	''' <summary>
	''' Declares the twenty person parameters in the same order the fill code in _IncluirPessoa
	''' uses. SQL Server binds named parameters by name, not by position.
	''' </summary>
	Private Function _consultarPessoaComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarPessoaSQLInsert()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, conexao)

		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		command.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
		' For VarChar parameters the size caps the text sent: a value longer than 18 characters
		' for @Cd_CgcCpf is cut to 18 by the provider before it reaches the server.
		command.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
		command.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
		command.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
		command.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
		command.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
		command.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
		command.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
		command.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
		command.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
		command.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
		' A size of 0 leaves the length to be taken from each assigned value.
		command.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
		command.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
		command.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
		command.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
		command.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
		command.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
		command.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
		command.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")

		Return command
	End Function

	''' <summary>
	''' Same declarations as the insert builder, over _consultarPessoaSQLUpdate. Both lists must
	''' stay in step with the fill code in _alterarPessoa.
	''' </summary>
	Private Function _consultarPessoaComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarPessoaSQLUpdate()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, conexao)

		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		command.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
		command.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
		command.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
		command.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
		command.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
		command.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
		command.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
		command.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
		command.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
		command.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
		command.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
		command.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
		command.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
		command.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
		command.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
		command.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
		command.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
		command.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
		command.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")

		Return command
	End Function

	Private Function _consultarPessoaComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoa As Integer) As DbCommand
		Dim SQL As String
		Dim command As SqlClient.SqlCommand

		' monta a query
		SQL = TransportadorDALSQL._consultarPessoaSQLDelete()

		' requisita um objeto SqlCommand
		command = New SqlClient.SqlCommand(SQL, conexao)

		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

		Return command
	End Function


End Class
