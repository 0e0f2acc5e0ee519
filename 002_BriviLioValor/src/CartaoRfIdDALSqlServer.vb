''' <summary>
''' Reads and writes RFID card records in SQL Server on the connection held by a BancoDeDados
''' instance, and implements ICartaoRfIdDAL. Each method gets its SQL text from CartaoRfIdDALSQL,
''' then builds a SqlClient command on that connection, binds parameters and runs it. Query methods
''' hand the open data reader back to the caller, and scalar methods convert the first value to
''' Boolean or Integer. Insert, update and delete use the helpers in the Comandos region, which
''' declare the full parameter set before values are filled in. Every SqlException is rethrown as
''' ExecuteSqlException, carrying text built by MergeSqlEParametro from the command and the error.
''' </summary>
Public Class CartaoRfIdDALSqlServer
	Implements ICartaoRfIdDAL

#Region "Ler"
	''' <summary>
	''' Each filter left at its default (zero for codes, empty for text) is simply not bound, so a
	''' caller passes only the criteria it wants, for example just CdPessoaUsuaria = 5 to bind one
	''' Int parameter. The reader is returned open and owned by the caller.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdPessoa As Integer = 0, Optional ByVal DsEtiqueta As String = "",
								 Optional ByVal DsIdentificadorCartao As String = "", Optional ByVal NmPessoa As String = "", Optional ByVal NmFuncionario As String = "", Optional ByVal NoTipoIdentificacao As Integer = 0) As Common.DbDataReader Implements ICartaoRfIdDAL._consultar

		' The same filter values go to the SQL builder and to the binding checks below, so every
		' placeholder in the returned text must have a matching Add here under the same zero or
		' blank test; a placeholder without a bound parameter makes SQL Server reject the command.
		Dim sql As String = CartaoRfIdDALSQL._consultarSQLSelect(CdFuncionario, CdPessoaUsuaria, CdPessoa, DsEtiqueta, DsIdentificadorCartao, NmPessoa, NmFuncionario, NoTipoIdentificacao)
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		' Zero means "no filter" for every integer criterion, so a real code of 0 can never be
		' searched for.
		If CdFuncionario <> 0 Then
			With cm
				.Parameters.Add("@CdFuncionario", SqlDbType.Int)
				.Parameters("@CdFuncionario").Value = CdFuncionario
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdPessoa <> 0 Then
			With cm
				.Parameters.Add("@CdPessoa", SqlDbType.Int)
				.Parameters("@CdPessoa").Value = CdPessoa
			End With
		End If

		' DsEtiqueta must not be Nothing, because Trim is called on it, and a value of only spaces
		' counts as absent, although an untrimmed value is what gets bound.
		If DsEtiqueta.Trim <> "" Then
			With cm
				.Parameters.Add("@DsEtiqueta", SqlDbType.VarChar)
				.Parameters("@DsEtiqueta").Value = DsEtiqueta
			End With
		End If

		If DsIdentificadorCartao.Trim <> "" Then
			With cm
				.Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
				.Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
			End With
		End If

		' Unlike the label and card identifier, names are compared without Trim, so a name of only
		' spaces is bound as a filter, while Nothing compares equal to "" in Visual Basic and is
		' left out.
		If NmPessoa <> "" Then
			With cm
				.Parameters.Add("@NmPessoa", SqlDbType.VarChar)
				.Parameters("@NmPessoa").Value = NmPessoa
			End With
		End If

		If NmFuncionario <> "" Then
			With cm
				.Parameters.Add("@NmFuncionario", SqlDbType.VarChar)
				.Parameters("@NmFuncionario").Value = NmFuncionario
			End With
		End If

		If NoTipoIdentificacao <> 0 Then
			With cm
				.Parameters.Add("@NoTipoIdentificacao", SqlDbType.Int)
				.Parameters("@NoTipoIdentificacao").Value = NoTipoIdentificacao
			End With
		End If
		Try

			' The reader keeps the connection busy until it is closed, so the caller should close
			' it before running another command on the same BancoDeDados connection, unless that
			' connection allows several active result sets.
			Return cm.ExecuteReader

		Catch exSql As SqlClient.SqlException
			' The wrapper keeps the SqlException as inner exception and adds text built from the
			' command and the error, so callers see which SQL and parameter values failed.
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Looks up a single card by owner code and card identifier, binding each only when it is
	''' nonzero or non-blank. The ByRef arguments are only read, never changed.
	''' DsIdentificadorCartao must not be Nothing, since Trim is called on it.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As Common.DbDataReader Implements ICartaoRfIdDAL._obter

		Dim sql As String = CartaoRfIdDALSQL._obterSQLSelect(CdPessoaUsuaria, DsIdentificadorCartao)
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If DsIdentificadorCartao.Trim <> "" Then
			With cm
				.Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
				.Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
			End With
		End If

		Try

			Return cm.ExecuteReader
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' The SQL text here is built without arguments, so it is the same for every call, while
	''' parameters are still added conditionally. With CdPessoaUsuaria = 0 or a blank identifier,
	''' the matching parameter is missing, and any placeholder for it in that fixed text would fail.
	''' </summary>
	Private Function _obterClienteFidelidade(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorCartao As String) As Common.DbDataReader Implements ICartaoRfIdDAL._obterClienteFidelidade

		Dim sql As String = CartaoRfIdDALSQL._obterClienteFidelidadeSQL()
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If DsIdentificadorCartao.Trim <> "" Then
			With cm
				.Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
				.Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
			End With
		End If

		Try

			Return cm.ExecuteReader
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "Escrever"
	''' <summary>
	''' Copies every field of the business object into the insert command from
	''' _consultarComandoIncluir, converting "empty" values to DBNull so the row gets NULL columns,
	''' then runs it once.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO) Implements ICartaoRfIdDAL._incluir
		Dim cm As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
		With CartaoRfIdBO

			' For an Integer property, Nothing means 0, so a code of 0 is stored as NULL rather
			' than 0; for example CdPessoa = 0 gives NULL and CdPessoa = 12 gives 12.
			If (Not .CdPessoa = Nothing) Then
				cm.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				cm.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			' Visual Basic string comparison treats Nothing as equal to String.Empty, so both
			' Nothing and "" become NULL for the vehicle code and the card identifier.
			If (.CdVeiculo <> String.Empty) Then
				cm.Parameters("@Cd_Veiculo").Value = .CdVeiculo
			Else
				cm.Parameters("@Cd_Veiculo").Value = Convert.DBNull
			End If

			If (Not .CdFuncionario = Nothing) Then
				cm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
			Else
				cm.Parameters("@Cd_Funcionario").Value = Convert.DBNull
			End If

			If (Not .CdPessoaUsuaria = Nothing) Then
				cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			' This test is Is Nothing, not a comparison with String.Empty, so an empty label "" is
			' stored as an empty string while only Nothing becomes NULL; the automation type below
			' follows the same rule.
			If (Not .DsEtiqueta Is Nothing) Then
				cm.Parameters("@Ds_Etiqueta").Value = .DsEtiqueta
			Else
				cm.Parameters("@Ds_Etiqueta").Value = Convert.DBNull
			End If

			If (.DsIdentificadorCartao <> String.Empty) Then
				cm.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
			Else
				cm.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
			End If

			If (Not .DsTipoAtualizacaoAutomacao Is Nothing) Then
				cm.Parameters("@Ds_TipoAtualizacaoAutomacao").Value = .DsTipoAtualizacaoAutomacao
			Else
				cm.Parameters("@Ds_TipoAtualizacaoAutomacao").Value = Convert.DBNull
			End If

			' NULL is sent only when the property itself holds DBNull.Value; any other value,
			' including False or 0, is bound as it is.
			If (Not IsDBNull(.IcSincronizado)) Then
				cm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If (Not IsDBNull(.NoPosicaoRegistro)) Then
				cm.Parameters("@No_PosicaoRegistro").Value = .NoPosicaoRegistro
			Else
				cm.Parameters("@No_PosicaoRegistro").Value = Convert.DBNull
			End If

			' Image properties are bound when they are not Nothing, so an empty byte array is
			' stored as an empty value, not NULL.
			If (Not .ImEtiqueta Is Nothing) Then
				cm.Parameters("@Im_Etiqueta").Value = .ImEtiqueta
			Else
				cm.Parameters("@Im_Etiqueta").Value = Convert.DBNull
			End If

			If (Not .ImVeiculo Is Nothing) Then
				cm.Parameters("@Im_Veiculo").Value = .ImVeiculo
			Else
				cm.Parameters("@Im_Veiculo").Value = Convert.DBNull
			End If

			If (Not .NoTipoIdentificacao = Nothing) Then
				cm.Parameters("@No_TipoIdentificacao").Value = .NoTipoIdentificacao
			Else
				cm.Parameters("@No_TipoIdentificacao").Value = Convert.DBNull
			End If
		End With

		' The insert runs on whatever connection and transaction state the BancoDeDados instance
		' holds; no transaction is opened or committed here.
		Try
			cm.ExecuteNonQuery()
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Uses exactly the same field-to-parameter mapping and null rules as _incluir, but with the
	''' command from _consultarComandoAtualizar. A new column must be added to both methods and to
	''' both command helpers.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO) Implements ICartaoRfIdDAL._alterar
		Dim cm As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
		With CartaoRfIdBO

			If (Not .CdPessoa = Nothing) Then
				cm.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				cm.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			If (.CdVeiculo <> String.Empty) Then
				cm.Parameters("@Cd_Veiculo").Value = .CdVeiculo
			Else
				cm.Parameters("@Cd_Veiculo").Value = Convert.DBNull
			End If

			If (Not .CdFuncionario = Nothing) Then
				cm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
			Else
				cm.Parameters("@Cd_Funcionario").Value = Convert.DBNull
			End If

			If (Not .CdPessoaUsuaria = Nothing) Then
				cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If (Not .DsEtiqueta Is Nothing) Then
				cm.Parameters("@Ds_Etiqueta").Value = .DsEtiqueta
			Else
				cm.Parameters("@Ds_Etiqueta").Value = Convert.DBNull
			End If

			If (.DsIdentificadorCartao <> String.Empty) Then
				cm.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
			Else
				cm.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
			End If

			If (Not .DsTipoAtualizacaoAutomacao Is Nothing) Then
				cm.Parameters("@Ds_TipoAtualizacaoAutomacao").Value = .DsTipoAtualizacaoAutomacao
			Else
				cm.Parameters("@Ds_TipoAtualizacaoAutomacao").Value = Convert.DBNull
			End If

			If (Not IsDBNull(.IcSincronizado)) Then
				cm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If (Not IsDBNull(.NoPosicaoRegistro)) Then
				cm.Parameters("@No_PosicaoRegistro").Value = .NoPosicaoRegistro
			Else
				cm.Parameters("@No_PosicaoRegistro").Value = Convert.DBNull
			End If

			If (Not .ImEtiqueta Is Nothing) Then
				cm.Parameters("@Im_Etiqueta").Value = .ImEtiqueta
			Else
				cm.Parameters("@Im_Etiqueta").Value = Convert.DBNull
			End If

			If (Not .ImVeiculo Is Nothing) Then
				cm.Parameters("@Im_Veiculo").Value = .ImVeiculo
			Else
				cm.Parameters("@Im_Veiculo").Value = Convert.DBNull
			End If

			If (Not .NoTipoIdentificacao = Nothing) Then
				cm.Parameters("@No_TipoIdentificacao").Value = .NoTipoIdentificacao
			Else
				cm.Parameters("@No_TipoIdentificacao").Value = Convert.DBNull
			End If
		End With

		Try
			cm.ExecuteNonQuery()
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Deletes by owner code and card identifier. Both values are always bound, even 0 or empty,
	''' because this path has no "skip when absent" checks.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) Implements ICartaoRfIdDAL._excluir
		' The helper receives the key values but only declares the parameters, so the values are
		' set here after it returns.
		Dim cm As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsIdentificadorCartao)

		With cm
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Ds_IdentificadorCartao").Value = DsIdentificadorCartao
		End With

		Try
			cm.ExecuteNonQuery()
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "Outros"
	''' <summary>
	''' Returns True when the query yields a non-empty first value for the owner and card
	''' identifier, binding each filter only when it is nonzero or non-blank.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As Boolean Implements ICartaoRfIdDAL._existe

		Dim sql As String = CartaoRfIdDALSQL._existeSQLSelect(CdPessoaUsuaria, DsIdentificadorCartao)
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If DsIdentificadorCartao.Trim <> "" Then
			With cm
				.Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
				.Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
			End With
		End If

		Try
			Dim strCodigo As String
			' The scalar is converted to String; when no row matches, ExecuteScalar returns
			' Nothing, which compares equal to String.Empty, so the result is False. A code such
			' as 15 becomes "15" and gives True.
			strCodigo = cm.ExecuteScalar
			If (strCodigo <> String.Empty) Then
				Return True
			End If

			Return False

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs a fixed query with no parameters and converts its scalar result to Integer.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICartaoRfIdDAL._consultarIdentificador
		Dim sql As String = CartaoRfIdDALSQL._consultarSQLSelectIdentificador
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		Try
			Return cm.ExecuteScalar()

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the stored checksum number for one card, or 0 when the value is NULL.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As Integer Implements ICartaoRfIdDAL._obterNoCheckSum

		Dim sql As String = CartaoRfIdDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsIdentificadorCartao)
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If DsIdentificadorCartao.Trim <> "" Then
			With cm
				.Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
				.Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
			End With
		End If

		Try

			' The query runs twice, once for the NULL test and once for the value, so both runs
			' must see the same data. When no row matches, ExecuteScalar returns Nothing, which is
			' not DBNull, and Nothing converted to Integer is also 0.
			If IsDBNull(cm.ExecuteScalar()) Then
				Return 0
			End If

			Return cm.ExecuteScalar()
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the count produced by the open-cash query for one owner and employee, or 0 when the
	''' scalar is NULL.
	''' </summary>
	Private Function _consultarQtCaixaAberto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdFuncionario As Integer) As Integer Implements ICartaoRfIdDAL._consultarQtCaixaAberto
		Dim sql As String = CartaoRfIdDALSQL._consultarQtCaixaAbertoSQL(CdPessoaUsuaria, CdFuncionario)
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		' Unlike the filter methods, both parameters here are always bound, so a 0 code is sent to
		' SQL Server as the value 0 and not left out.
		With cm
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		End With

		With cm
			.Parameters.Add("@Cd_Funcionario", SqlDbType.Int)
			.Parameters("@Cd_Funcionario").Value = CdFuncionario
		End With

		Try

			' The query is executed twice, first to test for NULL and then to read the value that
			' is returned.
			If Not IsDBNull(cm.ExecuteScalar()) Then
				Return cm.ExecuteScalar()
			End If

			Return 0
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns an open reader over the cards with open cash. The owner code is bound only when
	''' nonzero, and the SQL text does not depend on it.
	''' </summary>
	Private Function _obterCartoesComCaixaAberto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements ICartaoRfIdDAL._obterCartoesComCaixaAberto
		Dim sql As String = CartaoRfIdDALSQL._obterSelectObterCartoesComCaixaAbertoSQL()
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
				.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			Return cm.ExecuteReader()

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs the command built by _obterComandoCheckSumDeRegistroPAF and returns nothing; the
	''' business object argument is not read here.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO) Implements ICartaoRfIdDAL._atualizarCheckSumDeRegistroPAF
		Dim cm As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		Try
			cm.ExecuteNonQuery()

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs the fixed statement from _obterComandoAtualizarCheckSumDeTabelaPAF, which has no
	''' parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICartaoRfIdDAL._atualizarCheckSumDeTabelaPAF
		Dim cm As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			cm.ExecuteNonQuery()

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Treats a scalar of 0 as a successful check, so a result such as 3 returns False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICartaoRfIdDAL._validarCheckSumDeTabelaPAF
		Dim sql As String = CartaoRfIdDALSQL._selectValidarCheckSumDeTabelaPAFSQL
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
		Dim Retorno As Boolean = False

		Try
			' Under late binding the Object result is compared numerically with 0, so the query
			' must return a number.
			If cm.ExecuteScalar = 0 Then
				Retorno = True
			End If

			Return Retorno
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Uses the same rule as the table check: True only when the fixed query's scalar equals 0, and
	''' False otherwise, since Retorno starts as False by default. The card argument does not affect
	''' the query.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoRfId As CartaoRfIdBO) As Boolean Implements ICartaoRfIdDAL._validarCheckSumDeRegistroPAF
		Dim sql As String = CartaoRfIdDALSQL._selectValidarCheckSumDeRegistroPAFSQL
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
		Dim Retorno As Boolean

		Try

			If cm.ExecuteScalar = 0 Then
				Retorno = True
			End If

			Return Retorno

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Checks whether the owner and employee pair has any RFID card, binding both codes even when
	''' they are 0.
	''' </summary>
	Private Function _existeCartaoRfIdParaOFuncionario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As Boolean Implements ICartaoRfIdDAL._existeCartaoRfIdParaOFuncionario
		Dim sql As String = CartaoRfIdDALSQL._existeCartaoRfIdParaOFuncionarioSQL(CdPessoaUsuaria, CdFuncionario)
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
		Dim retorno As Boolean = False

		With cm
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With

		With cm
			.Parameters.Add("@CdFuncionario", SqlDbType.Int)
			.Parameters("@CdFuncionario").Value = CdFuncionario
		End With

		Try
			Dim strCodigo As String = String.Empty
			' A scalar of Nothing (no row) converts to an empty string and leaves the result
			' False; any non-empty value makes it True.
			strCodigo = cm.ExecuteScalar

			If (strCodigo <> String.Empty) Then
				retorno = True
			End If

			Return retorno
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the scalar of a fixed count query converted to Integer, with no parameters bound.
	''' </summary>
	Private Function _ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadas(ByRef BDados As BancoDeDados) As Integer Implements ICartaoRfIdDAL._ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadas
		Dim sql As String = CartaoRfIdDALSQL._ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadasSQL()
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		Try
			Return cm.ExecuteScalar()

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns an open reader over the cards selected by the fixed query, adding the owner filter
	''' parameter only when the code is nonzero.
	''' </summary>
	Private Function _consultarCartoesQueSeraoIncluidosNaListaNegra(ByRef BDados As BancoDeDados,
																	ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader Implements ICartaoRfIdDAL._consultarCartoesQueSeraoIncluidosNaListaNegra

		Dim sql As String = CartaoRfIdDALSQL._consultarCartoesQueSeraoIncluidosNaListaNegraSQL()
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			Return cm.ExecuteReader()
		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Same pattern as the method above: fixed SQL text, owner code bound only when nonzero, and
	''' the reader returned to the caller to close.
	''' </summary>
	Private Function _consultarCartoesQueEstaoComCaixaAberto(ByRef BDados As BancoDeDados,
															 ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader Implements ICartaoRfIdDAL._consultarCartoesQueEstaoComCaixaAberto

		Dim sql As String = CartaoRfIdDALSQL._consultarCartoesQueEstaoComCaixaAbertoSQL()
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try

			Return cm.ExecuteReader()

		Catch exSql As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs a bulk update for one owner and pump automation code, binding each only when nonzero,
	''' with a command timeout taken from the connection.
	''' </summary>
	Private Sub _atualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAutomacaoBomba As Integer) Implements ICartaoRfIdDAL._atualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacao
		Dim sql As String = CartaoRfIdDALSQL._AtualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacaoSQL
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdAutomacaoBomba <> 0 Then
			With cm
				.Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
				.Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
			End With
		End If

		Try
			' ConnectionTimeout is in seconds, so a connection timeout of 15 gives this statement
			' 15 seconds to run before SqlClient aborts it.
			cm.CommandTimeout = BDados.Conexao.ConnectionTimeout
			cm.ExecuteNonQuery()
		Catch exSql As SqlClient.SqlException
			' Only an error whose message is exactly this text becomes a plain Exception with that
			' message, dropping the SQL detail; any other SQL error is wrapped as usual.
			If exSql.Message = "O tempo limite de espera foi atingido" Then
				Throw New Exception("O tempo limite de espera foi atingido")
			Else
				Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cm, exSql), exSql)
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region " Comandos "
	''' <summary>
	''' Declares all twelve insert parameters by name, type, size and source column, without values;
	''' _incluir then sets each value by name, so names here must match those used there and in the
	''' SQL text.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = CartaoRfIdDALSQL._consultarSQLInsert
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

		cm.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		cm.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
		cm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
		cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		' For variable-length input parameters, SqlClient truncates values longer than the
		' declared size, so a 20-character label or card identifier is sent as its first 16
		' characters, and the vehicle code is cut to 8.
		cm.Parameters.Add("@Ds_Etiqueta", SqlDbType.VarChar, 16, "Ds_Etiqueta")
		cm.Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
		cm.Parameters.Add("@Ds_TipoAtualizacaoAutomacao", SqlDbType.VarChar, 1, "Ds_TipoAtualizacaoAutomacao")
		' The size given for Bit and Int parameters has no effect on fixed-length types; only the
		' type matters.
		cm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cm.Parameters.Add("@No_PosicaoRegistro", SqlDbType.Int, 10, "No_PosicaoRegistro")
		' Image parameters allow up to 3,000,000 bytes each.
		cm.Parameters.Add("@Im_Etiqueta", SqlDbType.Image, 3000000, "Im_Etiqueta")
		cm.Parameters.Add("@Im_Veiculo", SqlDbType.Image, 3000000, "Im_Veiculo")
		cm.Parameters.Add("@No_TipoIdentificacao", SqlDbType.Int, 10, "No_TipoIdentificacao")

		Return cm
	End Function

	''' <summary>
	''' Declares the same parameter set as the insert helper for the update statement; the two lists
	''' must stay identical, because _alterar fills them with the same names.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = CartaoRfIdDALSQL._consultarSQLUpdate
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

		cm.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		cm.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
		cm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
		cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cm.Parameters.Add("@Ds_Etiqueta", SqlDbType.VarChar, 16, "Ds_Etiqueta")
		cm.Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
		cm.Parameters.Add("@Ds_TipoAtualizacaoAutomacao", SqlDbType.VarChar, 1, "Ds_TipoAtualizacaoAutomacao")
		cm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cm.Parameters.Add("@No_PosicaoRegistro", SqlDbType.Int, 10, "No_PosicaoRegistro")
		cm.Parameters.Add("@Im_Etiqueta", SqlDbType.Image, 3000000, "Im_Etiqueta")
		cm.Parameters.Add("@Im_Veiculo", SqlDbType.Image, 3000000, "Im_Veiculo")
		cm.Parameters.Add("@No_TipoIdentificacao", SqlDbType.Int, 10, "No_TipoIdentificacao")

		Return cm
	End Function

	''' <summary>
	''' Declares only the two key parameters. The key values passed in are not used here, and
	''' _excluir assigns them afterwards.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As Common.DbCommand
		Dim sql As String = CartaoRfIdDALSQL._consultarSQLDelete
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

		cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cm.Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")

		Return cm
	End Function

	''' <summary>
	''' Builds the record checksum command with one declared Int parameter; no value is assigned to
	''' it here.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = CartaoRfIdDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

		cm.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")

		Return cm
	End Function

	''' <summary>
	''' Returns the fixed table checksum statement with no parameters.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = CartaoRfIdDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

		Return cm
	End Function
#End Region

End Class
