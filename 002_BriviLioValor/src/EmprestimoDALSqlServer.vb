' Maps loan records to SQL Server commands: it fetches loans with optional filters, inserts,
' updates and deletes them, and checks whether a loan exists, reads the next identifier and
' maintains row and table checksums. Each public member takes the open connection held in
' BancoDeDados, gets its SQL text from EmprestimoDALSQL, and binds values to named parameters that
' must match the placeholders in that text. Write commands come from private builders that declare
' every parameter up front, and the public method then fills their values from an EmprestimoBO.
' Every execution wraps a SqlException in ExecuteSqlException, whose message merges the command's
' parameters with the SQL error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server version of IEmprestimoDAL. Its members are Private and are reached only through the
''' interface. Each member casts BDados.Conexao to SqlConnection, so any other connection type
''' throws InvalidCastException.
''' </summary>
Public Class EmprestimoDALSqlServer
  Implements IEmprestimoDAL


#Region "Implementação da Interface"

#Region "Métodos Públicos"

#Region "Consultar"
  ''' <summary>
  ''' Each optional argument acts as a filter only when it is not zero, not an empty string or not
  ''' the default date. The same arguments go to _consultarSQLSelect, which is expected to emit a
  ''' placeholder only for the filters that are set, so the parameters added below must follow the
  ''' same rules. The caller owns the open DbDataReader it returns and must close it before running
  ''' another command on the same connection.
  ''' </summary>
  Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaAReceber As Int32 = 0, Optional ByVal CdEmprestimo As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtEmprestimoInicial As DateTime = Nothing, Optional ByVal DtEmprestimoFinal As DateTime = Nothing, Optional ByVal DtVencimentoInicial As DateTime = Nothing, Optional ByVal DtVencimentoFinal As DateTime = Nothing, Optional ByVal NoContasAPagar As Int32 = 0, Optional ByVal NoDestinoRecurso As Int32 = 0, Optional ByVal NoLancamentoCaixaGeral As Int32 = 0, Optional ByVal NoLanCcBancaria As Int32 = 0, Optional ByVal NoOperacao As Int32 = 0, Optional ByVal NoOrigemRecurso As Int32 = 0, Optional ByVal NmPessoa As String = "") As DbDataReader Implements IEmprestimoDAL._consultar

    ' The SQL text is built before any parameter is bound. It must name the same placeholders
    ' (@CdContaAReceber and so on) that the checks below add, or the server reports an undeclared
    ' variable.
    Dim strSQL As String = EmprestimoDALSQL._consultarSQLSelect(CdContaAReceber, CdEmprestimo, CdPessoaUsuaria, DtEmprestimoInicial, DtEmprestimoFinal, DtVencimentoInicial, DtVencimentoFinal, NoContasAPagar, NoDestinoRecurso, NoLancamentoCaixaGeral, NoLanCcBancaria, NoOperacao, NoOrigemRecurso, NmPessoa)
    ' The connection must already be open, because ExecuteReader is called on it directly.
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

    ' Zero means "no filter", so a real key of 0 cannot be searched for. For example,
    ' CdContaAReceber = 0 adds no @CdContaAReceber parameter.
    If CdContaAReceber <> 0 Then
      With cmd
        .Parameters.Add("@CdContaAReceber", Data.SqlDbType.Int)
        .Parameters("@CdContaAReceber").Value = CdContaAReceber
      End With
    End If


    If CdEmprestimo <> 0 Then
      With cmd
        .Parameters.Add("@CdEmprestimo", Data.SqlDbType.Int)
        .Parameters("@CdEmprestimo").Value = CdEmprestimo
      End With
    End If


    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If


    ' A date range is bound only when both ends are set. Comparing a DateTime with Nothing tests
    ' it against DateTime.MinValue. If only DtEmprestimoInicial is given, neither parameter is
    ' added, so the SQL builder must also leave the range out.
    If DtEmprestimoInicial <> Nothing And DtEmprestimoFinal <> Nothing Then
      With cmd
        .Parameters.Add("@DtEmprestimoInicial", Data.SqlDbType.DateTime)
        .Parameters.Add("@DtEmprestimoFinal", Data.SqlDbType.DateTime)
        .Parameters("@DtEmprestimoInicial").Value = DtEmprestimoInicial
        .Parameters("@DtEmprestimoFinal").Value = DtEmprestimoFinal
      End With
    End If


    ' Uses the same both-ends rule as the loan-date range: one missing bound drops the due-date
    ' filter entirely.
    If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
      With cmd
        .Parameters.Add("@DtVencimentoInicial", Data.SqlDbType.DateTime)
        .Parameters.Add("@DtVencimentoFinal", Data.SqlDbType.DateTime)
        .Parameters("@DtVencimentoInicial").Value = DtVencimentoInicial
        .Parameters("@DtVencimentoFinal").Value = DtVencimentoFinal
      End With
    End If


    If NoContasAPagar <> 0 Then
      With cmd
        .Parameters.Add("@NoContasAPagar", Data.SqlDbType.Int)
        .Parameters("@NoContasAPagar").Value = NoContasAPagar
      End With
    End If


    If NoDestinoRecurso <> 0 Then
      With cmd
        .Parameters.Add("@NoDestinoRecurso", Data.SqlDbType.Int)
        .Parameters("@NoDestinoRecurso").Value = NoDestinoRecurso
      End With
    End If


    If NoLancamentoCaixaGeral <> 0 Then
      With cmd
        .Parameters.Add("@NoLancamentoCaixaGeral", Data.SqlDbType.Int)
        .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
      End With
    End If


    If NoLanCcBancaria <> 0 Then
      With cmd
        .Parameters.Add("@NoLanCcBancaria", Data.SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If


    If NoOperacao <> 0 Then
      With cmd
        .Parameters.Add("@NoOperacao", Data.SqlDbType.Int)
        .Parameters("@NoOperacao").Value = NoOperacao
      End With
    End If


    If NoOrigemRecurso <> 0 Then
      With cmd
        .Parameters.Add("@NoOrigemRecurso", Data.SqlDbType.Int)
        .Parameters("@NoOrigemRecurso").Value = NoOrigemRecurso
      End With
    End If


    ' VarChar is added without a size, so SqlClient infers the size from the value. A value of
    ' Nothing compares equal to String.Empty in VB, so it also skips this filter.
    If NmPessoa <> String.Empty Then
      With cmd
        .Parameters.Add("@NmPessoa", Data.SqlDbType.VarChar)
        .Parameters("@NmPessoa").Value = NmPessoa
      End With
    End If


    ' Non-SQL errors are rethrown unchanged. Only SqlException is converted into
    ' ExecuteSqlException.
    Try
      Return cmd.ExecuteReader
    Catch ex1 As SqlClient.SqlException
      ' MergeSqlEParametro receives the command so the error text can carry the parameter values
      ' that were in effect when the failure happened.
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "Obter"
  ''' <summary>
  ''' Returns a reader for a single loan. It uses the same zero-means-absent binding as _consultar,
  ''' so _obterSQLSelect must drop the key condition for any key that is zero. The caller must close
  ''' the reader.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader Implements IEmprestimoDAL._obter

    Dim strSQL As String = EmprestimoDALSQL._obterSQLSelect(CdEmprestimo, CdPessoaUsuaria)
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

    If CdEmprestimo <> 0 Then
      With cmd
        .Parameters.Add("@CdEmprestimo", Data.SqlDbType.Int)
        .Parameters("@CdEmprestimo").Value = CdEmprestimo
      End With
    End If


    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If


    Try
      Return cmd.ExecuteReader
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "Incluir"
  ''' <summary>
  ''' Inserts one loan. Each field is copied from the business object into the parameters that
  ''' _consultarComandoIncluir pre-declares. All seventeen parameters get a value, either the field
  ''' or DBNull, so none is left unset when the INSERT runs.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO) Implements IEmprestimoDAL._incluir

    ' The builder declares the names and types but no values. Each line below must therefore use a
    ' name exactly as declared there (with underscores, for example @Cd_Agencia), or the indexer
    ' throws.
    Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
    With EmprestimoBO
      ' For numeric keys, zero is stored as SQL NULL. For example, CdAgencia = 0 writes NULL and
      ' CdAgencia = 12 writes 12.
      If .CdAgencia <> 0 Then
        cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
      Else
        cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
      End If
      If .CdBanco <> 0 Then
        cmd.Parameters("@Cd_Banco").Value = .CdBanco
      Else
        cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
      End If
      If .CdConta <> 0 Then
        cmd.Parameters("@Cd_Conta").Value = .CdConta
      Else
        cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
      End If
      If .CdContaAReceber <> 0 Then
        cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
      Else
        cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
      End If
      If .CdEmprestimo <> 0 Then
        cmd.Parameters("@Cd_Emprestimo").Value = .CdEmprestimo
      Else
        cmd.Parameters("@Cd_Emprestimo").Value = Convert.DBNull
      End If
      If .CdPessoa <> 0 Then
        cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
      Else
        cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      ' A date equal to Nothing (DateTime.MinValue) is written as NULL rather than as that minimum
      ' date.
      If .DtEmprestimo <> Nothing Then
        cmd.Parameters("@Dt_Emprestimo").Value = .DtEmprestimo
      Else
        cmd.Parameters("@Dt_Emprestimo").Value = Convert.DBNull
      End If
      If .DtVencimento <> Nothing Then
        cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento
      Else
        cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
      End If
      ' This field, NoDestinoRecurso, NoOperacao, NoOrigemRecurso and VlEmprestimo are tested with
      ' IsDBNull rather than against zero. A value of 0 or False is therefore written as given,
      ' and NULL is sent only when the property holds DBNull itself.
      If Not IsDBNull(.IcSincronizado) Then
        cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NoContasAPagar <> 0 Then
        cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
      Else
        cmd.Parameters("@No_ContasAPagar").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoDestinoRecurso) Then
        cmd.Parameters("@No_DestinoRecurso").Value = .NoDestinoRecurso
      Else
        cmd.Parameters("@No_DestinoRecurso").Value = Convert.DBNull
      End If
      If .NoLancamentoCaixaGeral <> 0 Then
        cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
      Else
        cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> 0 Then
        cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoOperacao) Then
        cmd.Parameters("@No_Operacao").Value = .NoOperacao
      Else
        cmd.Parameters("@No_Operacao").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoOrigemRecurso) Then
        cmd.Parameters("@No_OrigemRecurso").Value = .NoOrigemRecurso
      Else
        cmd.Parameters("@No_OrigemRecurso").Value = Convert.DBNull
      End If
      If Not IsDBNull(.VlEmprestimo) Then
        cmd.Parameters("@Vl_Emprestimo").Value = .VlEmprestimo
      Else
        cmd.Parameters("@Vl_Emprestimo").Value = Convert.DBNull
      End If
    End With

    ' ExecuteNonQuery's affected-row count is discarded, so an insert that affects no rows is not
    ' reported to the caller.
    Try
      cmd.ExecuteNonQuery()
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

#End Region

#Region "Alterar"
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO) Implements IEmprestimoDAL._alterar

    ' This parameter list matches the insert builder's, so a new column has to be added to both
    ' builders and to both mapping blocks.
    Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
    With EmprestimoBO
      If .CdAgencia <> 0 Then
        cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
      Else
        cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
      End If
      If .CdBanco <> 0 Then
        cmd.Parameters("@Cd_Banco").Value = .CdBanco
      Else
        cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
      End If
      If .CdConta <> 0 Then
        cmd.Parameters("@Cd_Conta").Value = .CdConta
      Else
        cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
      End If
      If .CdContaAReceber <> 0 Then
        cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
      Else
        cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
      End If
      If .CdEmprestimo <> 0 Then
        cmd.Parameters("@Cd_Emprestimo").Value = .CdEmprestimo
      Else
        cmd.Parameters("@Cd_Emprestimo").Value = Convert.DBNull
      End If
      If .CdPessoa <> 0 Then
        cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
      Else
        cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .DtEmprestimo <> Nothing Then
        cmd.Parameters("@Dt_Emprestimo").Value = .DtEmprestimo
      Else
        cmd.Parameters("@Dt_Emprestimo").Value = Convert.DBNull
      End If
      If .DtVencimento <> Nothing Then
        cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento
      Else
        cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
      End If
      If Not IsDBNull(.IcSincronizado) Then
        cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NoContasAPagar <> 0 Then
        cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
      Else
        cmd.Parameters("@No_ContasAPagar").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoDestinoRecurso) Then
        cmd.Parameters("@No_DestinoRecurso").Value = .NoDestinoRecurso
      Else
        cmd.Parameters("@No_DestinoRecurso").Value = Convert.DBNull
      End If
      If .NoLancamentoCaixaGeral <> 0 Then
        cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
      Else
        cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> 0 Then
        cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoOperacao) Then
        cmd.Parameters("@No_Operacao").Value = .NoOperacao
      Else
        cmd.Parameters("@No_Operacao").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoOrigemRecurso) Then
        cmd.Parameters("@No_OrigemRecurso").Value = .NoOrigemRecurso
      Else
        cmd.Parameters("@No_OrigemRecurso").Value = Convert.DBNull
      End If
      If Not IsDBNull(.VlEmprestimo) Then
        cmd.Parameters("@Vl_Emprestimo").Value = .VlEmprestimo
      Else
        cmd.Parameters("@Vl_Emprestimo").Value = Convert.DBNull
      End If
    End With

    Try
      cmd.ExecuteNonQuery()
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

#End Region

#Region "Excluir"
  ''' <summary>
  ''' Deletes the loan identified by the two keys. Unlike the insert and update paths, these keys
  ''' are sent as given, so 0 is passed as 0 and not turned into NULL.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Int32, ByRef CdPessoaUsuaria As Int32) Implements IEmprestimoDAL._excluir

    ' The builder only declares the two parameters. Their values are set on the next lines.
    Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdEmprestimo, CdPessoaUsuaria)
    cmd.Parameters("@Cd_Emprestimo").Value = CdEmprestimo
    cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria


    Try
      cmd.ExecuteNonQuery()
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

#End Region

#Region "Existe"
  ''' <summary>
  ''' Returns True when the existence query yields a non-empty string. No row gives Nothing, which
  ''' VB compares as equal to String.Empty, so it returns False.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IEmprestimoDAL._existe

    ' As in _obter, a zero key adds no parameter, so _existeSQLSelect has to leave out any
    ' condition whose placeholder is not bound.
    Dim strSQL As String = EmprestimoDALSQL._existeSQLSelect(CdEmprestimo, CdPessoaUsuaria)
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
    Dim strRetorno As String

    If CdEmprestimo <> 0 Then
      With cmd
        .Parameters.Add("@CdEmprestimo", Data.SqlDbType.Int)
        .Parameters("@CdEmprestimo").Value = CdEmprestimo
      End With
    End If


    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    Try
      ' ExecuteScalar reads only the first column of the first row. The value is converted to
      ' String, so a numeric result such as 1 becomes "1" and counts as found.
      strRetorno = CType(cmd.ExecuteScalar, String)
      If strRetorno <> String.Empty Then
        Return True
      Else : Return False
      End If
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "ConsultarIdentificador"
  ''' <summary>
  ''' Reads a single integer from _consultarSQLSelectIdentificador, with no parameters. How that
  ''' value becomes a new CdEmprestimo is decided by the SQL text and the caller.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IEmprestimoDAL._consultarIdentificador

    Dim strSQL As String = EmprestimoDALSQL._consultarSQLSelectIdentificador()
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

    Try
      ' CType converts the boxed scalar to Int32. A Nothing result, when there are no rows,
      ' converts to 0.
      Return CType(cmd.ExecuteScalar, Int32)
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "ObterNoCheckSum"
  ''' <summary>
  ''' Returns the stored checksum for one loan, or 0 when the column is NULL. A missing row also
  ''' ends as 0, because CType turns Nothing into 0.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IEmprestimoDAL._obterNoCheckSum

    Dim strSQL As String = EmprestimoDALSQL._obterNoCheckSumSQLSelect(CdEmprestimo, CdPessoaUsuaria)
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

    If CdEmprestimo <> 0 Then
      With cmd
        .Parameters.Add("@CdEmprestimo", Data.SqlDbType.Int)
        .Parameters("@CdEmprestimo").Value = CdEmprestimo
      End With
    End If


    If CdPessoaUsuaria <> 0 Then
      With cmd
        .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If


    Try
      ' The scalar query runs here to test for DBNull and runs again on the next branch to get the
      ' value. Each run is a separate round trip to the server.
      If IsDBNull(cmd.ExecuteScalar) Then
        Return 0
      Else
        Return CType(cmd.ExecuteScalar, Int32)
      End If
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "AtualizarCheckSumDeRegistroPAF"
  ''' <summary>
  ''' Asks the server to recompute and store the checksum of one loan row. Only the two keys are
  ''' bound, and zero keys are sent as NULL, so that row would match nothing under ordinary
  ''' equality.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO) Implements IEmprestimoDAL._atualizarCheckSumDeRegistroPAF

    ' The builder declares @Cd_Emprestimo and @Cd_PessoaUsuaria without values, and they are
    ' filled in below.
    Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
    With EmprestimoBO
      If .CdEmprestimo <> 0 Then
        cmd.Parameters("@Cd_Emprestimo").Value = .CdEmprestimo
      Else
        cmd.Parameters("@Cd_Emprestimo").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
    End With

    Try
      cmd.ExecuteNonQuery()
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

#End Region

#Region "AtualizarCheckSumDeTabelaPAF"
  ''' <summary>
  ''' Recomputes the table-level checksum. No parameters are bound, and the SQL text alone decides
  ''' what gets written.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEmprestimoDAL._atualizarCheckSumDeTabelaPAF

    Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

    Try
      cmd.ExecuteNonQuery()
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

#End Region

#Region "ValidarCheckSumDeTabelaPAF"
  ''' <summary>
  ''' Returns True only when the validation query's scalar result compares equal to zero. New Int32
  ''' is 0, and the comparison is late-bound on the returned Object. Any other value gives False.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEmprestimoDAL._validarCheckSumDeTabelaPAF

    Dim strSQL As String = EmprestimoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
    Dim booRetorno As Boolean = False

    Try
      ' ExecuteScalar returns Object, so the equality with the Int32 0 is resolved at run time. A
      ' numeric 0 of another integer type also matches.
      If cmd.ExecuteScalar = New Int32 Then
        booRetorno = True
      End If

      Return booRetorno
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "ValidarCheckSumDeRegistroPAF"
  ''' <summary>
  ''' Checks one loan row's stored checksum against the SQL in
  ''' _selectValidarCheckSumDeRegistroPAFSQL. As with the table check, a scalar of 0 means valid.
  ''' The keys come from the business object, and zero keys are sent as NULL.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO) As Boolean Implements IEmprestimoDAL._validarCheckSumDeRegistroPAF

    Dim strSQL As String = EmprestimoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
    Dim bolRetorno As Boolean

    ' Here the parameters are declared inline instead of through a builder. Their names use
    ' underscores, unlike the @CdEmprestimo style used by the query methods, and must match this
    ' SQL text.
    cmd.Parameters.Add("@Cd_Emprestimo", Data.SqlDbType.Int, 10, "Cd_Emprestimo")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

    With EmprestimoBO
      If .CdEmprestimo <> 0 Then
        cmd.Parameters("@Cd_Emprestimo").Value = .CdEmprestimo
      Else
        cmd.Parameters("@Cd_Emprestimo").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
    End With

    Try
      ' bolRetorno starts as False by default, so any non-zero result returns False.
      If cmd.ExecuteScalar = New Int32 Then
        bolRetorno = True
      End If

      Return bolRetorno
    Catch ex1 As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#End Region

#Region "Métodos Privados"

#Region "Consultar"
  ''' <summary>
  ''' Prepares the INSERT command with all seventeen named parameters typed but left without values,
  ''' for _incluir to fill. Each call creates a new SqlCommand bound to the given connection.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

    Dim strSQL As String = EmprestimoDALSQL._consultarSQLInsert
    Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
    ' The size argument and source-column name are supplied for every parameter. The source column
    ' is only used when the command is attached to a data adapter, and the size limits
    ' variable-length values.
    cmd.Parameters.Add("@Cd_Agencia", Data.SqlDbType.Int, 10, "Cd_Agencia")
    cmd.Parameters.Add("@Cd_Banco", Data.SqlDbType.Int, 10, "Cd_Banco")
    cmd.Parameters.Add("@Cd_Conta", Data.SqlDbType.Int, 10, "Cd_Conta")
    cmd.Parameters.Add("@Cd_ContaAReceber", Data.SqlDbType.Int, 10, "Cd_ContaAReceber")
    cmd.Parameters.Add("@Cd_Emprestimo", Data.SqlDbType.Int, 10, "Cd_Emprestimo")
    cmd.Parameters.Add("@Cd_Pessoa", Data.SqlDbType.Int, 10, "Cd_Pessoa")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    cmd.Parameters.Add("@Dt_Emprestimo", Data.SqlDbType.DateTime, 10, "Dt_Emprestimo")
    cmd.Parameters.Add("@Dt_Vencimento", Data.SqlDbType.DateTime, 10, "Dt_Vencimento")
    ' Ic_Sincronizado is bound as SQL bit, so the value assigned later must convert to a Boolean
    ' or to 0 or 1.
    cmd.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
    cmd.Parameters.Add("@No_ContasAPagar", Data.SqlDbType.Int, 10, "No_ContasAPagar")
    cmd.Parameters.Add("@No_DestinoRecurso", Data.SqlDbType.Int, 10, "No_DestinoRecurso")
    cmd.Parameters.Add("@No_LancamentoCaixaGeral", Data.SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
    cmd.Parameters.Add("@No_LanCcBancaria", Data.SqlDbType.Int, 10, "No_LanCcBancaria")
    cmd.Parameters.Add("@No_Operacao", Data.SqlDbType.Int, 10, "No_Operacao")
    cmd.Parameters.Add("@No_OrigemRecurso", Data.SqlDbType.Int, 10, "No_OrigemRecurso")
    ' Vl_Emprestimo is declared as Decimal with no precision or scale set here, so those come from
    ' the value assigned.
    cmd.Parameters.Add("@Vl_Emprestimo", Data.SqlDbType.Decimal, 15, "Vl_Emprestimo")

    Return cmd

  End Function

#End Region

#Region "Alterar"
  ''' <summary>
  ''' Builds the UPDATE command with the same seventeen parameters as the insert builder. The names
  ''' and types must stay in step with _consultarSQLUpdate and with the mapping in _alterar.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

    Dim strSQL As String = EmprestimoDALSQL._consultarSQLUpdate
    Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
    cmd.Parameters.Add("@Cd_Agencia", Data.SqlDbType.Int, 10, "Cd_Agencia")
    cmd.Parameters.Add("@Cd_Banco", Data.SqlDbType.Int, 10, "Cd_Banco")
    cmd.Parameters.Add("@Cd_Conta", Data.SqlDbType.Int, 10, "Cd_Conta")
    cmd.Parameters.Add("@Cd_ContaAReceber", Data.SqlDbType.Int, 10, "Cd_ContaAReceber")
    cmd.Parameters.Add("@Cd_Emprestimo", Data.SqlDbType.Int, 10, "Cd_Emprestimo")
    cmd.Parameters.Add("@Cd_Pessoa", Data.SqlDbType.Int, 10, "Cd_Pessoa")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    cmd.Parameters.Add("@Dt_Emprestimo", Data.SqlDbType.DateTime, 10, "Dt_Emprestimo")
    cmd.Parameters.Add("@Dt_Vencimento", Data.SqlDbType.DateTime, 10, "Dt_Vencimento")
    cmd.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
    cmd.Parameters.Add("@No_ContasAPagar", Data.SqlDbType.Int, 10, "No_ContasAPagar")
    cmd.Parameters.Add("@No_DestinoRecurso", Data.SqlDbType.Int, 10, "No_DestinoRecurso")
    cmd.Parameters.Add("@No_LancamentoCaixaGeral", Data.SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
    cmd.Parameters.Add("@No_LanCcBancaria", Data.SqlDbType.Int, 10, "No_LanCcBancaria")
    cmd.Parameters.Add("@No_Operacao", Data.SqlDbType.Int, 10, "No_Operacao")
    cmd.Parameters.Add("@No_OrigemRecurso", Data.SqlDbType.Int, 10, "No_OrigemRecurso")
    cmd.Parameters.Add("@Vl_Emprestimo", Data.SqlDbType.Decimal, 15, "Vl_Emprestimo")

    Return cmd

  End Function

#End Region

#Region "Excluir"
  ''' <summary>
  ''' Builds the DELETE command with just the two key parameters, typed as Int. The key arguments
  ''' are not bound here, and _excluir assigns their values after this returns.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdEmprestimo As Int32, ByRef CdPessoaUsuaria As Int32) As DbCommand

    Dim strSQL As String = EmprestimoDALSQL._consultarSQLDelete
    Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
    cmd.Parameters.Add("@Cd_Emprestimo", Data.SqlDbType.Int, 10, "Cd_Emprestimo")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

    Return cmd

  End Function

#End Region

#Region "AtualizarCheckSumDeRegistroPAF"
  ''' <summary>
  ''' Builds the command that rewrites one row's checksum. It declares the two key parameters and
  ''' leaves their values to _atualizarCheckSumDeRegistroPAF.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

    Dim strSQL As String = EmprestimoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
    Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
    cmd.Parameters.Add("@Cd_Emprestimo", Data.SqlDbType.Int, 10, "Cd_Emprestimo")
    cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

    Return cmd

  End Function

#End Region

#Region "AtualizarCheckSumDeTabelaPAF"
  ''' <summary>
  ''' Builds the parameterless command that rewrites the table checksum, using the SQL text as
  ''' supplied by EmprestimoDALSQL.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

    Dim strSQL As String = EmprestimoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, System.Data.SqlClient.SqlConnection))

    Return cmd

  End Function

#End Region

#End Region

#End Region

End Class
