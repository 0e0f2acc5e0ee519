' Gives SQL Server access to the rows behind BicosComQuebraContinuidadeEncerrantesBO and holds no
' state of its own. Each public method takes its SQL text from
' BicosComQuebraContinuidadeEncerrantesDALSQL, builds a SqlCommand on BDados.Conexao and runs it
' as a reader, a scalar or a non-query. Insert and update get their commands from private
' factories that declare six typed parameters, which the caller's BO then fills. A SqlException is
' wrapped in ExecuteSqlException with a message built from the failing command, and other
' exceptions are thrown again.
Imports BriviLio.Valor.Comum
''' <summary>
''' Implements IBicosComQuebraContinuidadeEncerrantesDAL against SqlClient, so BDados.Conexao must
''' be a SqlConnection that is already open when any method runs.
''' </summary>
Public Class BicosComQuebraContinuidadeEncerrantesDALSqlServer
  Implements IBicosComQuebraContinuidadeEncerrantesDAL

  ''' <summary>
  ''' Runs the general select and hands back the live reader. The caller must close it, because the
  ''' connection cannot run another command while the reader stays open.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados) As Common.DbDataReader Implements IBicosComQuebraContinuidadeEncerrantesDAL._consultar

    Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._consultarSQLSelect()

    Dim Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

    Try
      Return Comando.ExecuteReader()

    Catch ex As SqlClient.SqlException
      ' Wraps the SqlException so that the message carries details taken from the command, and
      ' keeps the original as the inner exception.
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Works the same way as _consultar but uses the _obterSQLSelect text. The caller again owns and
  ''' must close the reader it gets back.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados) As Common.DbDataReader Implements IBicosComQuebraContinuidadeEncerrantesDAL._obter

    Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._obterSQLSelect()

    Dim Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

    Try
      Return Comando.ExecuteReader()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Inserts one row from the BO. It builds the parameterised INSERT, copies the six BO properties
  ''' into the parameters of the same names, and then executes.
  ''' </summary>
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO) Implements IBicosComQuebraContinuidadeEncerrantesDAL._incluir

    ' This factory declares every parameter that the lookups below index by name. If a name is
    ' missing there, the indexer throws before any SQL is sent.
    Dim Comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

    With BicosComQuebraContinuidadeEncerrantesBO
      ' Each property goes through the same check: a DBNull value is sent as Convert.DBNull and
      ' any other value is sent as it is, so the column is set to NULL instead of the command
      ' failing on an unset parameter.
      If Not IsDBNull(.CdBico) Then
        Comando.Parameters("@Cd_Bico").Value = .CdBico
      Else
        Comando.Parameters("@Cd_Bico").Value = Convert.DBNull
      End If

      If Not IsDBNull(.CdPessoaUsuaria) Then
        Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoEncerranteFinal) Then
        Comando.Parameters("@No_EncerranteFinal").Value = .NoEncerranteFinal
      Else
        Comando.Parameters("@No_EncerranteFinal").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoEncerranteInicial) Then
        Comando.Parameters("@No_EncerranteInicial").Value = .NoEncerranteInicial
      Else
        Comando.Parameters("@No_EncerranteInicial").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoSequenciaDeEncerrante) Then
        Comando.Parameters("@No_SequenciaDeEncerrante").Value = .NoSequenciaDeEncerrante
      Else
        Comando.Parameters("@No_SequenciaDeEncerrante").Value = Convert.DBNull
      End If

      If Not IsDBNull(.QtVenda) Then
        Comando.Parameters("@Qt_Venda").Value = .QtVenda
      Else
        Comando.Parameters("@Qt_Venda").Value = Convert.DBNull
      End If


    End With

    Try
      ' The row count that ExecuteNonQuery returns is ignored, so an insert that affects no rows
      ' still completes without error.
      Comando.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Updates a row from the BO in the same way as _incluir, using the same six parameters. Which
  ''' row is changed depends on the WHERE clause in _consultarSQLUpdate.
  ''' </summary>
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO) Implements IBicosComQuebraContinuidadeEncerrantesDAL._alterar

    ' The update command's parameter set is the same as the insert's, so the mapping block below
    ' matches _incluir line for line.
    Dim Comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

    With BicosComQuebraContinuidadeEncerrantesBO
      If Not IsDBNull(.CdBico) Then
        Comando.Parameters("@Cd_Bico").Value = .CdBico
      Else
        Comando.Parameters("@Cd_Bico").Value = Convert.DBNull
      End If

      If Not IsDBNull(.CdPessoaUsuaria) Then
        Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoEncerranteFinal) Then
        Comando.Parameters("@No_EncerranteFinal").Value = .NoEncerranteFinal
      Else
        Comando.Parameters("@No_EncerranteFinal").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoEncerranteInicial) Then
        Comando.Parameters("@No_EncerranteInicial").Value = .NoEncerranteInicial
      Else
        Comando.Parameters("@No_EncerranteInicial").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoSequenciaDeEncerrante) Then
        Comando.Parameters("@No_SequenciaDeEncerrante").Value = .NoSequenciaDeEncerrante
      Else
        Comando.Parameters("@No_SequenciaDeEncerrante").Value = Convert.DBNull
      End If

      If Not IsDBNull(.QtVenda) Then
        Comando.Parameters("@Qt_Venda").Value = .QtVenda
      Else
        Comando.Parameters("@Qt_Venda").Value = Convert.DBNull
      End If


    End With

    Try
      Comando.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Runs the delete statement with no parameters, so the rows removed depend only on the SQL text
  ''' that _consultarSQLDelete returns.
  ''' </summary>
  Sub _excluir(ByRef BDados As BancoDeDados) Implements IBicosComQuebraContinuidadeEncerrantesDAL._excluir

    Dim Comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao)

    Try
      Comando.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Returns True when the existence query's scalar converts to non-empty text.
  ''' </summary>
  Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IBicosComQuebraContinuidadeEncerrantesDAL._existe

    Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._existeSQLSelect()

    Dim Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

    Try
      ' The scalar is converted to String by late binding. For example, 1 becomes "1", and no rows
      ' gives Nothing.
      Dim TmpObj As String = Comando.ExecuteScalar()
      ' In VB, Nothing compares equal to String.Empty, so a query that returns no rows gives False
      ' here.
      If TmpObj <> String.Empty Then
        Return True
      Else
        Return False
      End If

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Returns the identifier scalar converted to Integer by late binding. If the query returns no
  ''' rows, the result is Nothing, which becomes 0.
  ''' </summary>
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBicosComQuebraContinuidadeEncerrantesDAL._consultarIdentificador

    Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._consultarSQLSelectIdentificador()

    Dim Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

    Try
      Return Comando.ExecuteScalar()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Reads the checksum scalar. When that scalar is DBNull, the method returns 0 instead of failing
  ''' on the Integer conversion.
  ''' </summary>
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IBicosComQuebraContinuidadeEncerrantesDAL._obterNoCheckSum

    Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._obterNoCheckSumSQLSelect()

    Dim Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

    Try
      ' The query is sent once for this DBNull test and once more in the Else branch to produce
      ' the returned value.
      If IsDBNull(Comando.ExecuteScalar()) Then
        Return 0
      Else
        Return Comando.ExecuteScalar()
      End If

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function


#Region "UserMethods"

	''' <summary>
	''' Returns the reader produced by _selectObterBicosComQuebraContinuidadeEncerrantesSQL. The
	''' caller closes it, as with _consultar.
	''' </summary>
	Public Function _obterBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IBicosComQuebraContinuidadeEncerrantesDAL._obterBicosComQuebraContinuidadeEncerrantes
		Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._selectObterBicosComQuebraContinuidadeEncerrantesSQL()

		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			Return Comando.ExecuteReader()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the existence query's scalar converted to Integer, so a count or flag comes back as
	''' a number rather than a Boolean. No rows gives 0.
	''' </summary>
	Public Function _existeBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados) As Integer Implements IBicosComQuebraContinuidadeEncerrantesDAL._existeBicosComQuebraContinuidadeEncerrantes
		Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._existeBicosComQuebraContinuidadeEncerrantesSQL()

		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			Return Comando.ExecuteScalar()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
  ''' <summary>
  ''' Builds the INSERT command with six typed parameters whose values start unset. _incluir fills
  ''' every one of them before executing.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim lSQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._consultarSQLInsert()

    Dim lComando As SqlClient.SqlCommand
    lComando = New SqlClient.SqlCommand(lSQL, conexao)

    With lComando
      ' The fourth argument names the source column, which is used only when a DataAdapter maps
      ' DataRow values. The sizes are 10 for Int and 15 for Decimal.
      .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@No_EncerranteFinal", SqlDbType.Decimal, 15, "No_EncerranteFinal")
      .Parameters.Add("@No_EncerranteInicial", SqlDbType.Decimal, 15, "No_EncerranteInicial")
      .Parameters.Add("@No_SequenciaDeEncerrante", SqlDbType.Int, 10, "No_SequenciaDeEncerrante")
      .Parameters.Add("@Qt_Venda", SqlDbType.Decimal, 15, "Qt_Venda")

    End With

    Return lComando
  End Function

  ''' <summary>
  ''' Declares the same six parameters as _consultarComandoIncluir. If a parameter is added here, it
  ''' must also be filled in _alterar, or the command is sent with an unset value.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim lSQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._consultarSQLUpdate()

    Dim lComando As SqlClient.SqlCommand
    lComando = New SqlClient.SqlCommand(lSQL, conexao)

    With lComando
      .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@No_EncerranteFinal", SqlDbType.Decimal, 15, "No_EncerranteFinal")
      .Parameters.Add("@No_EncerranteInicial", SqlDbType.Decimal, 15, "No_EncerranteInicial")
      .Parameters.Add("@No_SequenciaDeEncerrante", SqlDbType.Int, 10, "No_SequenciaDeEncerrante")
      .Parameters.Add("@Qt_Venda", SqlDbType.Decimal, 15, "Qt_Venda")


    End With

    Return lComando
  End Function

  ''' <summary>
  ''' Returns the DELETE command without any parameters.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim lSQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._consultarSQLDelete()

    Dim lComando As SqlClient.SqlCommand
    lComando = New SqlClient.SqlCommand(lSQL, conexao)

    Return lComando
  End Function

  ''' <summary>
  ''' Wraps the SQL for updating a record's checksum in a command without parameters, on the
  ''' connection it is given.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim lSQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

    Dim lComando As SqlClient.SqlCommand
    lComando = New SqlClient.SqlCommand(lSQL, conexao)

    Return lComando
  End Function

  ''' <summary>
  ''' Wraps the SQL for updating the table-level checksum in a command without parameters.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim lSQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

    Dim lComando As SqlClient.SqlCommand
    lComando = New SqlClient.SqlCommand(lSQL, conexao)

    Return lComando
  End Function

	''' <summary>
	''' Runs the record-checksum update built by _obterComandoCheckSumDeRegistroPAF. The SQL is sent
	''' with no parameters, so the rows it touches depend only on its text.
	''' </summary>
	Public Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO) Implements IBicosComQuebraContinuidadeEncerrantesDAL._atualizarCheckSumDeRegistroPAF

		Dim Comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		Try
			Comando.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Runs the table-level checksum update through the same wrapping of SqlException.
	''' </summary>
	Public Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBicosComQuebraContinuidadeEncerrantesDAL._atualizarCheckSumDeTabelaPAF
		Dim Comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			Comando.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Public Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBicosComQuebraContinuidadeEncerrantesDAL._validarCheckSumDeTabelaPAF
		Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)
		Dim retorno As Boolean = False

		Try
			Return retorno

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Public Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO) As Boolean Implements IBicosComQuebraContinuidadeEncerrantesDAL._validarCheckSumDeRegistroPAF
		Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)
		Dim retorno As Boolean

		Try
			Return retorno

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns a reader over the results of _bicoComQuebraContinuidadeEncerrantesSQL, optionally
	''' filtered by the given CdPessoaUsuaria. The caller closes the reader.
	''' </summary>
	Public Function _bicoComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IBicosComQuebraContinuidadeEncerrantesDAL._bicoComQuebraContinuidadeEncerrantes

		Dim SQL As String = BicosComQuebraContinuidadeEncerrantesDALSQL._bicoComQuebraContinuidadeEncerrantesSQL()

		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)
		' For an Integer, Nothing means 0, so the parameter is added only for a non-zero code. For
		' example, 5 sends @CdPessoaUsuaria = 5, while 0 sends the SQL without that parameter.
		If CdPessoaUsuaria <> Nothing Then
			With Comando
				.Parameters.AddWithValue("@CdPessoaUsuaria", SqlDbType.Int)
				' This line sets the value after AddWithValue, so the parameter ends up holding
				' CdPessoaUsuaria.
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			Return Comando.ExecuteReader()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#End Region

End Class
