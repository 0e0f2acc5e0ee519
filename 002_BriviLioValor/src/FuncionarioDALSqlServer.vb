' Maps employee records and their linked person records between business objects and SQL Server,
' implementing IFuncionarioDAL. Each method builds a SqlCommand on BDados.Conexao, either from SQL
' text that FuncionarioDALSQL (or PessoaDALSQL, for the person existence check) returns or from a
' private builder that pre-declares typed parameters. It then binds values and executes. Lookups
' return an open data reader or a scalar; writes copy FuncionarioBO fields into parameters,
' sending DBNull for values treated as unset. The class keeps no fields, so calls share only the
' connection passed in. Each method turns a SqlException into an ExecuteSqlException.
Imports BriviLio.Valor.Comum

''' -----------------------------------------------------------------------------
''' Class	 : FuncionarioDALSqlServer
''' -----------------------------------------------------------------------------
Public Class FuncionarioDALSqlServer

	Implements Global.BriviLio.Valor.IFuncionarioDAL

#Region " Campos "
#End Region ' Campos

#Region " Construtores "
#End Region ' Construtores

#Region " Métodos "

#Region " _consultar "

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdFuncionario As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmFuncionario As String = "", Optional CdCgcCpf As String = "", Optional CdIEstRg As String = "") As System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IFuncionarioDAL._consultar

		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._consultarSQLSelect(CdFuncionario, CdPessoaUsuaria, NmFuncionario, CdCgcCpf, CdIEstRg)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		'	Define os parâmetros.
		If CdFuncionario <> 0 Then
			' This parameter is added only under the same nonzero condition the SQL builder sees;
			' a placeholder without a parameter, or the reverse, fails at execution.
			With _Comando
				' The parameter is declared first and then looked up by name to set its value, so
				' both spellings must match the placeholder in the SQL text exactly.
				.Parameters.Add("@CdFuncionario", System.Data.SqlDbType.Int)
				.Parameters("@CdFuncionario").Value = CdFuncionario
			End With
		End If
		' The user-person code filters independently of the employee code; both, either or neither
		' may be bound.
		If CdPessoaUsuaria <> 0 Then
			With _Comando
				.Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		' In Visual Basic a Nothing string compares equal to String.Empty, so both a Nothing name
		' and an empty name skip this filter.
		If NmFuncionario <> String.Empty Then
			With _Comando
				' No size is given for these VarChar parameters, so SqlClient takes the length
				' from the assigned value.
				.Parameters.Add("@NmFuncionario", System.Data.SqlDbType.VarChar)
				.Parameters("@NmFuncionario").Value = NmFuncionario
			End With
		End If
		' The document code filter follows the same empty-means-absent rule as the name filter.
		If CdCgcCpf <> String.Empty Then
			With _Comando
				.Parameters.Add("@CdCgcCpf", System.Data.SqlDbType.VarChar)
				.Parameters("@CdCgcCpf").Value = CdCgcCpf
			End With
		End If
		' The last optional filter, bound only when a non-empty value was passed.
		If CdIEstRg <> String.Empty Then
			With _Comando
				.Parameters.Add("@CdIEstRg", System.Data.SqlDbType.VarChar)
				.Parameters("@CdIEstRg").Value = CdIEstRg
			End With
		End If

		' ExecuteReader needs BDados.Conexao to be open; the reader then occupies that connection
		' until the caller closes it.
		Try
			Dim leitor As System.Data.SqlClient.SqlDataReader
			' Returning before closing is deliberate: the caller consumes the rows through the
			' DbDataReader base type.
			leitor = _Comando.ExecuteReader

			' Closing this reader does not close the connection, because no CommandBehavior was
			' requested.
			Return leitor

		Catch SqlEx As System.Data.SqlClient.SqlException
			' The server error becomes an ExecuteSqlException whose message is built from the
			' command and the SqlException by Conversor.ParaString.MergeSqlEParametro, with the
			' original exception passed along.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			' Errors other than SqlException, such as a closed connection, are rethrown to the
			' caller without wrapping.
			Throw ex

		End Try

	End Function

#End Region '_consultar

#Region " _obter "

	''' <summary>
	''' Fetches one employee by the code pair, returning an open reader. Either key left at zero is
	''' omitted from both the SQL text and the parameters, so the row set can be wider than a single
	''' record when only one key is given.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IFuncionarioDAL._obter
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._obterSQLSelect(CdFuncionario, CdPessoaUsuaria)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Define os parâmetros.
		If CdFuncionario <> 0 Then
			' The placeholder here is @CdFuncionario, without the underscore used by the insert
			' and update commands; each name must match the text its own SQL builder produces.
			With _Comando
				' @Cd_Funcionario.
				.Parameters.Add("@CdFuncionario", System.Data.SqlDbType.Int)
				.Parameters("@CdFuncionario").Value = CdFuncionario
			End With
		End If

		' Bound only when nonzero, mirroring the condition handed to _obterSQLSelect.
		If CdPessoaUsuaria <> 0 Then
			With _Comando
				' @Cd_PessoaUsuaria.
				.Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' Dispara o comando.
		Try
			Dim leitor As System.Data.SqlClient.SqlDataReader
			' The reader stays open on the shared connection, so the caller must close it before
			' running another command there.
			leitor = _Comando.ExecuteReader
			Return leitor

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

	''' <summary>
	''' Looks up an employee by document code and returns an open reader. An empty or Nothing code
	''' adds no parameter, so the SQL text from _obteFuncionarioPeloCdCgcCpfSQL must not contain the
	''' placeholder in that case.
	''' </summary>
	Public Function _obteFuncionarioPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByRef CdCgcCpf As String) As System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IFuncionarioDAL._obteFuncionarioPeloCdCgcCpf
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._obteFuncionarioPeloCdCgcCpfSQL(CdCgcCpf)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Define os parâmetros.
		If CdCgcCpf <> String.Empty Then
			' The VarChar parameter takes its length from the value, so the full code is sent.
			With _Comando
				' @CdCgcCpf.
				.Parameters.Add("@CdCgcCpf", System.Data.SqlDbType.VarChar)
				.Parameters("@CdCgcCpf").Value = CdCgcCpf
			End With
		End If

		' Dispara o comando.
		Try
			Dim leitor As System.Data.SqlClient.SqlDataReader
			' As with the other lookups, ownership of the reader passes to the caller.
			leitor = _Comando.ExecuteReader
			Return leitor

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region ' _obter

#Region " _incluir "

	''' <summary>
	''' Inserts one employee row from FuncionarioBO. The parameter set comes pre-declared from
	''' _consultarComandoIncluir, and every parameter declared there is given a value below. Numeric
	''' codes equal to zero, Nothing strings and unset dates become NULL. Other fields become NULL
	''' only when they hold DBNull.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO) Implements Global.BriviLio.Valor.IFuncionarioDAL._incluir

		Dim _Comando As System.Data.Common.DbCommand
		' A new command is built on every call, so parameter values never carry over between
		' inserts.
		_Comando = Me._consultarComandoIncluir(BDados.Conexao)

		' Each parameter the builder declares must get a value here: a parameter whose Value stays
		' Nothing is not sent, and SqlClient then reports it as not supplied.
		With FuncionarioBO
			' @Cd_Banco.
			If Not IsDBNull(.CdBanco) Then
				' Goes to NULL only when the property holds DBNull.Value itself; any other value,
				' zero included, is sent as is.
				_Comando.Parameters("@Cd_Banco").Value = .CdBanco
			Else
				_Comando.Parameters("@Cd_Banco").Value = DBNull.Value
			End If

			' @Cd_Agencia.
			If .CdAgencia IsNot Nothing Then
				' Strings are tested against Nothing, not emptiness, so an empty agency code is
				' stored as an empty string rather than NULL.
				_Comando.Parameters("@Cd_Agencia").Value = .CdAgencia
			Else
				_Comando.Parameters("@Cd_Agencia").Value = DBNull.Value
			End If

			' @Dv_Agencia.
			If .DvAgencia <> 0 Then
				' Zero is treated as unset, so a check digit of 0 cannot be stored: 0 becomes NULL
				' while 5 is sent as 5.
				_Comando.Parameters("@Dv_Agencia").Value = .DvAgencia
			Else
				_Comando.Parameters("@Dv_Agencia").Value = DBNull.Value
			End If

			' @Cd_Conta.
			If .CdConta IsNot Nothing Then
				' The account code follows the string rule: Nothing becomes NULL, an empty string
				' is stored as empty.
				_Comando.Parameters("@Cd_Conta").Value = .CdConta
			Else
				_Comando.Parameters("@Cd_Conta").Value = DBNull.Value
			End If

			'@Dv_Conta
			If .DvConta <> 0 Then
				' Same zero-as-unset rule as the agency check digit.
				_Comando.Parameters("@Dv_Conta").Value = .DvConta
			Else
				_Comando.Parameters("@Dv_Conta").Value = DBNull.Value
			End If

			' @Cd_CidadeNaturalidade.
			If Not IsDBNull(.CdCidadeNaturalidade) Then
				' DBNull-tested like the bank code, so a zero city code is sent as zero, unlike
				' the zero-tested fields around it.
				_Comando.Parameters("@Cd_CidadeNaturalidade").Value = .CdCidadeNaturalidade
			Else
				_Comando.Parameters("@Cd_CidadeNaturalidade").Value = DBNull.Value
			End If

			' @Cd_Funcao.
			If .CdFuncao <> 0 Then
				' A zero function code is stored as NULL.
				_Comando.Parameters("@Cd_Funcao").Value = .CdFuncao
			Else
				_Comando.Parameters("@Cd_Funcao").Value = DBNull.Value
			End If

			' @Cd_Funcionario.
			If .CdFuncionario <> 0 Then
				' The employee code is zero-tested, so an unassigned code 0 reaches the INSERT as
				' NULL.
				_Comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
			Else
				_Comando.Parameters("@Cd_Funcionario").Value = DBNull.Value
			End If

			' @Cd_HorarioTrabalho.
			If Not IsDBNull(.CdHorarioTrabalho) Then
				' DBNull-tested; zero passes through unchanged.
				_Comando.Parameters("@Cd_HorarioTrabalho").Value = .CdHorarioTrabalho
			Else
				_Comando.Parameters("@Cd_HorarioTrabalho").Value = DBNull.Value
			End If

			' @Cd_PessoaUsuaria.
			If .CdPessoaUsuaria <> 0 Then
				' A zero user-person code becomes NULL, the same as the employee code.
				_Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				_Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If

			' @Cd_TipoEstadoCivil.
			If Not IsDBNull(.CdTipoEstadoCivil) Then
				' DBNull-tested; any other value is sent unchanged.
				_Comando.Parameters("@Cd_TipoEstadoCivil").Value = .CdTipoEstadoCivil
			Else
				_Comando.Parameters("@Cd_TipoEstadoCivil").Value = DBNull.Value
			End If

			' @Cd_UFNaturalidade.
			If Not .CdUFNaturalidade Is Nothing Then
				' The Is Nothing form here is equivalent to IsNot Nothing used on the other
				' strings.
				_Comando.Parameters("@Cd_UFNaturalidade").Value = .CdUFNaturalidade
			Else
				_Comando.Parameters("@Cd_UFNaturalidade").Value = DBNull.Value
			End If

			' @Dt_Admissao.
			If .DtAdmissao <> Nothing Then
				' Comparing with Nothing tests for the type's default value; for a Date that is
				' the minimum date, which is sent as NULL instead of being stored.
				_Comando.Parameters("@Dt_Admissao").Value = .DtAdmissao
			Else
				_Comando.Parameters("@Dt_Admissao").Value = DBNull.Value
			End If

			' @Dt_Demissao.
			If .DtDemissao <> Nothing Then
				' An employee with no dismissal date keeps the default Date and so gets NULL.
				_Comando.Parameters("@Dt_Demissao").Value = .DtDemissao
			Else
				_Comando.Parameters("@Dt_Demissao").Value = DBNull.Value
			End If

			' @Fl_PermitirDigNumCracha.
			If Not IsDBNull(.FlPermitirDigNumCracha) Then
				' DBNull-tested; any other value is sent unchanged into the Int parameter.
				_Comando.Parameters("@Fl_PermitirDigNumCracha").Value = .FlPermitirDigNumCracha
			Else
				_Comando.Parameters("@Fl_PermitirDigNumCracha").Value = DBNull.Value
			End If

			' @Ic_Sincronizado.
			If Not IsDBNull(.IcSincronizado) Then
				' DBNull-tested; the value goes into a Bit parameter.
				_Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				_Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If

			' @Nm_CatCNH.
			If .NmCatCNH IsNot Nothing Then
				' The parameter is VarChar 5; SqlClient sends at most that many characters of a
				' longer value.
				_Comando.Parameters("@Nm_CatCNH").Value = .NmCatCNH
			Else
				_Comando.Parameters("@Nm_CatCNH").Value = DBNull.Value
			End If

			' @Nm_CategoriaCertAlistamento
			If .NmCategoriaCertAlistamento IsNot Nothing Then
				' VarChar 8 in the builder bounds how much of this value is sent.
				_Comando.Parameters("@Nm_CategoriaCertAlistamento").Value = .NmCategoriaCertAlistamento
			Else
				_Comando.Parameters("@Nm_CategoriaCertAlistamento").Value = DBNull.Value
			End If

			' @Nm_CertAlistamento
			If .NmCertAlistamento IsNot Nothing Then
				' VarChar 25 in the builder bounds how much of this value is sent.
				_Comando.Parameters("@Nm_CertAlistamento").Value = .NmCertAlistamento
			Else
				_Comando.Parameters("@Nm_CertAlistamento").Value = DBNull.Value
			End If

			' @Nm_CNH.
			If .NmCNH IsNot Nothing Then
				' Also bounded at 25 characters by the builder.
				_Comando.Parameters("@Nm_CNH").Value = .NmCNH
			Else
				_Comando.Parameters("@Nm_CNH").Value = DBNull.Value
			End If

			' @Nm_Conjuge.
			If .NmConjuge IsNot Nothing Then
				' The builder sizes this at 45, so a 50-character name is sent as its first 45
				' characters.
				_Comando.Parameters("@Nm_Conjuge").Value = .NmConjuge
			Else
				_Comando.Parameters("@Nm_Conjuge").Value = DBNull.Value
			End If

			' @Nm_CTPS.
			If .NmCTPS IsNot Nothing Then
				' VarChar 10 in the builder.
				_Comando.Parameters("@Nm_CTPS").Value = .NmCTPS
			Else
				_Comando.Parameters("@Nm_CTPS").Value = DBNull.Value
			End If

			' @Nm_SerieCertAlistamento
			If .NmSerieCertAlistamento IsNot Nothing Then
				' VarChar 8 in the builder.
				_Comando.Parameters("@Nm_SerieCertAlistamento").Value = .NmSerieCertAlistamento
			Else
				_Comando.Parameters("@Nm_SerieCertAlistamento").Value = DBNull.Value
			End If

			' @Nm_SerieCTPS.
			If .NmSerieCTPS IsNot Nothing Then
				' VarChar 10 in the builder.
				_Comando.Parameters("@Nm_SerieCTPS").Value = .NmSerieCTPS
			Else
				_Comando.Parameters("@Nm_SerieCTPS").Value = DBNull.Value
			End If

			' @No_PisPasep.
			If .NoPisPasep IsNot Nothing Then
				' VarChar 11 in the builder; empty strings are sent as empty, not NULL.
				_Comando.Parameters("@No_PisPasep").Value = .NoPisPasep
			Else
				_Comando.Parameters("@No_PisPasep").Value = DBNull.Value
			End If

			' @No_SecaoEleitoral.
			If .NoSecaoEleitoral IsNot Nothing Then
				' VarChar 4 in the builder.
				_Comando.Parameters("@No_SecaoEleitoral").Value = .NoSecaoEleitoral
			Else
				_Comando.Parameters("@No_SecaoEleitoral").Value = DBNull.Value
			End If

			' @No_TituloEleitor.
			If .NoTituloEleitor IsNot Nothing Then
				' VarChar 13 in the builder.
				_Comando.Parameters("@No_TituloEleitor").Value = .NoTituloEleitor
			Else
				_Comando.Parameters("@No_TituloEleitor").Value = DBNull.Value
			End If

			' @No_ZonaEleitoral.
			If .NoZonaEleitoral IsNot Nothing Then
				' VarChar 3 in the builder.
				_Comando.Parameters("@No_ZonaEleitoral").Value = .NoZonaEleitoral
			Else
				_Comando.Parameters("@No_ZonaEleitoral").Value = DBNull.Value
			End If

			' @Qt_DepMenor14Anos.
			If Not IsDBNull(.QtDepMenor14Anos) Then
				' DBNull-tested, so zero dependants are stored as 0 rather than NULL.
				_Comando.Parameters("@Qt_DepMenor14Anos").Value = .QtDepMenor14Anos
			Else
				_Comando.Parameters("@Qt_DepMenor14Anos").Value = DBNull.Value
			End If

			' @Qt_HorasBancoHoras.
			If Not IsDBNull(.QtHorasBancoHoras) Then
				' DBNull-tested; a zero balance is sent as 0.
				_Comando.Parameters("@Qt_HorasBancoHoras").Value = .QtHorasBancoHoras
			Else
				_Comando.Parameters("@Qt_HorasBancoHoras").Value = DBNull.Value
			End If

			' @Tp_GrauInstrucao.
			If Not IsDBNull(.TpGrauInstrucao) Then
				' DBNull-tested; any other value is sent unchanged.
				_Comando.Parameters("@Tp_GrauInstrucao").Value = .TpGrauInstrucao
			Else
				_Comando.Parameters("@Tp_GrauInstrucao").Value = DBNull.Value
			End If

			' @Tp_Nacionalidade.
			If Not IsDBNull(.TpNacionalidade) Then
				' DBNull-tested; any other value is sent unchanged.
				_Comando.Parameters("@Tp_Nacionalidade").Value = .TpNacionalidade
			Else
				_Comando.Parameters("@Tp_Nacionalidade").Value = DBNull.Value
			End If

			' @Tp_OptanteValeTransporte.
			If Not IsDBNull(.TpOptanteValeTransporte) Then
				' DBNull-tested; any other value is sent unchanged.
				_Comando.Parameters("@Tp_OptanteValeTransporte").Value = .TpOptanteValeTransporte
			Else
				_Comando.Parameters("@Tp_OptanteValeTransporte").Value = DBNull.Value
			End If

			' @Tp_Sexo.
			If Not IsDBNull(.TpSexo) Then
				' DBNull-tested; any other value is sent unchanged.
				_Comando.Parameters("@Tp_Sexo").Value = .TpSexo
			Else
				_Comando.Parameters("@Tp_Sexo").Value = DBNull.Value
			End If

			' @No_Cor
			If Not IsDBNull(.NoCor) Then
				' The last parameter the builder declares; after it every declared parameter has a
				' value.
				_Comando.Parameters("@No_Cor").Value = .NoCor
			Else
				_Comando.Parameters("@No_Cor").Value = DBNull.Value
			End If
		End With

		' Dispara o comando.
		Try
			' The affected row count is discarded, so the caller learns of failure only through an
			' exception.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			' A constraint or type error on insert surfaces as ExecuteSqlException, with the
			' command and the server error merged into its message.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			' Any other exception is rethrown unchanged.
			Throw ex

		End Try

	End Sub

#End Region ' _incluir

#Region " _alterar "

	''' <summary>
	''' Updates one employee row with the same field mapping as _incluir but on the command from
	''' _consultarComandoAtualizar. Which parameters select the row is decided by the update text
	''' from FuncionarioDALSQL. A change to the NULL rules in one method has to be mirrored in the
	''' other to keep inserts and updates consistent.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO) Implements Global.BriviLio.Valor.IFuncionarioDAL._alterar

		Dim _Comando As System.Data.Common.DbCommand
		' A fresh update command is built per call, with the same parameter list as the insert
		' builder.
		_Comando = Me._consultarComandoAtualizar(BDados.Conexao)

		' The full record is written back: fields left unset on the BO overwrite stored values
		' with NULL rather than keeping them.
		With FuncionarioBO
			' @Cd_Banco.
			If Not IsDBNull(.CdBanco) Then
				_Comando.Parameters("@Cd_Banco").Value = .CdBanco
			Else
				_Comando.Parameters("@Cd_Banco").Value = DBNull.Value
			End If

			' @Cd_Agencia.
			If .CdAgencia IsNot Nothing Then
				_Comando.Parameters("@Cd_Agencia").Value = .CdAgencia
			Else
				_Comando.Parameters("@Cd_Agencia").Value = DBNull.Value
			End If

			' @Dv_Agencia.
			If .DvAgencia <> 0 Then
				' Zero-tested, so a check digit of 0 is written as NULL.
				_Comando.Parameters("@Dv_Agencia").Value = .DvAgencia
			Else
				_Comando.Parameters("@Dv_Agencia").Value = DBNull.Value
			End If

			' @Cd_Conta.
			If .CdConta IsNot Nothing Then
				_Comando.Parameters("@Cd_Conta").Value = .CdConta
			Else
				_Comando.Parameters("@Cd_Conta").Value = DBNull.Value
			End If

			'@Dv_Conta
			If .DvConta <> 0 Then
				_Comando.Parameters("@Dv_Conta").Value = .DvConta
			Else
				_Comando.Parameters("@Dv_Conta").Value = DBNull.Value
			End If

			' @Cd_CidadeNaturalidade.
			If Not IsDBNull(.CdCidadeNaturalidade) Then
				' DBNull-tested; zero is written as zero.
				_Comando.Parameters("@Cd_CidadeNaturalidade").Value = .CdCidadeNaturalidade
			Else
				_Comando.Parameters("@Cd_CidadeNaturalidade").Value = DBNull.Value
			End If

			' @Cd_Funcao.
			If .CdFuncao <> 0 Then
				_Comando.Parameters("@Cd_Funcao").Value = .CdFuncao
			Else
				_Comando.Parameters("@Cd_Funcao").Value = DBNull.Value
			End If

			' @Cd_Funcionario.
			If .CdFuncionario <> 0 Then
				' If the update text uses this parameter to find the row, an employee code of 0
				' becomes NULL and matches no row.
				_Comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
			Else
				_Comando.Parameters("@Cd_Funcionario").Value = DBNull.Value
			End If

			' @Cd_HorarioTrabalho.
			If Not IsDBNull(.CdHorarioTrabalho) Then
				_Comando.Parameters("@Cd_HorarioTrabalho").Value = .CdHorarioTrabalho
			Else
				_Comando.Parameters("@Cd_HorarioTrabalho").Value = DBNull.Value
			End If

			' @Cd_PessoaUsuaria.
			If .CdPessoaUsuaria <> 0 Then
				' Zero becomes NULL here too, with the same effect on row matching as the employee
				' code.
				_Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				_Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If

			' @Cd_TipoEstadoCivil.
			If Not IsDBNull(.CdTipoEstadoCivil) Then
				_Comando.Parameters("@Cd_TipoEstadoCivil").Value = .CdTipoEstadoCivil
			Else
				_Comando.Parameters("@Cd_TipoEstadoCivil").Value = DBNull.Value
			End If

			' @Cd_UFNaturalidade.
			If Not .CdUFNaturalidade Is Nothing Then
				_Comando.Parameters("@Cd_UFNaturalidade").Value = .CdUFNaturalidade
			Else
				_Comando.Parameters("@Cd_UFNaturalidade").Value = DBNull.Value
			End If

			' @Dt_Admissao.
			If .DtAdmissao <> Nothing Then
				' A default Date clears the stored admission date to NULL.
				_Comando.Parameters("@Dt_Admissao").Value = .DtAdmissao
			Else
				_Comando.Parameters("@Dt_Admissao").Value = DBNull.Value
			End If

			' @Dt_Demissao.
			If .DtDemissao <> Nothing Then
				' Leaving the dismissal date unset clears any stored dismissal date.
				_Comando.Parameters("@Dt_Demissao").Value = .DtDemissao
			Else
				_Comando.Parameters("@Dt_Demissao").Value = DBNull.Value
			End If

			' @Fl_PermitirDigNumCracha.
			If Not IsDBNull(.FlPermitirDigNumCracha) Then
				_Comando.Parameters("@Fl_PermitirDigNumCracha").Value = .FlPermitirDigNumCracha
			Else
				_Comando.Parameters("@Fl_PermitirDigNumCracha").Value = DBNull.Value
			End If

			' @Ic_Sincronizado.
			If Not IsDBNull(.IcSincronizado) Then
				' DBNull-tested; the value goes into a Bit parameter.
				_Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				_Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If

			' @Nm_CatCNH.
			If .NmCatCNH IsNot Nothing Then
				_Comando.Parameters("@Nm_CatCNH").Value = .NmCatCNH
			Else
				_Comando.Parameters("@Nm_CatCNH").Value = DBNull.Value
			End If

			' @Nm_CategoriaCertAlistamento
			If .NmCategoriaCertAlistamento IsNot Nothing Then
				_Comando.Parameters("@Nm_CategoriaCertAlistamento").Value = .NmCategoriaCertAlistamento
			Else
				_Comando.Parameters("@Nm_CategoriaCertAlistamento").Value = DBNull.Value
			End If

			' @Nm_CertAlistamento
			If .NmCertAlistamento IsNot Nothing Then
				_Comando.Parameters("@Nm_CertAlistamento").Value = .NmCertAlistamento
			Else
				_Comando.Parameters("@Nm_CertAlistamento").Value = DBNull.Value
			End If

			' @Nm_CNH.
			If .NmCNH IsNot Nothing Then
				_Comando.Parameters("@Nm_CNH").Value = .NmCNH
			Else
				_Comando.Parameters("@Nm_CNH").Value = DBNull.Value
			End If

			' @Nm_Conjuge.
			If .NmConjuge IsNot Nothing Then
				_Comando.Parameters("@Nm_Conjuge").Value = .NmConjuge
			Else
				_Comando.Parameters("@Nm_Conjuge").Value = DBNull.Value
			End If

			' @Nm_CTPS.
			If .NmCTPS IsNot Nothing Then
				_Comando.Parameters("@Nm_CTPS").Value = .NmCTPS
			Else
				_Comando.Parameters("@Nm_CTPS").Value = DBNull.Value
			End If

			' @Nm_SerieCertAlistamento
			If .NmSerieCertAlistamento IsNot Nothing Then
				_Comando.Parameters("@Nm_SerieCertAlistamento").Value = .NmSerieCertAlistamento
			Else
				_Comando.Parameters("@Nm_SerieCertAlistamento").Value = DBNull.Value
			End If

			' @Nm_SerieCTPS.
			If .NmSerieCTPS IsNot Nothing Then
				_Comando.Parameters("@Nm_SerieCTPS").Value = .NmSerieCTPS
			Else
				_Comando.Parameters("@Nm_SerieCTPS").Value = DBNull.Value
			End If

			' @No_PisPasep.
			If .NoPisPasep IsNot Nothing Then
				_Comando.Parameters("@No_PisPasep").Value = .NoPisPasep
			Else
				_Comando.Parameters("@No_PisPasep").Value = DBNull.Value
			End If

			' @No_SecaoEleitoral.
			If .NoSecaoEleitoral IsNot Nothing Then
				_Comando.Parameters("@No_SecaoEleitoral").Value = .NoSecaoEleitoral
			Else
				_Comando.Parameters("@No_SecaoEleitoral").Value = DBNull.Value
			End If

			' @No_TituloEleitor.
			If .NoTituloEleitor IsNot Nothing Then
				_Comando.Parameters("@No_TituloEleitor").Value = .NoTituloEleitor
			Else
				_Comando.Parameters("@No_TituloEleitor").Value = DBNull.Value
			End If

			' @No_ZonaEleitoral.
			If .NoZonaEleitoral IsNot Nothing Then
				_Comando.Parameters("@No_ZonaEleitoral").Value = .NoZonaEleitoral
			Else
				_Comando.Parameters("@No_ZonaEleitoral").Value = DBNull.Value
			End If

			' @Qt_DepMenor14Anos.
			If Not IsDBNull(.QtDepMenor14Anos) Then
				_Comando.Parameters("@Qt_DepMenor14Anos").Value = .QtDepMenor14Anos
			Else
				_Comando.Parameters("@Qt_DepMenor14Anos").Value = DBNull.Value
			End If

			' @Qt_HorasBancoHoras.
			If Not IsDBNull(.QtHorasBancoHoras) Then
				_Comando.Parameters("@Qt_HorasBancoHoras").Value = .QtHorasBancoHoras
			Else
				_Comando.Parameters("@Qt_HorasBancoHoras").Value = DBNull.Value
			End If

			' @Tp_GrauInstrucao.
			If Not IsDBNull(.TpGrauInstrucao) Then
				_Comando.Parameters("@Tp_GrauInstrucao").Value = .TpGrauInstrucao
			Else
				_Comando.Parameters("@Tp_GrauInstrucao").Value = DBNull.Value
			End If

			' @Tp_Nacionalidade.
			If Not IsDBNull(.TpNacionalidade) Then
				_Comando.Parameters("@Tp_Nacionalidade").Value = .TpNacionalidade
			Else
				_Comando.Parameters("@Tp_Nacionalidade").Value = DBNull.Value
			End If

			' @Tp_OptanteValeTransporte.
			If Not IsDBNull(.TpOptanteValeTransporte) Then
				_Comando.Parameters("@Tp_OptanteValeTransporte").Value = .TpOptanteValeTransporte
			Else
				_Comando.Parameters("@Tp_OptanteValeTransporte").Value = DBNull.Value
			End If

			' @Tp_Sexo.
			If Not IsDBNull(.TpSexo) Then
				_Comando.Parameters("@Tp_Sexo").Value = .TpSexo
			Else
				_Comando.Parameters("@Tp_Sexo").Value = DBNull.Value
			End If

			' @No_Cor
			If Not IsDBNull(.NoCor) Then
				' The last field; the update builder declares no further parameters.
				_Comando.Parameters("@No_Cor").Value = .NoCor
			Else
				_Comando.Parameters("@No_Cor").Value = DBNull.Value
			End If
		End With

		' Dispara o comando.
		Try
			' No row count is checked, so an update that matches no row completes without an
			' error.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			' Server-side failures are wrapped the same way as in the other methods.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _alterar

#Region " _excluir "

	''' <summary>
	''' Deletes the employee row identified by the code pair. Unlike _incluir, both values are
	''' assigned unconditionally, so a zero code is sent as 0 rather than NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) Implements Global.BriviLio.Valor.IFuncionarioDAL._excluir
		Dim _Comando As System.Data.Common.DbCommand
		' The builder declares @Cd_Funcionario and @Cd_PessoaUsuaria; their values are assigned
		' here.
		_Comando = Me._consultarComandoExcluir(BDados.Conexao, CdFuncionario, CdPessoaUsuaria)

		' Parameters are looked up by name and must match those declared in
		' _consultarComandoExcluir.
		With _Comando
			' @Cd_Funcionario
			.Parameters("@Cd_Funcionario").Value = CdFuncionario

			' @Cd_PessoaUsuaria
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		End With

		' Dispara o comando.
		Try
			' Deleting a nonexistent pair is not detected, because the row count is ignored.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			' A server error, for example from a referencing row, is wrapped in
			' ExecuteSqlException.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _excluir

#Region " _existe "

	''' <summary>
	''' Reports whether the code pair exists by reading the first column of the first row of the
	''' existence query. Zero keys are left out of the filter, just as in _obter.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements Global.BriviLio.Valor.IFuncionarioDAL._existe
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._existeSQLSelect(CdFuncionario, CdPessoaUsuaria)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Define os parâmetros.
		If CdFuncionario <> 0 Then
			' Bound under the same condition passed to _existeSQLSelect so the placeholders line
			' up.
			With _Comando
				' @CdFuncionario.
				.Parameters.Add("@CdFuncionario", System.Data.SqlDbType.Int)
				.Parameters("@CdFuncionario").Value = CdFuncionario
			End With
		End If
		' The second key is optional in the same way.
		If CdPessoaUsuaria <> 0 Then
			With _Comando
				' @CdPessoaUsuaria.
				.Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' Dispara o comando.
		Dim _Valor As String
		Try
			' ExecuteScalar returns Nothing when the query yields no row, and the assignment
			' converts it to a String.
			_Valor = _Comando.ExecuteScalar

			' Visual Basic treats Nothing as equal to String.Empty, so no row gives False; a first
			' column of 12 gives "12" and so True.
			If _Valor <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region ' _existe

#Region " _consultarIdentificador "

	''' <summary>
	''' Returns the identifier produced by _consultarSQLSelectIdentificador as an Integer. The
	''' scalar Object is converted implicitly, so a Nothing result comes back as 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements Global.BriviLio.Valor.IFuncionarioDAL._consultarIdentificador
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._consultarSQLSelectIdentificador()

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Dispara o comando.
		Try
			' The Return converts the scalar implicitly to Integer.
			Return _Comando.ExecuteScalar

		Catch SqlEx As System.Data.SqlClient.SqlException
			' Server errors are wrapped the same way as in the other methods.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region ' _consultarIdentificador

#Region " _obterNoCheckSum "

	''' <summary>
	''' Reads the stored checksum for the code pair. It returns 0 when the column is NULL, and
	''' otherwise converts the scalar with CInt.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As Global.BriviLio.Valor.Comum.BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements Global.BriviLio.Valor.IFuncionarioDAL._obterNoCheckSum
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._obterNoCheckSumSQLSelect(CdFuncionario, CdPessoaUsuaria)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		'	Define os parâmetros.
		If CdFuncionario <> 0 Then
			' Optional key, bound only when nonzero, mirroring the SQL builder.
			With _Comando
				.Parameters.Add("@CdFuncionario", System.Data.SqlDbType.Int)
				.Parameters("@CdFuncionario").Value = CdFuncionario
			End With
		End If
		' Same rule for the user-person code.
		If CdPessoaUsuaria <> 0 Then
			With _Comando
				.Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' Dispara o comando.
		Try
			' This execution only tests for DBNull; a NULL checksum yields 0 without running the
			' query again.
			If IsDBNull(_Comando.ExecuteScalar) Then
				Return 0
			Else
				' The query runs again here, and CInt converts that second result; a stored 4521
				' returns 4521.
				Return CInt(_Comando.ExecuteScalar)
			End If

		Catch SqlEx As System.Data.SqlClient.SqlException
			' A failure in either execution is wrapped the same way.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region ' _obterNoCheckSum

#Region " _atualizarCheckSumDeRegistroPAF "

	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As Global.BriviLio.Valor.Comum.BancoDeDados, ByRef FuncionarioBO As Global.BriviLio.Valor.FuncionarioBO) Implements Global.BriviLio.Valor.IFuncionarioDAL._atualizarCheckSumDeRegistroPAF
		Dim _Comando As System.Data.Common.DbCommand
		' The builder declares only @Cd_Pessoa, so that is the only value assigned here.
		_Comando = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With FuncionarioBO
			' @Cd_Pessoa.
			If .CdFuncionario <> 0 Then
				' A zero employee code is sent as NULL.
				_Comando.Parameters("@Cd_Pessoa").Value = .CdFuncionario
			Else
				_Comando.Parameters("@Cd_Pessoa").Value = DBNull.Value
			End If
		End With

		' Dispara o comando.
		Try
			' The affected row count is not checked.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _atualizarCheckSumDeRegistroPAF

#Region " _atualizarCheckSumDeTabelaPAF "

	''' <summary>
	''' Runs the table-wide checksum update from _selectUpDateCheckSumDeTabelaPAFSQL. The command
	''' has no parameters, so it depends only on the connection.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As Global.BriviLio.Valor.Comum.BancoDeDados) Implements Global.BriviLio.Valor.IFuncionarioDAL._atualizarCheckSumDeTabelaPAF

		Dim _Comando As System.Data.Common.DbCommand
		' The command comes from a builder that adds no parameters.
		_Comando = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		' Dispara o comando.
		Try
			' Rows affected are not checked; only exceptions signal failure.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _atualizarCheckSumDeTabelaPAF

#Region " _validarCheckSumDeTabelaPAF "

	''' <summary>
	''' Validates the table checksum: the result is True only when the validation query's scalar
	''' equals 0, and False for any other number.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As Global.BriviLio.Valor.Comum.BancoDeDados) As Boolean Implements Global.BriviLio.Valor.IFuncionarioDAL._validarCheckSumDeTabelaPAF
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Dispara o comando.
		Dim _Status As Boolean = False
		Try
			' This compares the Object result with 0 late-bound; a scalar of 0 sets True, while 2
			' leaves it False.
			If _Comando.ExecuteScalar = 0 Then _Status = True
			Return _Status
		Catch SqlEx As System.Data.SqlClient.SqlException
			' Wrapped like every other SqlException in this class.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)
		Catch ex As System.Exception
			Throw ex
		End Try

	End Function

#End Region ' _validarCheckSumDeTabelaPAF

#Region " _validarCheckSumDeRegistroPAF "

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As Global.BriviLio.Valor.Comum.BancoDeDados, ByRef FuncionarioBO As Global.BriviLio.Valor.FuncionarioBO) As Boolean Implements Global.BriviLio.Valor.IFuncionarioDAL._validarCheckSumDeRegistroPAF
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Define os parâmetros.
		With FuncionarioBO
			' @Cd_Pessoa is added only for a nonzero employee code, so with code 0 the SQL text
			' runs without that parameter.
			If .CdFuncionario <> 0 Then
				' @Cd_Pessoa.
				_Comando.Parameters.Add("@Cd_Pessoa", System.Data.SqlDbType.Int)
				_Comando.Parameters("@Cd_Pessoa").Value = .CdFuncionario
			End If
		End With

		' Dispara o comando.
		Dim _Status As Boolean
		Try
			' _Status starts at the Boolean default False and becomes True only for a scalar of 0.
			If _Comando.ExecuteScalar = 0 Then _Status = True
			Return _Status

		Catch SqlEx As System.Data.SqlClient.SqlException
			' Server errors are wrapped the same way as elsewhere.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region '_validarCheckSumDeRegistroPAF

#Region " _consultarFuncionarioAbastecimento "

	''' <summary>
	''' Returns an open reader over the rows produced by _consultarFuncionarioAbastecimentoSQL.
	''' There are no filters and no parameters, and the caller owns the reader.
	''' </summary>
	Private Function _consultarFuncionarioAbastecimento(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IFuncionarioDAL._consultarFuncionarioAbastecimento
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._consultarFuncionarioAbastecimentoSQL()

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Dispara o comando.
		Try
			Dim leitor As System.Data.SqlClient.SqlDataReader
			' The reader holds the connection until the caller closes it.
			leitor = _Comando.ExecuteReader
			Return leitor

		Catch SqlEx As System.Data.SqlClient.SqlException
			' Server errors are wrapped the same way as elsewhere.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region

#End Region ' Métodos
#Region " PESSOA "

#Region " _obter "
	''' <summary>
	''' Função OBTER através da Entidade
	''' </summary>
	''' <param name="BDados">A instância do objeto BDados que será utilizado para trazer o banco.</param>
	''' <param name="CdPessoa">O identificador (Chave-Primária) da Entidade.</param>
	''' <returns>A Entidade Preenchida vinda do banco de dados.</returns>
	Public Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IFuncionarioDAL._obterPessoa
		' Declara a consulta.
		Dim _Sql As String = FuncionarioDALSQL._obterPessoaSQL(CdPessoa)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Define os parâmetros.
		If CdPessoa <> 0 Then
			' Uses the @CdPessoa spelling, which must match the text from _obterPessoaSQL; it is
			' bound only when the code is nonzero.
			With _Comando
				' @Cd_Pessoa.
				.Parameters.Add("@CdPessoa", System.Data.SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		' Dispara o comando.
		Try
			Dim leitor As System.Data.SqlClient.SqlDataReader
			' The reader is returned open, so the caller owns it and must close it.
			leitor = _Comando.ExecuteReader

			Return leitor

		Catch SqlEx As System.Data.SqlClient.SqlException
			' Server errors are wrapped the same way as elsewhere.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region ' _obter

#Region " _incluir "
	''' <summary>
	''' Função que realiza a inclusão da Entidade.
	''' </summary>
	''' <param name="BDados">Instância do Objeto BDados.</param>
	''' <param name="FuncionarioBO">O Objeto Entidade para ser incluído.</param>
	Private Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO) Implements Global.BriviLio.Valor.IFuncionarioDAL._incluirPessoa
		' The PessoaBO only carries the person fields, trimmed and converted, from FuncionarioBO
		' to the parameters below; it is not returned.
		Dim pessoaBO As New PessoaBO(BDados)

		' TOPICO 5.7.10
		' Apesar de preenchido no tópico 5.7.11. Deve ser igual ao Cód Funcionário
		' pois não é possível validar um código 0 (Zero)

		With FuncionarioBO
			' Because the person key is taken from the employee code, the person row and the
			' employee row share the same number.
			pessoaBO.CdPessoa = .CdFuncionario
			pessoaBO.CdCgcCpf = .CdCgcCpf
			pessoaBO.CdEpCob = .CdEpCob
			pessoaBO.CdEp = .CdEp
			pessoaBO.CdIEstRg = .CdIEstRg
			pessoaBO.CdTelefone = .CdTelefone
			' Copied without a check; the DBNull test further down decides whether it reaches the
			' database as NULL.
			pessoaBO.NoTipoPessoa = .NoTipoPessoa
			' A default date is not copied, so pessoaBO keeps whatever the PessoaBO constructor
			' assigned.
			If .DtFundNasc <> Nothing Then
				pessoaBO.DtFundNasc = .DtFundNasc
			End If
			' Names are trimmed only when non-empty; Nothing compares equal to String.Empty, so a
			' Nothing name is also skipped rather than failing on Trim.
			If .NmPessoa <> String.Empty Then
				pessoaBO.NmPessoa = .NmPessoa.Trim
			End If
			If .NmFantasia <> String.Empty Then
				pessoaBO.NmFantasia = .NmFantasia.Trim
			End If
			If .NmFiliacao <> String.Empty Then
				pessoaBO.NmFiliacao = .NmFiliacao.Trim
			End If
			' FlIssRetido is copied through CBool only when it differs from Nothing.
			If .FlIssRetido <> Nothing Then
				pessoaBO.FlIssRetido = CBool(.FlIssRetido)
			End If
			' CInt runs unconditionally, so NoImovel must hold something convertible to Integer; a
			' Nothing value converts to 0.
			pessoaBO.NoImovel = CInt(.NoImovel)
			If .DsComplementoCob <> String.Empty Then
				pessoaBO.DsComplementoCob = .DsComplementoCob.Trim
			End If
			' These address codes are converted unconditionally; zeros here become NULL later
			' because their parameters are zero-tested.
			pessoaBO.NoImovelCob = CInt(.NoImovelCob)
			pessoaBO.CdBairro = CInt(.CdBairro)
			pessoaBO.CdTipoLogradouroCob = CInt(.CdTipoLogradouroCob)
			pessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
			pessoaBO.CdBairroCob = CInt(.CdBairroCob)
			pessoaBO.CdCidadeCob = CInt(.CdCidadeCob)
			pessoaBO.CdUfCob = CInt(.CdUfCob)
			pessoaBO.CdUF = CInt(.CdUF)
			pessoaBO.CdCidade = CInt(.CdCidade)
			If .DtInclusao <> Nothing Then
				pessoaBO.DtInclusao = .DtInclusao
			End If
			' Copied as is; the parameter test below checks only for Nothing.
			pessoaBO.CdIMunicipal = .CdIMunicipal
			If .DsComplemento <> String.Empty Then
				pessoaBO.DsComplemento = .DsComplemento.Trim
			End If
			' Converted only when non-empty: "57" becomes 57, while an empty checksum leaves
			' pessoaBO's value untouched.
			If .NoChecksumPAF <> String.Empty Then
				pessoaBO.NoChecksumPAF = CInt(.NoChecksumPAF)
			End If
			If .NmLogradouro <> String.Empty Then
				pessoaBO.NmLogradouro = .NmLogradouro.Trim
			End If
			If .NmLogradouroCob <> String.Empty Then
				pessoaBO.NmLogradouroCob = .NmLogradouroCob.Trim
			End If
			If .DsPontoDeReferencia <> String.Empty Then
				' Unlike the other text fields, the reference point is copied without trimming.
				pessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia
			End If
		End With

		' Declara o comando.
		Dim _Comando As System.Data.Common.DbCommand
		' A new insert command with its full parameter list, built by
		' _consultarPessoaComandoIncluir.
		_Comando = Me._consultarPessoaComandoIncluir(BDados.Conexao)

		With pessoaBO
			' CdPessoa came from CdFuncionario, so an employee code of 0 inserts a person with a
			' NULL key.
			If .CdPessoa <> 0 Then
				_Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				_Comando.Parameters("@Cd_Pessoa").Value = DBNull.Value
			End If
			' A converted zero neighbourhood code, including one that came from Nothing, is stored
			' as NULL.
			If .CdBairro <> 0 Then
				_Comando.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
				_Comando.Parameters("@Cd_Bairro").Value = DBNull.Value
			End If
			If .CdBairroCob <> 0 Then
				_Comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob
			Else
				_Comando.Parameters("@Cd_BairroCob").Value = DBNull.Value
			End If
			' Strings copied from FuncionarioBO go to NULL only when Nothing; an empty document
			' code is stored as empty.
			If .CdCgcCpf IsNot Nothing Then
				_Comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
				_Comando.Parameters("@Cd_CgcCpf").Value = DBNull.Value
			End If
			If .CdCidade <> 0 Then
				_Comando.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
				_Comando.Parameters("@Cd_Cidade").Value = DBNull.Value
			End If
			If .CdCidadeCob <> 0 Then
				_Comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
			Else
				_Comando.Parameters("@Cd_CidadeCob").Value = DBNull.Value
			End If
			If .CdEp IsNot Nothing Then
				_Comando.Parameters("@Cd_Ep").Value = .CdEp
			Else
				_Comando.Parameters("@Cd_Ep").Value = DBNull.Value
			End If
			If .CdEpCob IsNot Nothing Then
				_Comando.Parameters("@Cd_EpCob").Value = .CdEpCob
			Else
				_Comando.Parameters("@Cd_EpCob").Value = DBNull.Value
			End If
			If .CdIEstRg IsNot Nothing Then
				_Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
				_Comando.Parameters("@Cd_IEstRg").Value = DBNull.Value
			End If
			If .CdIMunicipal IsNot Nothing Then
				_Comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
			Else
				_Comando.Parameters("@Cd_IMunicipal").Value = DBNull.Value
			End If
			If .CdTipoLogradouro <> 0 Then
				_Comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
				_Comando.Parameters("@Cd_TipoLogradouro").Value = DBNull.Value
			End If
			If .CdTipoLogradouroCob <> 0 Then
				_Comando.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
			Else
				_Comando.Parameters("@Cd_TipoLogradouroCob").Value = DBNull.Value
			End If
			If .CdTelefone IsNot Nothing Then
				_Comando.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
				_Comando.Parameters("@Cd_Telefone").Value = DBNull.Value
			End If
			If .CdUF <> 0 Then
				_Comando.Parameters("@Cd_UF").Value = .CdUF
			Else
				_Comando.Parameters("@Cd_UF").Value = DBNull.Value
			End If
			If .CdUfCob <> 0 Then
				_Comando.Parameters("@Cd_UfCob").Value = .CdUfCob
			Else
				_Comando.Parameters("@Cd_UfCob").Value = DBNull.Value
			End If
			If .DsComplemento IsNot Nothing Then
				_Comando.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
				_Comando.Parameters("@Ds_Complemento").Value = DBNull.Value
			End If
			If .DsComplementoCob IsNot Nothing Then
				_Comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
			Else
				_Comando.Parameters("@Ds_ComplementoCob").Value = DBNull.Value
			End If
			If .DtFundNasc <> Nothing Then
				_Comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
				_Comando.Parameters("@Dt_FundNasc").Value = DBNull.Value
			End If
			If .DtInclusao <> Nothing Then
				_Comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
				_Comando.Parameters("@Dt_Inclusao").Value = DBNull.Value
			End If
			' Sent to a VarChar parameter declared with size 0, whose length SqlClient takes from
			' the value.
			If Not IsDBNull(.FlIssRetido) Then
				_Comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido
			Else
				_Comando.Parameters("@Fl_IssRetido").Value = DBNull.Value
			End If
			' IcSincronizado is never copied from FuncionarioBO, so the value sent is whatever the
			' new PessoaBO holds.
			If Not IsDBNull(.IcSincronizado) Then
				_Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				_Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If
			If .NmFantasia IsNot Nothing Then
				_Comando.Parameters("@Nm_Fantasia").Value = .NmFantasia
			Else
				_Comando.Parameters("@Nm_Fantasia").Value = DBNull.Value
			End If
			If .NmFiliacao IsNot Nothing Then
				_Comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
				_Comando.Parameters("@Nm_Filiacao").Value = DBNull.Value
			End If
			If .NmPessoa IsNot Nothing Then
				_Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
				_Comando.Parameters("@Nm_Pessoa").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoChecksumPAF) Then
				_Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
			Else
				_Comando.Parameters("@No_ChecksumPAF").Value = DBNull.Value
			End If
			' DBNull-tested, so a house number of 0 is sent as 0, while a zero neighbourhood code
			' above becomes NULL.
			If Not IsDBNull(.NoImovel) Then
				_Comando.Parameters("@No_Imovel").Value = .NoImovel
			Else
				_Comando.Parameters("@No_Imovel").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoImovelCob) Then
				_Comando.Parameters("@No_ImovelCob").Value = .NoImovelCob
			Else
				_Comando.Parameters("@No_ImovelCob").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoTipoPessoa) Then
				_Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
				_Comando.Parameters("@No_TipoPessoa").Value = DBNull.Value
			End If

			If .NmLogradouro IsNot Nothing Then
				_Comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
				_Comando.Parameters("@Nm_Logradouro").Value = DBNull.Value
			End If

			If .NmLogradouroCob IsNot Nothing Then
				_Comando.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
			Else
				_Comando.Parameters("@Nm_LogradouroCob").Value = DBNull.Value
			End If

			If .DsPontoDeReferencia IsNot Nothing Then
				_Comando.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
			Else
				_Comando.Parameters("@Ds_PontoDeReferencia").Value = DBNull.Value
			End If
		End With

		' Dispara o comando.
		Try
			' Only exceptions report failure; the inserted row count is ignored.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _incluir

#Region " _alterar "
	''' <summary>
	''' Função que permite realizar a alteração da Entidade.
	''' </summary>
	''' <param name="BDados">A instância do objeto BDados.</param>
	''' <param name="FuncionarioBO">O Objeto Entidade para ser alterado.</param>
	Public Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO) Implements Global.BriviLio.Valor.IFuncionarioDAL._alterarPessoa
		' Builds the same intermediate PessoaBO as _incluirPessoa, with identical copy and trim
		' rules, so both paths write the same values for the same input.
		Dim pessoaBO As New PessoaBO(BDados)

		' TOPICO 5.7.10
		' Apesar de preenchido no tópico 5.7.11. Deve ser igual ao Cód Funcionário
		' pois não é possível validar um código 0 (Zero)

		With FuncionarioBO
			' The key again comes from the employee code, which keeps the person row aligned with
			' its employee.
			pessoaBO.CdPessoa = .CdFuncionario
			pessoaBO.CdCgcCpf = .CdCgcCpf
			pessoaBO.CdEpCob = .CdEpCob
			pessoaBO.CdEp = .CdEp
			pessoaBO.CdIEstRg = .CdIEstRg
			pessoaBO.CdTelefone = .CdTelefone
			pessoaBO.NoTipoPessoa = .NoTipoPessoa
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
			If .FlIssRetido <> Nothing Then
				pessoaBO.FlIssRetido = CBool(.FlIssRetido)
			End If
			' Unconditional conversion, as in the insert; NoImovel must be convertible to Integer.
			pessoaBO.NoImovel = CInt(.NoImovel)
			If .DsComplementoCob <> String.Empty Then
				pessoaBO.DsComplementoCob = .DsComplementoCob.Trim
			End If
			pessoaBO.NoImovelCob = CInt(.NoImovelCob)
			pessoaBO.CdBairro = CInt(.CdBairro)
			pessoaBO.CdTipoLogradouroCob = CInt(.CdTipoLogradouroCob)
			pessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
			pessoaBO.CdBairroCob = CInt(.CdBairroCob)
			pessoaBO.CdCidadeCob = CInt(.CdCidadeCob)
			pessoaBO.CdUfCob = CInt(.CdUfCob)
			pessoaBO.CdUF = CInt(.CdUF)
			pessoaBO.CdCidade = CInt(.CdCidade)
			If .DtInclusao <> Nothing Then
				pessoaBO.DtInclusao = .DtInclusao
			End If
			pessoaBO.CdIMunicipal = .CdIMunicipal
			If .DsComplemento <> String.Empty Then
				pessoaBO.DsComplemento = .DsComplemento.Trim
			End If
			' The checksum string is converted only when non-empty, so an empty value keeps
			' pessoaBO's own.
			If .NoChecksumPAF <> String.Empty Then
				pessoaBO.NoChecksumPAF = CInt(.NoChecksumPAF)
			End If
			If .NmLogradouro <> String.Empty Then
				pessoaBO.NmLogradouro = .NmLogradouro.Trim
			End If
			If .NmLogradouroCob <> String.Empty Then
				pessoaBO.NmLogradouroCob = .NmLogradouroCob.Trim
			End If
			If .DsPontoDeReferencia <> String.Empty Then
				pessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia
			End If
		End With

		' Declara o comando.
		Dim _Comando As System.Data.Common.DbCommand
		' The update builder declares the same parameter list as the insert builder.
		_Comando = Me._consultarPessoaComandoAtualizar(BDados.Conexao)

		With pessoaBO
			' If the update text locates the row by @Cd_Pessoa, a zero employee code sends NULL
			' and updates nothing.
			If .CdPessoa <> 0 Then
				_Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				_Comando.Parameters("@Cd_Pessoa").Value = DBNull.Value
			End If
			If .CdBairro <> 0 Then
				_Comando.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
				_Comando.Parameters("@Cd_Bairro").Value = DBNull.Value
			End If
			If .CdBairroCob <> 0 Then
				_Comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob
			Else
				_Comando.Parameters("@Cd_BairroCob").Value = DBNull.Value
			End If
			If .CdCgcCpf IsNot Nothing Then
				_Comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
				_Comando.Parameters("@Cd_CgcCpf").Value = DBNull.Value
			End If
			If .CdCidade <> 0 Then
				_Comando.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
				_Comando.Parameters("@Cd_Cidade").Value = DBNull.Value
			End If
			If .CdCidadeCob <> 0 Then
				_Comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
			Else
				_Comando.Parameters("@Cd_CidadeCob").Value = DBNull.Value
			End If
			If .CdEp IsNot Nothing Then
				_Comando.Parameters("@Cd_Ep").Value = .CdEp
			Else
				_Comando.Parameters("@Cd_Ep").Value = DBNull.Value
			End If
			If .CdEpCob IsNot Nothing Then
				_Comando.Parameters("@Cd_EpCob").Value = .CdEpCob
			Else
				_Comando.Parameters("@Cd_EpCob").Value = DBNull.Value
			End If
			If .CdIEstRg IsNot Nothing Then
				_Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
				_Comando.Parameters("@Cd_IEstRg").Value = DBNull.Value
			End If
			If .CdIMunicipal IsNot Nothing Then
				_Comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
			Else
				_Comando.Parameters("@Cd_IMunicipal").Value = DBNull.Value
			End If
			If .CdTipoLogradouro <> 0 Then
				_Comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
				_Comando.Parameters("@Cd_TipoLogradouro").Value = DBNull.Value
			End If
			If .CdTipoLogradouroCob <> 0 Then
				_Comando.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
			Else
				_Comando.Parameters("@Cd_TipoLogradouroCob").Value = DBNull.Value
			End If
			If .CdTelefone IsNot Nothing Then
				_Comando.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
				_Comando.Parameters("@Cd_Telefone").Value = DBNull.Value
			End If
			If .CdUF <> 0 Then
				_Comando.Parameters("@Cd_UF").Value = .CdUF
			Else
				_Comando.Parameters("@Cd_UF").Value = DBNull.Value
			End If
			If .CdUfCob <> 0 Then
				_Comando.Parameters("@Cd_UfCob").Value = .CdUfCob
			Else
				_Comando.Parameters("@Cd_UfCob").Value = DBNull.Value
			End If
			If .DsComplemento IsNot Nothing Then
				_Comando.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
				_Comando.Parameters("@Ds_Complemento").Value = DBNull.Value
			End If
			If .DsComplementoCob IsNot Nothing Then
				_Comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
			Else
				_Comando.Parameters("@Ds_ComplementoCob").Value = DBNull.Value
			End If
			If .DtFundNasc <> Nothing Then
				_Comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
				_Comando.Parameters("@Dt_FundNasc").Value = DBNull.Value
			End If
			If .DtInclusao <> Nothing Then
				_Comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
				_Comando.Parameters("@Dt_Inclusao").Value = DBNull.Value
			End If
			If Not IsDBNull(.FlIssRetido) Then
				_Comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido
			Else
				_Comando.Parameters("@Fl_IssRetido").Value = DBNull.Value
			End If
			If Not IsDBNull(.IcSincronizado) Then
				_Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				_Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If
			If .NmFantasia IsNot Nothing Then
				_Comando.Parameters("@Nm_Fantasia").Value = .NmFantasia
			Else
				_Comando.Parameters("@Nm_Fantasia").Value = DBNull.Value
			End If
			If .NmFiliacao IsNot Nothing Then
				_Comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
				_Comando.Parameters("@Nm_Filiacao").Value = DBNull.Value
			End If
			If .NmPessoa IsNot Nothing Then
				_Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
				_Comando.Parameters("@Nm_Pessoa").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoChecksumPAF) Then
				_Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
			Else
				_Comando.Parameters("@No_ChecksumPAF").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoImovel) Then
				_Comando.Parameters("@No_Imovel").Value = .NoImovel
			Else
				_Comando.Parameters("@No_Imovel").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoImovelCob) Then
				_Comando.Parameters("@No_ImovelCob").Value = .NoImovelCob
			Else
				_Comando.Parameters("@No_ImovelCob").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoTipoPessoa) Then
				_Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
				_Comando.Parameters("@No_TipoPessoa").Value = DBNull.Value
			End If

			If .NmLogradouro IsNot Nothing Then
				_Comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
				_Comando.Parameters("@Nm_Logradouro").Value = DBNull.Value
			End If

			If .NmLogradouroCob IsNot Nothing Then
				_Comando.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
			Else
				_Comando.Parameters("@Nm_LogradouroCob").Value = DBNull.Value
			End If

			If .DsPontoDeReferencia IsNot Nothing Then
				_Comando.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
			Else
				_Comando.Parameters("@Ds_PontoDeReferencia").Value = DBNull.Value
			End If
		End With

		' Dispara o comando.
		Try
			' An update that matches no row finishes without an error.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _alterar

#Region " _excluir "

	''' <summary>
	''' Deletes the person row by code; the value is assigned unconditionally, so a code of 0 is
	''' sent as 0.
	''' </summary>
	Public Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements Global.BriviLio.Valor.IFuncionarioDAL._excluirPessoa
		Dim _Comando As System.Data.Common.DbCommand
		' The builder declares @Cd_Pessoa, and the value is assigned below.
		_Comando = Me._consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

		With _Comando
			' @Cd_Pessoa
			.Parameters("@Cd_Pessoa").Value = CdPessoa
		End With

		' Dispara o comando.
		Try
			' The row count is ignored, so deleting a missing person is not detected.
			_Comando.ExecuteNonQuery()

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Sub

#End Region ' _excluir

#Region " _existe "

	''' <summary>
	''' Checks for a person row using PessoaDALSQL's existence query rather than
	''' FuncionarioDALSQL's. A zero code adds no parameter.
	''' </summary>
	Public Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements Global.BriviLio.Valor.IFuncionarioDAL._existePessoa
		' Declara a consulta.
		Dim _Sql As String = PessoaDALSQL._existeSQLSelect(CdPessoa)

		' Declara o comando e parte para a execução.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, BDados.Conexao)

		' Define os parâmetros.
		If CdPessoa <> 0 Then
			' This placeholder is spelled @CdPessoa and must match PessoaDALSQL._existeSQLSelect.
			With _Comando
				' @CdPessoa.
				.Parameters.Add("@CdPessoa", System.Data.SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		' Dispara o comando.
		Dim _Valor As String
		Try
			' No row yields Nothing, which Visual Basic treats as equal to String.Empty, so the
			' method returns False.
			_Valor = _Comando.ExecuteScalar

			If _Valor <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch SqlEx As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_Comando, SqlEx), SqlEx)

		Catch ex As System.Exception
			Throw ex

		End Try

	End Function

#End Region ' _existe

#End Region

#Region " Métodos Privados ou com Escopo de Friend (@Visibility@) "

	''' <summary>
	''' Funçção resposável pela criação do comando parametrizado que atende à funcionalidade de inclusão da Entidade.
	''' </summary>
	''' <param name="conexao">A Conexão que está sendo utilizada.</param>
	''' <returns>O Comando com a instrução já preenchida.</returns>
	''' <remarks>
	''' Corresponde ao comando <c>INSERT INTO TbFuncionario (...) VALUES (...)</c>
	''' </remarks>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando, por enquanto sem parâmetros.
		Dim _Sql As String = FuncionarioDALSQL._consultarSQLInsert()
		' Declares each insert parameter with its type, size and source column but no value. The
		' source column matters only to a data adapter; _incluir assigns values by name. Size
		' limits only the VarChar parameters, for example two characters for @Cd_UFNaturalidade;
		' for Int, Bit and DateTime it has no effect.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		'	Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Banco
			.Add("@Cd_Banco", System.Data.SqlDbType.Int, 10, "Cd_Banco")
			' @Cd_Agencia
			.Add("@Cd_Agencia", System.Data.SqlDbType.VarChar, 10, "Cd_Agencia")
			' @Dv_Agencia
			.Add("@Dv_Agencia", System.Data.SqlDbType.Int, 10, "Dv_Agencia")
			' @Cd_Conta
			.Add("@Cd_Conta", System.Data.SqlDbType.VarChar, 20, "Cd_Conta")
			' @Dv_Conta
			.Add("@Dv_Conta", System.Data.SqlDbType.Int, 10, "Dv_Conta")
			' @Cd_CidadeNaturalidade
			.Add("@Cd_CidadeNaturalidade", System.Data.SqlDbType.Int, 10, "Cd_CidadeNaturalidade")
			' @Cd_Funcao
			.Add("@Cd_Funcao", System.Data.SqlDbType.Int, 10, "Cd_Funcao")
			' @Cd_Funcionario
			.Add("@Cd_Funcionario", System.Data.SqlDbType.Int, 10, "Cd_Funcionario")
			' @Cd_HorarioTrabalho
			.Add("@Cd_HorarioTrabalho", System.Data.SqlDbType.Int, 10, "Cd_HorarioTrabalho")
			' @Cd_PessoaUsuaria
			.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			' @Cd_TipoEstadoCivil
			.Add("@Cd_TipoEstadoCivil", System.Data.SqlDbType.Int, 10, "Cd_TipoEstadoCivil")
			' @Cd_UFNaturalidade
			.Add("@Cd_UFNaturalidade", System.Data.SqlDbType.VarChar, 2, "Cd_UFNaturalidade")
			' @Dt_Admissao
			.Add("@Dt_Admissao", System.Data.SqlDbType.DateTime, 10, "Dt_Admissao")
			' @Dt_Demissao
			.Add("@Dt_Demissao", System.Data.SqlDbType.DateTime, 10, "Dt_Demissao")
			' @Fl_PermitirDigNumCracha
			.Add("@Fl_PermitirDigNumCracha", System.Data.SqlDbType.Int, 10, "Fl_PermitirDigNumCracha")
			' @Ic_Sincronizado
			.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
			' @Nm_CatCNH
			.Add("@Nm_CatCNH", System.Data.SqlDbType.VarChar, 5, "Nm_CatCNH")
			' @Nm_CategoriaCertAlistamento
			.Add("@Nm_CategoriaCertAlistamento", System.Data.SqlDbType.VarChar, 8, "Nm_CategoriaCertAlistamento")
			' @Nm_CertAlistamento
			.Add("@Nm_CertAlistamento", System.Data.SqlDbType.VarChar, 25, "Nm_CertAlistamento")
			' @Nm_CNH
			.Add("@Nm_CNH", System.Data.SqlDbType.VarChar, 25, "Nm_CNH")
			' @Nm_Conjuge
			.Add("@Nm_Conjuge", System.Data.SqlDbType.VarChar, 45, "Nm_Conjuge")
			' @Nm_CTPS
			.Add("@Nm_CTPS", System.Data.SqlDbType.VarChar, 10, "Nm_CTPS")
			' @Nm_SerieCertAlistamento
			.Add("@Nm_SerieCertAlistamento", System.Data.SqlDbType.VarChar, 8, "Nm_SerieCertAlistamento")
			' @Nm_SerieCTPS
			.Add("@Nm_SerieCTPS", System.Data.SqlDbType.VarChar, 10, "Nm_SerieCTPS")
			' @No_PisPasep
			.Add("@No_PisPasep", System.Data.SqlDbType.VarChar, 11, "No_PisPasep")
			' @No_SecaoEleitoral
			.Add("@No_SecaoEleitoral", System.Data.SqlDbType.VarChar, 4, "No_SecaoEleitoral")
			' @No_TituloEleitor
			.Add("@No_TituloEleitor", System.Data.SqlDbType.VarChar, 13, "No_TituloEleitor")
			' @No_ZonaEleitoral
			.Add("@No_ZonaEleitoral", System.Data.SqlDbType.VarChar, 3, "No_ZonaEleitoral")
			' @Qt_DepMenor14Anos
			.Add("@Qt_DepMenor14Anos", System.Data.SqlDbType.Int, 10, "Qt_DepMenor14Anos")
			' @Qt_HorasBancoHoras
			.Add("@Qt_HorasBancoHoras", System.Data.SqlDbType.Int, 10, "Qt_HorasBancoHoras")
			' @Tp_GrauInstrucao
			.Add("@Tp_GrauInstrucao", System.Data.SqlDbType.Int, 10, "Tp_GrauInstrucao")
			' @Tp_Nacionalidade
			.Add("@Tp_Nacionalidade", System.Data.SqlDbType.Int, 10, "Tp_Nacionalidade")
			' @Tp_OptanteValeTransporte
			.Add("@Tp_OptanteValeTransporte", System.Data.SqlDbType.Int, 10, "Tp_OptanteValeTransporte")
			' @Tp_Sexo
			.Add("@Tp_Sexo", System.Data.SqlDbType.Int, 10, "Tp_Sexo")
			' @No_Cor
			.Add("@No_Cor", System.Data.SqlDbType.Int, 10, "No_Cor")
		End With

		' The command is returned with every value still unset, so the caller must assign each one
		' before executing.
		Return _Comando

	End Function


	''' <summary>
	''' Função que cria um Comando com a instrução de Atualizar.
	''' </summary>
	''' <param name="conexao">A conexao ativa do objeto BDados.</param>
	''' <returns>Um objeto Command parametrizado.</returns>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando, por enquanto sem parâmetros.
		Dim _Sql As String = FuncionarioDALSQL._consultarSQLUpdate()
		' The update parameter list is identical to the insert list; adding a column means
		' changing both builders, both mapping blocks and the SQL text.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		' Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Banco
			.Add("@Cd_Banco", System.Data.SqlDbType.Int, 10, "Cd_Banco")
			' @Cd_Agencia
			.Add("@Cd_Agencia", System.Data.SqlDbType.VarChar, 10, "Cd_Agencia")
			' @Dv_Agencia
			.Add("@Dv_Agencia", System.Data.SqlDbType.Int, 10, "Dv_Agencia")
			' @Cd_Conta
			.Add("@Cd_Conta", System.Data.SqlDbType.VarChar, 20, "Cd_Conta")
			' @Dv_Conta
			.Add("@Dv_Conta", System.Data.SqlDbType.Int, 10, "Dv_Conta")
			' @Cd_CidadeNaturalidade
			.Add("@Cd_CidadeNaturalidade", System.Data.SqlDbType.Int, 10, "Cd_CidadeNaturalidade")
			' @Cd_Funcao
			.Add("@Cd_Funcao", System.Data.SqlDbType.Int, 10, "Cd_Funcao")
			' @Cd_Funcionario
			.Add("@Cd_Funcionario", System.Data.SqlDbType.Int, 10, "Cd_Funcionario")
			' @Cd_HorarioTrabalho
			.Add("@Cd_HorarioTrabalho", System.Data.SqlDbType.Int, 10, "Cd_HorarioTrabalho")
			' @Cd_PessoaUsuaria
			.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			' @Cd_TipoEstadoCivil
			.Add("@Cd_TipoEstadoCivil", System.Data.SqlDbType.Int, 10, "Cd_TipoEstadoCivil")
			' @Cd_UFNaturalidade
			.Add("@Cd_UFNaturalidade", System.Data.SqlDbType.VarChar, 2, "Cd_UFNaturalidade")
			' @Dt_Admissao
			.Add("@Dt_Admissao", System.Data.SqlDbType.DateTime, 10, "Dt_Admissao")
			' @Dt_Demissao
			.Add("@Dt_Demissao", System.Data.SqlDbType.DateTime, 10, "Dt_Demissao")
			' @Fl_PermitirDigNumCracha
			.Add("@Fl_PermitirDigNumCracha", System.Data.SqlDbType.Int, 10, "Fl_PermitirDigNumCracha")
			' @Ic_Sincronizado
			.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
			' @Nm_CatCNH
			.Add("@Nm_CatCNH", System.Data.SqlDbType.VarChar, 5, "Nm_CatCNH")
			' @Nm_CategoriaCertAlistamento
			.Add("@Nm_CategoriaCertAlistamento", System.Data.SqlDbType.VarChar, 8, "Nm_CategoriaCertAlistamento")
			' @Nm_CertAlistamento
			.Add("@Nm_CertAlistamento", System.Data.SqlDbType.VarChar, 25, "Nm_CertAlistamento")
			' @Nm_CNH
			.Add("@Nm_CNH", System.Data.SqlDbType.VarChar, 25, "Nm_CNH")
			' @Nm_Conjuge
			.Add("@Nm_Conjuge", System.Data.SqlDbType.VarChar, 45, "Nm_Conjuge")
			' @Nm_CTPS
			.Add("@Nm_CTPS", System.Data.SqlDbType.VarChar, 10, "Nm_CTPS")
			' @Nm_SerieCertAlistamento
			.Add("@Nm_SerieCertAlistamento", System.Data.SqlDbType.VarChar, 8, "Nm_SerieCertAlistamento")
			' @Nm_SerieCTPS
			.Add("@Nm_SerieCTPS", System.Data.SqlDbType.VarChar, 10, "Nm_SerieCTPS")
			' @No_PisPasep
			.Add("@No_PisPasep", System.Data.SqlDbType.VarChar, 11, "No_PisPasep")
			' @No_SecaoEleitoral
			.Add("@No_SecaoEleitoral", System.Data.SqlDbType.VarChar, 4, "No_SecaoEleitoral")
			' @No_TituloEleitor
			.Add("@No_TituloEleitor", System.Data.SqlDbType.VarChar, 13, "No_TituloEleitor")
			' @No_ZonaEleitoral
			.Add("@No_ZonaEleitoral", System.Data.SqlDbType.VarChar, 3, "No_ZonaEleitoral")
			' @Qt_DepMenor14Anos
			.Add("@Qt_DepMenor14Anos", System.Data.SqlDbType.Int, 10, "Qt_DepMenor14Anos")
			' @Qt_HorasBancoHoras
			.Add("@Qt_HorasBancoHoras", System.Data.SqlDbType.Int, 10, "Qt_HorasBancoHoras")
			' @Tp_GrauInstrucao
			.Add("@Tp_GrauInstrucao", System.Data.SqlDbType.Int, 10, "Tp_GrauInstrucao")
			' @Tp_Nacionalidade
			.Add("@Tp_Nacionalidade", System.Data.SqlDbType.Int, 10, "Tp_Nacionalidade")
			' @Tp_OptanteValeTransporte
			.Add("@Tp_OptanteValeTransporte", System.Data.SqlDbType.Int, 10, "Tp_OptanteValeTransporte")
			' @Tp_Sexo
			.Add("@Tp_Sexo", System.Data.SqlDbType.Int, 10, "Tp_Sexo")
			' @No_Cor
			.Add("@No_Cor", System.Data.SqlDbType.Int, 10, "No_Cor")
		End With

		' Returned without values; _alterar fills them in.
		Return _Comando

	End Function

	''' <summary>
	''' Função que cria um Comando com a instrução de Excluir.
	''' </summary>
	''' <returns>Um Comando com a instrução de Excluir.</returns>
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando, por enquanto sem parâmetros.
		Dim _Sql As String = FuncionarioDALSQL._consultarSQLDelete()
		' The key arguments are accepted but not bound here; _excluir sets both values after this
		' returns.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		' Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Funcionario
			.Add("@Cd_Funcionario", System.Data.SqlDbType.Int, 10, "Cd_Funcionario")
			' @Cd_PessoaUsuaria
			.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		End With

		' Only the two key parameters exist, so the delete text may reference no others.
		Return _Comando

	End Function

	''' <summary>
	''' Função que cria um Comando com a instrução de CheckSumPAF.
	''' </summary>
	''' <returns>Um Comando com a instrução de CheckSumPAF.</returns>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando.
		Dim _Sql As String = FuncionarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
		' The command text comes from FuncionarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL, and
		' its only parameter is @Cd_Pessoa.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		' Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Pessoa
			.Add("@Cd_Pessoa", System.Data.SqlDbType.Int, 10, "Cd_Pessoa")
		End With

		' The caller assigns @Cd_Pessoa from the employee code.
		Return _Comando

	End Function

	''' <summary>
	''' Função que cria um Comando com a instrução de CheckSumPAF.
	''' </summary>
	''' <returns>Um Comando com a instrução de CheckSumPAF.</returns>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando.
		Dim _Sql As String = FuncionarioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		' The table-wide checksum statement needs no parameters, so the command is returned
		' straight away.
		Return New System.Data.SqlClient.SqlCommand(_Sql, conexao)

	End Function

	''' <summary>
	''' Funçção resposável pela criação do comando parametrizado que atende à funcionalidade de inclusão da Entidade.
	''' </summary>
	''' <param name="conexao">A Conexão que está sendo utilizada.</param>
	''' <returns>O Comando com a instrução já preenchida.</returns>
	Private Function _consultarPessoaComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando, por enquanto sem parâmetros.
		Dim _Sql As String = FuncionarioDALSQL._consultarPessoaSQLInsert()
		' Declares the person parameters. @Fl_IssRetido and @Ic_Sincronizado are VarChar with size
		' 0, so SqlClient takes their length from each value; the other VarChar sizes bound what
		' is sent, for example 100 characters for @Nm_Pessoa.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		'	Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Pessoa
			.Add("@Cd_Pessoa", System.Data.SqlDbType.Int, 10, "Cd_Pessoa")
			' @Cd_Bairro
			.Add("@Cd_Bairro", System.Data.SqlDbType.Int, 10, "Cd_Bairro")
			' @Cd_BairroCob
			.Add("@Cd_BairroCob", System.Data.SqlDbType.Int, 10, "Cd_BairroCob")
			' @Cd_CgcCpf
			.Add("@Cd_CgcCpf", System.Data.SqlDbType.VarChar, 18, "Cd_CgcCpf")
			' @Cd_Cidade
			.Add("@Cd_Cidade", System.Data.SqlDbType.Int, 10, "Cd_Cidade")
			' @Cd_CidadeCob
			.Add("@Cd_CidadeCob", System.Data.SqlDbType.Int, 10, "Cd_CidadeCob")
			' @Cd_Ep
			.Add("@Cd_Ep", System.Data.SqlDbType.VarChar, 9, "Cd_Ep")
			' @Cd_EpCob
			.Add("@Cd_EpCob", System.Data.SqlDbType.VarChar, 9, "Cd_EpCob")
			' @Cd_iEstRg
			.Add("@Cd_IEstRg", System.Data.SqlDbType.VarChar, 25, "Cd_IEstRg")
			' @Cd_IMunicipal
			.Add("@Cd_IMunicipal", System.Data.SqlDbType.VarChar, 14, "Cd_IMunicipal")
			' @Cd_TipoLogradouro
			.Add("@Cd_TipoLogradouro", System.Data.SqlDbType.Int, 10, "Cd_TipoLogradouro")
			' @Cd_TipoLogradouroCob
			.Add("@Cd_TipoLogradouroCob", System.Data.SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
			' @Cd_Telefone
			.Add("@Cd_Telefone", System.Data.SqlDbType.VarChar, 59, "Cd_Telefone")
			' @Cd_UF
			.Add("@Cd_UF", System.Data.SqlDbType.Int, 10, "Cd_UF")
			' @Cd_UfCob
			.Add("@Cd_UfCob", System.Data.SqlDbType.Int, 10, "Cd_UfCob")
			' @Ds_Complemento
			.Add("@Ds_Complemento", System.Data.SqlDbType.VarChar, 60, "Ds_Complemento")
			' @Ds_ComplementoCob
			.Add("@Ds_ComplementoCob", System.Data.SqlDbType.VarChar, 60, "Ds_ComplementoCob")
			' @Dt_FundNasc
			.Add("@Dt_FundNasc", System.Data.SqlDbType.DateTime, 10, "Dt_FundNasc")
			' @Dt_Inclusao
			.Add("@Dt_Inclusao", System.Data.SqlDbType.DateTime, 10, "Dt_Inclusao")
			' @Fl_IssRetido
			.Add("@Fl_IssRetido", System.Data.SqlDbType.VarChar, 0, "Fl_IssRetido")
			' @Ic_Sincronizado
			.Add("@Ic_Sincronizado", System.Data.SqlDbType.VarChar, 0, "Ic_Sincronizado")
			' @Nm_Fantasia
			.Add("@Nm_Fantasia", System.Data.SqlDbType.VarChar, 45, "Nm_Fantasia")
			' @Nm_Filiacao
			.Add("@Nm_Filiacao", System.Data.SqlDbType.VarChar, 60, "Nm_Filiacao")
			' @Nm_Pessoa
			.Add("@Nm_Pessoa", System.Data.SqlDbType.VarChar, 100, "Nm_Pessoa")
			' @No_ChecksumPAF
			.Add("@No_ChecksumPAF", System.Data.SqlDbType.Int, 10, "No_ChecksumPAF")
			' @No_Imovel
			.Add("@No_Imovel", System.Data.SqlDbType.Int, 10, "No_Imovel")
			' @No_ImovelCob
			.Add("@No_ImovelCob", System.Data.SqlDbType.Int, 10, "No_ImovelCob")
			' @No_TipoPessoa
			.Add("@No_TipoPessoa", System.Data.SqlDbType.Int, 10, "No_TipoPessoa")
			' @Nm_Logradouro
			.Add("@Nm_Logradouro", System.Data.SqlDbType.VarChar, 100, "Nm_Logradouro")
			' @Nm_LogradouroCob
			.Add("@Nm_LogradouroCob", System.Data.SqlDbType.VarChar, 100, "Nm_LogradouroCob")
			' @Ds_PontoDeReferencia
			.Add("@Ds_PontoDeReferencia", System.Data.SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
		End With

		' Returned without values; _incluirPessoa assigns each one by name.
		Return _Comando

	End Function

	''' <summary>
	''' Função que cria um Comando com a instrução de Atualizar.
	''' </summary>
	''' <param name="conexao">A conexao ativa do objeto BDados.</param>
	''' <returns>Um objeto Command parametrizado.</returns>
	Private Function _consultarPessoaComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando, por enquanto sem parâmetros.
		Dim _Sql As String = FuncionarioDALSQL._consultarPessoaSQLUpdate()
		' Same parameter list as the person insert builder; the two must change together with the
		' SQL text.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		' Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Pessoa
			.Add("@Cd_Pessoa", System.Data.SqlDbType.Int, 10, "Cd_Pessoa")
			' @Cd_Bairro
			.Add("@Cd_Bairro", System.Data.SqlDbType.Int, 10, "Cd_Bairro")
			' @Cd_BairroCob
			.Add("@Cd_BairroCob", System.Data.SqlDbType.Int, 10, "Cd_BairroCob")
			' @Cd_CgcCpf
			.Add("@Cd_CgcCpf", System.Data.SqlDbType.VarChar, 18, "Cd_CgcCpf")
			' @Cd_Cidade
			.Add("@Cd_Cidade", System.Data.SqlDbType.Int, 10, "Cd_Cidade")
			' @Cd_CidadeCob
			.Add("@Cd_CidadeCob", System.Data.SqlDbType.Int, 10, "Cd_CidadeCob")
			' @Cd_Ep
			.Add("@Cd_Ep", System.Data.SqlDbType.VarChar, 9, "Cd_Ep")
			' @Cd_EpCob
			.Add("@Cd_EpCob", System.Data.SqlDbType.VarChar, 9, "Cd_EpCob")
			' @Cd_iEstRg
			.Add("@Cd_IEstRg", System.Data.SqlDbType.VarChar, 25, "Cd_IEstRg")
			' @Cd_IMunicipal
			.Add("@Cd_IMunicipal", System.Data.SqlDbType.VarChar, 14, "Cd_IMunicipal")
			' @Cd_TipoLogradouro
			.Add("@Cd_TipoLogradouro", System.Data.SqlDbType.Int, 10, "Cd_TipoLogradouro")
			' @Cd_TipoLogradouroCob
			.Add("@Cd_TipoLogradouroCob", System.Data.SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
			' @Cd_Telefone
			.Add("@Cd_Telefone", System.Data.SqlDbType.VarChar, 59, "Cd_Telefone")
			' @Cd_UF
			.Add("@Cd_UF", System.Data.SqlDbType.Int, 10, "Cd_UF")
			' @Cd_UfCob
			.Add("@Cd_UfCob", System.Data.SqlDbType.Int, 10, "Cd_UfCob")
			' @Ds_Complemento
			.Add("@Ds_Complemento", System.Data.SqlDbType.VarChar, 60, "Ds_Complemento")
			' @Ds_ComplementoCob
			.Add("@Ds_ComplementoCob", System.Data.SqlDbType.VarChar, 60, "Ds_ComplementoCob")
			' @Dt_FundNasc
			.Add("@Dt_FundNasc", System.Data.SqlDbType.DateTime, 10, "Dt_FundNasc")
			' @Dt_Inclusao
			.Add("@Dt_Inclusao", System.Data.SqlDbType.DateTime, 10, "Dt_Inclusao")
			' @Fl_IssRetido
			.Add("@Fl_IssRetido", System.Data.SqlDbType.VarChar, 0, "Fl_IssRetido")
			' @Ic_Sincronizado
			.Add("@Ic_Sincronizado", System.Data.SqlDbType.VarChar, 0, "Ic_Sincronizado")
			' @Nm_Fantasia
			.Add("@Nm_Fantasia", System.Data.SqlDbType.VarChar, 45, "Nm_Fantasia")
			' @Nm_Filiacao
			.Add("@Nm_Filiacao", System.Data.SqlDbType.VarChar, 60, "Nm_Filiacao")
			' @Nm_Pessoa
			.Add("@Nm_Pessoa", System.Data.SqlDbType.VarChar, 100, "Nm_Pessoa")
			' @No_ChecksumPAF
			.Add("@No_ChecksumPAF", System.Data.SqlDbType.Int, 10, "No_ChecksumPAF")
			' @No_Imovel
			.Add("@No_Imovel", System.Data.SqlDbType.Int, 10, "No_Imovel")
			' @No_ImovelCob
			.Add("@No_ImovelCob", System.Data.SqlDbType.Int, 10, "No_ImovelCob")
			' @No_TipoPessoa
			.Add("@No_TipoPessoa", System.Data.SqlDbType.Int, 10, "No_TipoPessoa")
			' @Nm_Logradouro
			.Add("@Nm_Logradouro", System.Data.SqlDbType.VarChar, 100, "Nm_Logradouro")
			' @Nm_LogradouroCob
			.Add("@Nm_LogradouroCob", System.Data.SqlDbType.VarChar, 100, "Nm_LogradouroCob")
			' @Ds_PontoDeReferencia
			.Add("@Ds_PontoDeReferencia", System.Data.SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
		End With

		' Values are set by _alterarPessoa before execution.
		Return _Comando

	End Function

	''' <summary>
	''' Função que cria um Comando com a instrução de Excluir.
	''' </summary>
	''' <returns>Um Comando com a instrução de Excluir.</returns>
	Private Function _consultarPessoaComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Integer) As System.Data.Common.DbCommand
		' Declara o comando com o seu comando, por enquanto sem parâmetros.
		Dim _Sql As String = FuncionarioDALSQL._consultarPessoaSQLDelete()
		' The CdPessoa argument is not bound here; _excluirPessoa assigns the value afterwards.
		Dim _Comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(_Sql, conexao)

		' Define os parâmetros.
		With _Comando.Parameters
			' @Cd_Pessoa
			.Add("@Cd_Pessoa", System.Data.SqlDbType.Int, 10, "Cd_Pessoa")
		End With

		' The command carries only @Cd_Pessoa, matching the delete text.
		Return _Comando

	End Function

#End Region


End Class


' END: Class
