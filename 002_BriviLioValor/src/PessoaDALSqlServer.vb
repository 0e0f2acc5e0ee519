' Reads and writes person records in SQL Server through ADO.NET, getting every SQL text from
' PessoaDALSQL and running it on the connection held by BancoDeDados. Queries build a SqlCommand,
' add a parameter only for each filter the caller supplied, and return either an open reader or a
' scalar. Writes first get a command from a private factory that declares the whole parameter set,
' then copy each PessoaBO field into it, turning unset values into DBNull. The connection is never
' opened, closed or given a transaction here, so the caller owns its state. Each SqlException is
' rethrown as ExecuteSqlException, with the command passed along.
Option Explicit On
Option Infer On 
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface methods are all Private, so callers can reach them only through an IPessoaDAL
''' reference, never through a PessoaDALSqlServer variable.
''' </summary>
Public Class PessoaDALSqlServer : Implements IPessoaDAL


#Region "Consultar"

		''' <summary>
		''' Returns an open reader over the persons that match the given filters, where each filter
		''' left at its default is omitted. The connection in BDados must be a
		''' SqlClient.SqlConnection, or the CType below throws.
		''' </summary>
		Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Int32 = 0, Optional ByVal CdCgcCpf As String = "", _
												Optional ByVal CdIEstRg As String = "", Optional ByVal NmLogradouro As String = "", Optional ByVal NmLogradouroCob As String = "", _
												Optional ByVal NmPessoa As String = "", Optional ByVal CdTelefone As String = "") As Data.Common.DbDataReader Implements IPessoaDAL._consultar

			' The same argument values go to the SQL builder and to the checks below. The two must
			' agree, because a placeholder that appears in the text but has no matching parameter
			' makes SQL Server reject the command.
			Dim _Sql As String = PessoaDALSQL._consultarSQLSelect(CdPessoa, CdCgcCpf, CdIEstRg, NmLogradouro, NmLogradouroCob, NmPessoa, CdTelefone)
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))

			' For Int32, Nothing is 0, so CdPessoa = 0 means no code filter and no @CdPessoa
			' parameter. A person whose code is really 0 cannot be searched by code.
			If CdPessoa <> Nothing  Then
				With _Cmd
					.Parameters.Add("@CdPessoa", SqlDbType.Int)
					.Parameters("@CdPessoa").Value = CdPessoa
				End With
			End If

			' This test is not trimmed, so "" or Nothing skips the filter, but a value of " " is
			' still bound as @CdCgcCpf.
			If CdCgcCpf <> String.Empty  Then
				With _Cmd
					.Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
					.Parameters("@CdCgcCpf").Value = CdCgcCpf
				End With
			End If

			If CdIEstRg <> String.Empty  Then
				With _Cmd
					.Parameters.Add("@CdIEstRg", SqlDbType.VarChar)
					.Parameters("@CdIEstRg").Value = CdIEstRg
				End With
			End If

			' Trim makes a whitespace-only name count as absent. Because Trim is called on the
			' value, NmLogradouro, NmLogradouroCob and NmPessoa must not be Nothing; the ""
			' defaults meet that rule.
			If NmLogradouro.Trim <> ""  Then
				With _Cmd
					.Parameters.Add("@NmLogradouro", SqlDbType.VarChar)
					.Parameters("@NmLogradouro").Value = NmLogradouro
				End With
			End If

			If NmLogradouroCob.Trim <> ""  Then
				With _Cmd
					.Parameters.Add("@NmLogradouroCob", SqlDbType.VarChar)
					.Parameters("@NmLogradouroCob").Value = NmLogradouroCob
				End With
			End If

			If NmPessoa.Trim <> ""  Then
				With _Cmd
					.Parameters.Add("@NmPessoa", SqlDbType.VarChar)
					.Parameters("@NmPessoa").Value = NmPessoa
				End With
			End If

			' Unlike the name filters, the phone is compared without Trim, so only "" or Nothing
			' skips it.
			If CdTelefone <> ""  Then
				With _Cmd
					.Parameters.Add("@CdTelefone", SqlDbType.VarChar)
					.Parameters("@CdTelefone").Value = CdTelefone
				End With
			End If

			Dim _DtrPessoa As SqlClient.SqlDataReader
			Try
			   ' The reader is handed back still open and bound to BDados.Conexao. The caller must
			   ' close it, and must do so before running another command on that connection unless
			   ' multiple active result sets are enabled.
			   _DtrPessoa = _Cmd.ExecuteReader()
			   Return _DtrPessoa

			Catch ex As SqlClient.SqlException
				' The original SqlException becomes the inner exception, and MergeSqlEParametro
				' gets the command so it can build the new message.
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Function

		Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Data.Common.DbDataReader Implements IPessoaDAL._obter

			Dim _Sql As String = PessoaDALSQL._obterSQLSelect(CdPessoa)
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))
 
			If CdPessoa <> Nothing  Then
				With _Cmd
					.Parameters.Add("@CdPessoa", SqlDbType.Int)
					.Parameters("@CdPessoa").Value = CdPessoa
				End With
			End If

			Dim _DtrPessoa As SqlClient.SqlDataReader
			Try
			   _DtrPessoa = _Cmd.ExecuteReader()
			   Return _DtrPessoa

			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Function

#End Region

#Region "Incluir"

		''' <summary>
		''' Inserts one person. Every field of PessoaBO is copied into a command whose parameters
		''' are already declared. Value-type fields at their default value, and reference fields
		''' that are Nothing, are sent as NULL.
		''' </summary>
		Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO) Implements IPessoaDAL._incluir

			' The factory declares all 33 parameters up front, so each name used below must match
			' one it added, or the Parameters lookup throws.
			Dim _Cmd As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

			With PessoaBO

			 ' Comparing a value type with Nothing compares it with its default. For example,
			 ' CdPessoa = 0 is stored as NULL, while CdPessoa = 15 is stored as 15. The same
			 ' applies to the bairro, cidade, tipo logradouro and UF codes.
			 If .CdPessoa <> Nothing  Then
			   _Cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
			   _Cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			 If .CdBairro <> Nothing  Then
			   _Cmd.Parameters("@Cd_Bairro").Value = .CdBairro
			Else
			   _Cmd.Parameters("@Cd_Bairro").Value = Convert.DBNull
			End If

			 If .CdBairroCob <> Nothing  Then
			   _Cmd.Parameters("@Cd_BairroCob").Value = .CdBairroCob
			Else
			   _Cmd.Parameters("@Cd_BairroCob").Value = Convert.DBNull
			End If

			 ' String fields test only for Nothing, so an empty string "" is stored as an empty
			 ' value, not NULL.
			 If .CdCgcCpf IsNot Nothing Then
			   _Cmd.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			Else
			   _Cmd.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
			End If

			 If .CdCidade <> Nothing  Then
			   _Cmd.Parameters("@Cd_Cidade").Value = .CdCidade
			Else
			   _Cmd.Parameters("@Cd_Cidade").Value = Convert.DBNull
			End If

			 If .CdCidadeCob <> Nothing  Then
			   _Cmd.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
			Else
			   _Cmd.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
			End If

			 If .CdEp IsNot Nothing Then
			   _Cmd.Parameters("@Cd_Ep").Value = .CdEp
			Else
			   _Cmd.Parameters("@Cd_Ep").Value = Convert.DBNull
			End If

			 If .CdEpCob IsNot Nothing Then
			   _Cmd.Parameters("@Cd_EpCob").Value = .CdEpCob
			Else
			   _Cmd.Parameters("@Cd_EpCob").Value = Convert.DBNull
			End If

			 If .CdIEstRg IsNot Nothing Then
			   _Cmd.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			Else
			   _Cmd.Parameters("@Cd_IEstRg").Value = Convert.DBNull
			End If

			 If .CdIMunicipal IsNot Nothing Then
			   _Cmd.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
			Else
			   _Cmd.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
			End If

			 If .CdTipoLogradouro <> Nothing  Then
			   _Cmd.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			Else
			   _Cmd.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
			End If

			 If .CdTipoLogradouroCob <> Nothing  Then
			   _Cmd.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
			Else
			   _Cmd.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
			End If

			 If .CdTelefone IsNot Nothing Then
			   _Cmd.Parameters("@Cd_Telefone").Value = .CdTelefone
			Else
			   _Cmd.Parameters("@Cd_Telefone").Value = Convert.DBNull
			End If

			 If .CdUF <> Nothing  Then
			   _Cmd.Parameters("@Cd_UF").Value = .CdUF
			Else
			   _Cmd.Parameters("@Cd_UF").Value = Convert.DBNull
			End If

			 If .CdUfCob <> Nothing  Then
			   _Cmd.Parameters("@Cd_UfCob").Value = .CdUfCob
			Else
			   _Cmd.Parameters("@Cd_UfCob").Value = Convert.DBNull
			End If

			 If .DsComplemento IsNot Nothing Then
			   _Cmd.Parameters("@Ds_Complemento").Value = .DsComplemento
			Else
			   _Cmd.Parameters("@Ds_Complemento").Value = Convert.DBNull
			End If

			 If .DsComplementoCob IsNot Nothing Then
			   _Cmd.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
			Else
			   _Cmd.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
			End If

			 ' An unset Date equals DateTime.MinValue (year 1) and is sent as NULL. This keeps it
			 ' out of the SQL Server datetime range, which starts in 1753.
			 If .DtFundNasc <> Nothing  Then
			   _Cmd.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			Else
			   _Cmd.Parameters("@Dt_FundNasc").Value = Convert.DBNull
			End If

			 If .DtInclusao <> Nothing  Then
			   _Cmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
			Else
			   _Cmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
			End If

			 ' These fields use IsDBNull instead of a Nothing test. A False or 0 value is written
			 ' as it is, and only an actual DBNull value becomes NULL.
			 If Not IsDBNull(.FlIssRetido)  Then
			   _Cmd.Parameters("@Fl_IssRetido").Value = .FlIssRetido
			Else
			   _Cmd.Parameters("@Fl_IssRetido").Value = Convert.DBNull
			End If

			 If Not IsDBNull(.IcSincronizado)  Then
			   _Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
			   _Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			 If .NmFantasia IsNot Nothing Then
			   _Cmd.Parameters("@Nm_Fantasia").Value = .NmFantasia
			Else
			   _Cmd.Parameters("@Nm_Fantasia").Value = Convert.DBNull
			End If

			 If .NmFiliacao IsNot Nothing Then
			   _Cmd.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			Else
			   _Cmd.Parameters("@Nm_Filiacao").Value = Convert.DBNull
			End If

			 If .NmPessoa IsNot Nothing Then
			   _Cmd.Parameters("@Nm_Pessoa").Value = .NmPessoa
			Else
			   _Cmd.Parameters("@Nm_Pessoa").Value = Convert.DBNull
			End If

			 If Not IsDBNull(.NoChecksumPAF)  Then
			   _Cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
			Else
			   _Cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
			End If

			 If Not IsDBNull(.NoImovel)  Then
			   _Cmd.Parameters("@No_Imovel").Value = .NoImovel
			Else
			   _Cmd.Parameters("@No_Imovel").Value = Convert.DBNull
			End If

			 If Not IsDBNull(.NoImovelCob)  Then
			   _Cmd.Parameters("@No_ImovelCob").Value = .NoImovelCob
			Else
			   _Cmd.Parameters("@No_ImovelCob").Value = Convert.DBNull
			End If

			 If Not IsDBNull(.NoTipoPessoa)  Then
			   _Cmd.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			Else
			   _Cmd.Parameters("@No_TipoPessoa").Value = Convert.DBNull
			End If

			 If .NmLogradouro IsNot Nothing Then
			   _Cmd.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			Else
			   _Cmd.Parameters("@Nm_Logradouro").Value = Convert.DBNull
			End If

			 If .NmLogradouroCob IsNot Nothing Then
			   _Cmd.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
			Else
			   _Cmd.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
			End If

			 If .DsPontoDeReferencia IsNot Nothing Then
			   _Cmd.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
			Else
			   _Cmd.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
			End If

			 If .NmEMail IsNot Nothing Then
			   _Cmd.Parameters("@Nm_EMail").Value = .NmEMail
			Else
			   _Cmd.Parameters("@Nm_EMail").Value = Convert.DBNull
			End If

			 ' A Nothing image becomes NULL. Otherwise the value is sent through the Image
			 ' parameter, which the factory caps at 3,000,000 bytes.
			 If .ImPessoa IsNot Nothing Then
			   _Cmd.Parameters("@Im_Pessoa").Value = .ImPessoa
			Else
			   _Cmd.Parameters("@Im_Pessoa").Value = Convert.DBNull
			End If

			End With


			Try
				' ExecuteNonQuery's affected-row count is discarded, so success here only means
				' the statement ran without a database error.
				_Cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Sub

#End Region

#Region "Alterar"

		''' <summary>
		''' Updates one person with the same field-to-parameter mapping as _incluir, but through the
		''' update command. Every parameter gets a value, so a field left at its default is written
		''' as NULL rather than being skipped.
		''' </summary>
		Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO) Implements IPessoaDAL._alterar

			Dim _Cmd As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

			With PessoaBO

			     ' CdPessoa = 0 is sent as NULL here too, so the update's key parameter carries no
			     ' usable code in that case.
			     If .CdPessoa <> Nothing Then
			        _Cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			     Else
			        _Cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			     End If

			     If .CdBairro <> Nothing Then
			        _Cmd.Parameters("@Cd_Bairro").Value = .CdBairro
			     Else
			        _Cmd.Parameters("@Cd_Bairro").Value = Convert.DBNull
			     End If

			     If .CdBairroCob <> Nothing Then
			        _Cmd.Parameters("@Cd_BairroCob").Value = .CdBairroCob
			     Else
			        _Cmd.Parameters("@Cd_BairroCob").Value = Convert.DBNull
			     End If

			     If .CdCgcCpf IsNot Nothing Then
			        _Cmd.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
			     Else
			        _Cmd.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
			     End If

			     If .CdCidade <> Nothing Then
			        _Cmd.Parameters("@Cd_Cidade").Value = .CdCidade
			     Else
			        _Cmd.Parameters("@Cd_Cidade").Value = Convert.DBNull
			     End If

			     If .CdCidadeCob <> Nothing Then
			        _Cmd.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
			     Else
			        _Cmd.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
			     End If

			     If .CdEp IsNot Nothing Then
			        _Cmd.Parameters("@Cd_Ep").Value = .CdEp
			     Else
			        _Cmd.Parameters("@Cd_Ep").Value = Convert.DBNull
			     End If

			     If .CdEpCob IsNot Nothing Then
			        _Cmd.Parameters("@Cd_EpCob").Value = .CdEpCob
			     Else
			        _Cmd.Parameters("@Cd_EpCob").Value = Convert.DBNull
			     End If

			     If .CdIEstRg IsNot Nothing Then
			        _Cmd.Parameters("@Cd_IEstRg").Value = .CdIEstRg
			     Else
			        _Cmd.Parameters("@Cd_IEstRg").Value = Convert.DBNull
			     End If

			     If .CdIMunicipal IsNot Nothing Then
			        _Cmd.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
			     Else
			        _Cmd.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
			     End If

			     If .CdTipoLogradouro <> Nothing Then
			        _Cmd.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
			     Else
			        _Cmd.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
			     End If

			     If .CdTipoLogradouroCob <> Nothing Then
			        _Cmd.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
			     Else
			        _Cmd.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
			     End If

			     If .CdTelefone IsNot Nothing Then
			        _Cmd.Parameters("@Cd_Telefone").Value = .CdTelefone
			     Else
			        _Cmd.Parameters("@Cd_Telefone").Value = Convert.DBNull
			     End If

			     If .CdUF <> Nothing Then
			        _Cmd.Parameters("@Cd_UF").Value = .CdUF
			     Else
			        _Cmd.Parameters("@Cd_UF").Value = Convert.DBNull
			     End If

			     If .CdUfCob <> Nothing Then
			        _Cmd.Parameters("@Cd_UfCob").Value = .CdUfCob
			     Else
			        _Cmd.Parameters("@Cd_UfCob").Value = Convert.DBNull
			     End If

			     If .DsComplemento IsNot Nothing Then
			        _Cmd.Parameters("@Ds_Complemento").Value = .DsComplemento
			     Else
			        _Cmd.Parameters("@Ds_Complemento").Value = Convert.DBNull
			     End If

			     If .DsComplementoCob IsNot Nothing Then
			        _Cmd.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
			     Else
			        _Cmd.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
			     End If

			     If .DtFundNasc <> Nothing Then
			        _Cmd.Parameters("@Dt_FundNasc").Value = .DtFundNasc
			     Else
			        _Cmd.Parameters("@Dt_FundNasc").Value = Convert.DBNull
			     End If

			     If .DtInclusao <> Nothing Then
			        _Cmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
			     Else
			        _Cmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
			     End If

			     If Not IsDBNull(.FlIssRetido) Then
			        _Cmd.Parameters("@Fl_IssRetido").Value = .FlIssRetido
			     Else
			        _Cmd.Parameters("@Fl_IssRetido").Value = Convert.DBNull
			     End If

			     If Not IsDBNull(.IcSincronizado) Then
			        _Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			     Else
			        _Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			     End If

			     If .NmFantasia IsNot Nothing Then
			        _Cmd.Parameters("@Nm_Fantasia").Value = .NmFantasia
			     Else
			        _Cmd.Parameters("@Nm_Fantasia").Value = Convert.DBNull
			     End If

			     If .NmFiliacao IsNot Nothing Then
			        _Cmd.Parameters("@Nm_Filiacao").Value = .NmFiliacao
			     Else
			        _Cmd.Parameters("@Nm_Filiacao").Value = Convert.DBNull
			     End If

			     If .NmPessoa IsNot Nothing Then
			        _Cmd.Parameters("@Nm_Pessoa").Value = .NmPessoa
			     Else
			        _Cmd.Parameters("@Nm_Pessoa").Value = Convert.DBNull
			     End If

			     If Not IsDBNull(.NoChecksumPAF) Then
			        _Cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
			     Else
			        _Cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
			     End If

			     If Not IsDBNull(.NoImovel) Then
			        _Cmd.Parameters("@No_Imovel").Value = .NoImovel
			     Else
			        _Cmd.Parameters("@No_Imovel").Value = Convert.DBNull
			     End If

			     If Not IsDBNull(.NoImovelCob) Then
			        _Cmd.Parameters("@No_ImovelCob").Value = .NoImovelCob
			     Else
			        _Cmd.Parameters("@No_ImovelCob").Value = Convert.DBNull
			     End If

			     If Not IsDBNull(.NoTipoPessoa) Then
			        _Cmd.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
			     Else
			        _Cmd.Parameters("@No_TipoPessoa").Value = Convert.DBNull
			     End If

			     If .NmLogradouro IsNot Nothing Then
			        _Cmd.Parameters("@Nm_Logradouro").Value = .NmLogradouro
			     Else
			        _Cmd.Parameters("@Nm_Logradouro").Value = Convert.DBNull
			     End If

			     If .NmLogradouroCob IsNot Nothing Then
			        _Cmd.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
			     Else
			        _Cmd.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
			     End If

			     If .DsPontoDeReferencia IsNot Nothing Then
			        _Cmd.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
			     Else
			        _Cmd.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
			     End If

			     If .NmEMail IsNot Nothing Then
			        _Cmd.Parameters("@Nm_EMail").Value = .NmEMail
			     Else
			        _Cmd.Parameters("@Nm_EMail").Value = Convert.DBNull
			     End If

			     If .ImPessoa IsNot Nothing Then
			        _Cmd.Parameters("@Im_Pessoa").Value = .ImPessoa
			     Else
			        _Cmd.Parameters("@Im_Pessoa").Value = Convert.DBNull
			     End If

			End With

			Try
				' The affected-row count is not read, so an update that matches no row does not
				' raise an error.
				_Cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Sub

#End Region

#Region "Excluir"

		''' <summary>
		''' Deletes a person by code. Unlike the insert and update paths, the code is bound as it
		''' is, so 0 is sent as 0 and not as NULL.
		''' </summary>
		Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) Implements IPessoaDAL._excluir

			Dim _Cmd As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoa)
			_Cmd.Parameters("@Cd_Pessoa").Value = CdPessoa

			Try
				_Cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Sub

#End Region

#Region "Existe"

		''' <summary>
		''' Reports whether a person exists by running a scalar query and testing its first column
		''' as a string.
		''' </summary>
		Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Boolean Implements IPessoaDAL._existe

			' obter    a sqlString conforme os parametros passados
			Dim _Sql As String = PessoaDALSQL._existeSQLSelect(CdPessoa)
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))
			Dim _Retorno As String

			' A code of 0 adds no parameter, which matches the rule in _consultar and _obter.
			If CdPessoa <> Nothing  Then
				With _Cmd
					.Parameters.Add("@CdPessoa", SqlDbType.Int)
					.Parameters("@CdPessoa").Value = CdPessoa
				End With
			End If

			Try
			   ' When no row comes back, ExecuteScalar returns Nothing. CType turns that into a
			   ' Nothing string, and VB treats a Nothing string as equal to String.Empty, so the
			   ' method returns False. Any non-empty first value returns True.
			   _Retorno = CType(_Cmd.ExecuteScalar(), String)
			   If _Retorno <> String.Empty  Then
			      'Existe
			      Return True
			   Else
			      Return False
			   End If
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Function

#End Region

#Region "ConsultarIdentificador"

		''' <summary>
		''' Runs a parameterless scalar query and converts its first value to Int32.
		''' </summary>
		Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IPessoaDAL._consultarIdentificador

			Dim _Sql As String = PessoaDALSQL._consultarSQLSelectIdentificador
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))


			Try
			   Return CType(_Cmd.ExecuteScalar(), Int32)
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Function

#End Region

		''' <summary>
		''' Reads the stored checksum for one person. A code of 0 binds no parameter.
		''' </summary>
		Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Int32 Implements IPessoaDAL._obterNoCheckSum

			' obter    a sqlString conforme os parametros passados
			Dim _Sql As String = PessoaDALSQL._obterNoCheckSumSQLSelect(CdPessoa)
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))

			If CdPessoa <> Nothing  Then
				With _Cmd
					.Parameters.Add("@CdPessoa", SqlDbType.Int)
					.Parameters("@CdPessoa").Value = CdPessoa
				End With
			End If

			Try
			   ' A database NULL checksum is returned as 0. Otherwise the scalar query is run
			   ' again and its result is converted to Integer.
			   If IsDBNull(_Cmd.ExecuteScalar()) Then Return 0
			   Return CType(_Cmd.ExecuteScalar(), Integer)
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try

		End Function

		Private Function _obterCnpjOuCPF(ByRef BDados As BancoDeDados, ByVal CdPessoa As Int32) As String Implements IPessoaDAL._obterCnpjOuCPF
			Dim _Sql As String = PessoaDALSQL.SelectCnpjOuCPF(CdPessoa)
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))

			With _Cmd
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With

			Try
				Dim _Retorno As Object = _Cmd.ExecuteScalar()
				' A NULL column gives String.Empty, so callers test the result with "" and never
				' with Nothing.
				If IsDBNull(_Retorno) Then Return String.Empty
				Return CType(_Retorno, String)
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Runs the per-record checksum update for the PessoaBO code. A code of 0 is bound as NULL,
		''' in the same way as in _incluir and _alterar.
		''' </summary>
		Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO) Implements IPessoaDAL._atualizarCheckSumDeRegistroPAF
			Dim _Cmd As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

			With PessoaBO
			     If .CdPessoa <> Nothing Then
			        _Cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
			     Else
			        _Cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			     End If

			End With


			Try
				_Cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End Sub

		''' <summary>
		''' Runs the table-wide checksum update. It takes no parameters, so it depends only on the
		''' SQL from PessoaDALSQL.
		''' </summary>
		Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPessoaDAL._atualizarCheckSumDeTabelaPAF
			Dim _Cmd As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

			Try
				_Cmd.ExecuteNonQuery()
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End Sub

		''' <summary>
		''' Runs the table-level validation query and returns True only when the scalar result
		''' equals 0.
		''' </summary>
		Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPessoaDAL._validarCheckSumDeTabelaPAF
			Dim _Sql As String = PessoaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))
			Dim _DtValida As Boolean = False

			Try
				' With Option Strict off, the Object returned by ExecuteScalar is compared with 0
				' late-bound. A scalar of 0 sets True, and any other number leaves the initial
				' False.
				If _Cmd.ExecuteScalar() = 0 Then _DtValida = True
				Return _DtValida
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Validates the checksum of one record. The result is True when the scalar query returns
		''' 0, and otherwise keeps Boolean's default False.
		''' </summary>
		Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PessoaBO As PessoaBO) As Boolean Implements IPessoaDAL._validarCheckSumDeRegistroPAF
			Dim _Sql As String = PessoaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(BDados.Conexao, SqlClient.SqlConnection))
			Dim _DtValida As Boolean

			With PessoaBO

				' @Cd_Pessoa is added only for a non-zero code, so a PessoaBO with CdPessoa = 0
				' runs the query without that parameter.
				If .CdPessoa <> Nothing  Then
					_Cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int)
					_Cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
				End If

			End With

			Try
				If _Cmd.ExecuteScalar() = 0 Then _DtValida = True
				Return _DtValida
			Catch ex As SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(_Cmd, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

#Region "Metodos privados"

		''' <summary>
		''' Creates the insert command and declares every parameter with its type, size and source
		''' column, leaving values for _incluir to fill.
		''' </summary>
		Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

			Dim _Sql As String = PessoaDALSQL._consultarSQLInsert
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(conexao, SqlClient.SqlConnection))

   			' The size argument limits variable-length values when they are sent. For example, a
   			' 20-character Cd_CgcCpf would reach the server as its first 18 characters. For
   			' fixed-size types such as Int, Bit and DateTime the size has no effect. The
   			' source-column name matters only when a data adapter fills values, and here each
   			' value is set by hand.
   			_Cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
   			_Cmd.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
   			_Cmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
   			_Cmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
   			_Cmd.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
   			_Cmd.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
   			_Cmd.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
   			_Cmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
   			_Cmd.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
   			' These write commands use underscored names such as @Cd_Pessoa, while the query
   			' methods add @CdPessoa. Each name has to match the text its own SQL builder produces.
   			_Cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
   			_Cmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
   			_Cmd.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
   			_Cmd.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
   			_Cmd.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
   			_Cmd.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
   			_Cmd.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
   			_Cmd.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
   			_Cmd.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
   			_Cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
   			_Cmd.Parameters.Add("@Fl_IssRetido", SqlDbType.Bit, 6, "Fl_IssRetido")
			_Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
   			_Cmd.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
   			_Cmd.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
   			_Cmd.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
   			_Cmd.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
   			_Cmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
   			_Cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
   			_Cmd.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
   			_Cmd.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
   			_Cmd.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
   			_Cmd.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
   			_Cmd.Parameters.Add("@Nm_EMail", SqlDbType.VarChar, 200, "Nm_EMail")
   			' Image data longer than 3,000,000 bytes is cut to that length when sent.
   			_Cmd.Parameters.Add("@Im_Pessoa", SqlDbType.Image, 3000000, "Im_Pessoa")
   			Return _Cmd

		End Function

		''' <summary>
		''' Creates the update command with the same 33 parameter definitions as the insert factory.
		''' Any column added to one factory must be added to the other and to both mapping blocks.
		''' </summary>
		Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

			Dim _Sql As String = PessoaDALSQL._consultarSQLUpdate
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(conexao, SqlClient.SqlConnection))

   			_Cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
   			_Cmd.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
   			_Cmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
   			_Cmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
   			_Cmd.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
   			_Cmd.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
   			_Cmd.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
   			_Cmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
   			_Cmd.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
   			_Cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
   			_Cmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
   			_Cmd.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
   			_Cmd.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
   			_Cmd.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
   			_Cmd.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
   			_Cmd.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
   			_Cmd.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
   			_Cmd.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
   			_Cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
   			_Cmd.Parameters.Add("@Fl_IssRetido", SqlDbType.Bit, 6, "Fl_IssRetido")
			_Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
   			_Cmd.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
   			_Cmd.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
   			_Cmd.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
   			_Cmd.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
   			_Cmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
   			_Cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
   			_Cmd.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
   			_Cmd.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
   			_Cmd.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
   			_Cmd.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
   			_Cmd.Parameters.Add("@Nm_EMail", SqlDbType.VarChar, 200, "Nm_EMail")
   			_Cmd.Parameters.Add("@Im_Pessoa", SqlDbType.Image, 3000000, "Im_Pessoa")
   			Return _Cmd

		End Function

		Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoa As Int32) As Data.Common.DbCommand

			 Dim _Sql As String = PessoaDALSQL._consultarSQLDelete
			 Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(conexao, SqlClient.SqlConnection))

    			_Cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    			Return _Cmd

		End Function

		Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
			Dim _Sql As String = PessoaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(conexao, SqlClient.SqlConnection))

			_Cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
			Return _Cmd
		End Function

		''' <summary>
		''' Creates the table-wide checksum command with no parameters, so its SQL must not contain
		''' any placeholder.
		''' </summary>
		Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
			Dim _Sql As String = PessoaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
			Dim _Cmd As New SqlClient.SqlCommand(_Sql, CType(conexao, SqlClient.SqlConnection))

			Return _Cmd
		End Function

#End Region
       
End Class
