' Reads and writes LoteArquivoCNAB240 rows on SQL Server, each row identified by three integer
' codes. The read methods get their SQL text from LoteArquivoCNAB240DALSQL, passing the same three
' codes, and then bind a parameter only for each code that is nonzero. The write methods each take
' a command from a private builder in the Comandos region, which declares every parameter up
' front, and then fill in the values from the business object or the arguments. All commands run
' on BDados.Conexao. A SqlException is wrapped in an ExecuteSqlException that carries the SQL text
' and the parameters, while any other exception is rethrown.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class LoteArquivoCNAB240DALSqlServer
  Implements ILoteArquivoCNAB240DAL


#Region "Consultar"

      Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdArquivoCNAB240 As Integer = 0, Optional ByVal CdLoteArquivoCNAB240 As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements ILoteArquivoCNAB240DAL._consultar

          Dim strSQL As String

          strSQL = LoteArquivoCNAB240DALSQL._consultarSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)

          Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

	If CdArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
          End If

	If CdLoteArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
          End If

	If CdPessoaUsuaria <> 0 Then
              comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
              comando.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
          End If

          Try
              ' The reader is returned while it is still open on the shared connection, so the
              ' caller owns it and must close it before that connection can run another command.
              Return comando.ExecuteReader
          Catch CatchExcecao As SqlClient.SqlException
              ' The SQL text and the parameter values are merged into the message for diagnosis,
              ' and the SqlException is kept as the inner exception.
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Function


#End Region

#Region "Obter"

      ''' <summary>
      ''' Uses the same zero-means-unbound parameter scheme as _consultar, but with all three codes
      ''' required and the SQL text taken from _obterSQLSelect, so the same reader-ownership rule
      ''' applies.
      ''' </summary>
      Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements ILoteArquivoCNAB240DAL._obter

          Dim strSQL As String

          strSQL = LoteArquivoCNAB240DALSQL._obterSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)

          Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

	If CdArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
          End If

	If CdLoteArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
          End If

	If CdPessoaUsuaria <> 0 Then
              comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
              comando.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
          End If

          Try
              Return comando.ExecuteReader
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Function

#End Region

#Region "Incluir"

      ''' <summary>
      ''' Fills the insert command from the business object. Integer codes equal to 0 are sent as
      ''' NULL rather than 0, so a stored code can never be 0. For example, CdPessoaUsuaria=0 writes
      ''' NULL into Cd_PessoaUsuaria.
      ''' </summary>
      Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LoteArquivoCNAB240BO As LoteArquivoCNAB240BO) Implements ILoteArquivoCNAB240DAL._incluir

          Dim comando As DbCommand

          comando = _consultarComandoIncluir(BDados.Conexao)

          ' Every one of the eight parameters declared by _consultarComandoIncluir must be
          ' assigned here, because a parameter left without a value makes the command fail when it
          ' executes.
          With LoteArquivoCNAB240BO

		If .CdArquivoCNAB240 <> 0 Then
			comando.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
		Else
			comando.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
		End If

		If .CdLoteArquivoCNAB240 <> 0 Then
			comando.Parameters("@Cd_LoteArquivoCNAB240").Value = .CdLoteArquivoCNAB240
		Else
			comando.Parameters("@Cd_LoteArquivoCNAB240").Value = Convert.DBNull
		End If

		If .CdPessoaUsuaria <> 0 Then
			comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
		Else
			comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
		End If

		' IsDBNull is true only when the property holds DBNull.Value, so any other value,
		' including False or 0, is passed through unchanged.
		If Not IsDBNull(.IcSincronizado) Then
			comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
		Else
			comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoBDFezAtualizacao) Then
			comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
		Else
			comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoFormaLancamento) Then
			comando.Parameters("@No_FormaLancamento").Value = .NoFormaLancamento
		Else
			comando.Parameters("@No_FormaLancamento").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoIndicativoFormaDebito) Then
			comando.Parameters("@No_IndicativoFormaDebito").Value = .NoIndicativoFormaDebito
		Else
			comando.Parameters("@No_IndicativoFormaDebito").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoTipoServico) Then
			comando.Parameters("@No_TipoServico").Value = .NoTipoServico
		Else
			comando.Parameters("@No_TipoServico").Value = Convert.DBNull
		End If

          End With

          Try
              ' The count of affected rows is discarded, so an insert that affects nothing is not
              ' reported to the caller.
              comando.ExecuteNonQuery()
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Sub

#End Region

#Region "Aterar"

      ''' <summary>
      ''' Applies exactly the same value mapping as _incluir (0 becomes NULL for the codes, DBNull
      ''' passes through for the other fields), but against the update SQL. Which parameters select
      ''' the row and which are written is decided by the text of _consultarSQLUpdate.
      ''' </summary>
      Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LoteArquivoCNAB240BO As LoteArquivoCNAB240BO) Implements ILoteArquivoCNAB240DAL._alterar

          Dim comando As DbCommand

          comando = _consultarComandoAtualizar(BDados.Conexao)

          With LoteArquivoCNAB240BO

		' These assignments must stay in step with the parameter list in
		' _consultarComandoAtualizar. Looking up a name that was not declared throws before the
		' command ever runs.
		If .CdArquivoCNAB240 <> 0 Then
			comando.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
		Else
			comando.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
		End If

		If .CdLoteArquivoCNAB240 <> 0 Then
			comando.Parameters("@Cd_LoteArquivoCNAB240").Value = .CdLoteArquivoCNAB240
		Else
			comando.Parameters("@Cd_LoteArquivoCNAB240").Value = Convert.DBNull
		End If

		If .CdPessoaUsuaria <> 0 Then
			comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
		Else
			comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
		End If

		If Not IsDBNull(.IcSincronizado) Then
			comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
		Else
			comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoBDFezAtualizacao) Then
			comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
		Else
			comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoFormaLancamento) Then
			comando.Parameters("@No_FormaLancamento").Value = .NoFormaLancamento
		Else
			comando.Parameters("@No_FormaLancamento").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoIndicativoFormaDebito) Then
			comando.Parameters("@No_IndicativoFormaDebito").Value = .NoIndicativoFormaDebito
		Else
			comando.Parameters("@No_IndicativoFormaDebito").Value = Convert.DBNull
		End If

		If Not IsDBNull(.NoTipoServico) Then
			comando.Parameters("@No_TipoServico").Value = .NoTipoServico
		Else
			comando.Parameters("@No_TipoServico").Value = Convert.DBNull
		End If

          End With

          Try
              ' As in _incluir, an update that matches no row completes without raising an error.
              comando.ExecuteNonQuery()
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Sub

#End Region

#Region "Excluir"

      ''' <summary>
      ''' Unlike the other methods, this one binds all three codes unconditionally, with no
      ''' zero-to-NULL mapping and no omission. A code of 0 is therefore sent to the delete SQL as a
      ''' literal 0.
      ''' </summary>
      Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) Implements ILoteArquivoCNAB240DAL._excluir

          Dim comando As DbCommand

          comando = _consultarComandoExcluir(BDados.Conexao, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)

          ' The values are assigned here because _consultarComandoExcluir only declares the
          ' parameters and does not set them.
          comando.Parameters("@Cd_ArquivoCNAB240").Value = CdArquivoCNAB240
          comando.Parameters("@Cd_LoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
          comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

          Try
              comando.ExecuteNonQuery()
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Sub

#End Region

#Region "NomeInstrucao"

      ''' <summary>
      ''' Uses the same conditional binding as _consultar. The result depends on the first column of
      ''' the first row returned by _existeSQLSelect.
      ''' </summary>
      Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ILoteArquivoCNAB240DAL._existe

          Dim strSQL As String
          Dim strRetorno As String

          strSQL = LoteArquivoCNAB240DALSQL._existeSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)

          Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

          If CdArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
          End If

	If CdLoteArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
          End If

	If CdPessoaUsuaria <> 0 Then
              comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
              comando.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
          End If

          Try
              ' ExecuteScalar returns Nothing when there are no rows. Assigned to a String,
              ' Nothing compares equal to String.Empty in Visual Basic, so no match gives False. A
              ' row whose first column is an empty string also gives False.
              strRetorno = comando.ExecuteScalar
              If strRetorno <> String.Empty Then
                  Return True
              Else
                  Return False
              End If
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Function

#End Region

#Region "ConsultarIdentificador"

      ''' <summary>
      ''' Returns the current identity value for the class LoteArquivoCNAB240
      ''' </summary>
      ''' <param name="BDados">Database to be queried</param>
      ''' <returns>Current identity value from the table</returns>
      Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILoteArquivoCNAB240DAL._consultarIdentificador
          Dim strSQL = LoteArquivoCNAB240DALSQL._consultarSQLSelectIdentificador
          Dim comando As SqlClient.SqlCommand =
              New SqlClient.SqlCommand(strSQL, BDados.Conexao)
          Try
              ' CInt turns a Nothing result, which comes from a query returning no rows, into 0.
              Return CInt(comando.ExecuteScalar())
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try
      End Function

#End Region

#Region "ObterNoCheckSum"

      ''' <summary>
      ''' Binds the parameters the same way as _consultar, dropping any code that is zero, before
      ''' reading a single value from _obterNoCheckSumSQLSelect.
      ''' </summary>
      Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ILoteArquivoCNAB240DAL._obterNoCheckSum

          Dim strSQL As String

          strSQL = LoteArquivoCNAB240DALSQL._obterNoCheckSumSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)

          Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

	If CdArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
          End If

	If CdLoteArquivoCNAB240 <> 0 Then
              comando.Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
              comando.Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
          End If

	If CdPessoaUsuaria <> 0 Then
              comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
              comando.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
          End If

          Try
              ' A NULL result, such as an aggregate over no matching rows, is reported as 0.
              ' Otherwise the query runs a second time and that second result is implicitly
              ' converted to Integer and returned.
              If IsDBNull(comando.ExecuteScalar()) Then
                  Return 0
              Else
                  Return comando.ExecuteScalar
              End If
          Catch CatchExcecao As SqlClient.SqlException
              Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, CatchExcecao), CatchExcecao)
          Catch CatchExcecao As Exception
              Throw CatchExcecao
          End Try

      End Function

#End Region

#Region "Comandos"

      Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

          Dim strSQL As String

          strSQL = LoteArquivoCNAB240DALSQL._consultarSQLInsert()

          Dim comando As New SqlClient.SqlCommand(strSQL, conexao)

          comando.Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
          comando.Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
          comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
          comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
          comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
          comando.Parameters.Add("@No_FormaLancamento", SqlDbType.Int, 10, "No_FormaLancamento")
          comando.Parameters.Add("@No_IndicativoFormaDebito", SqlDbType.Int, 10, "No_IndicativoFormaDebito")
          comando.Parameters.Add("@No_TipoServico", SqlDbType.Int, 10, "No_TipoServico")

          Return comando

      End Function

      ''' <summary>
      ''' Declares the same eight parameters as _consultarComandoIncluir, this time for the update
      ''' SQL. Adding a column means changing this list, the assignments in _alterar and the SQL
      ''' text together.
      ''' </summary>
      Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

          Dim strSQL As String

          strSQL = LoteArquivoCNAB240DALSQL._consultarSQLUpdate()

          Dim comando As New SqlClient.SqlCommand(strSQL, conexao)

          comando.Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
          comando.Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
          comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
          comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
          comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
          comando.Parameters.Add("@No_FormaLancamento", SqlDbType.Int, 10, "No_FormaLancamento")
          comando.Parameters.Add("@No_IndicativoFormaDebito", SqlDbType.Int, 10, "No_IndicativoFormaDebito")
          comando.Parameters.Add("@No_TipoServico", SqlDbType.Int, 10, "No_TipoServico")

          Return comando

      End Function

      ''' <summary>
      ''' Declares only the three code parameters used by the delete SQL. Their values are set
      ''' afterwards by _excluir, not from the arguments passed in here.
      ''' </summary>
      Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

          Dim strSQL As String

          strSQL = LoteArquivoCNAB240DALSQL._consultarSQLDelete()

          Dim comando As New SqlClient.SqlCommand(strSQL, conexao)

          comando.Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
          comando.Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
          comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

          Return comando

      End Function

#End Region

  End Class
