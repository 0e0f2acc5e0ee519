' Provides SQL Server data access for Despesa records. Each interface method takes its SQL text
' from DespesaDALSQL, binds parameters on a SqlCommand tied to BDados.Conexao, and runs it as a
' reader, a scalar or a non-query. Query methods add a parameter only when its filter is set, so
' DespesaDALSQL must emit placeholders under the same rule. Write methods use fixed parameter sets
' from the private helpers at the end of the class and send DBNull for default values. Each method
' wraps SqlException in ExecuteSqlException and rethrows anything else. No method opens, closes or
' disposes the connection, so the caller owns its lifetime.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields, so one instance can serve any BancoDeDados passed in. Every member is Private,
''' so the implemented ones are reachable only through IDespesaDAL.
''' </summary>
Public Class DespesaDALSqlServer
    Implements IDespesaDAL

    ''' <summary>
    ''' Every filter is optional, and its default value (0, "" or DateTime.MinValue) means "not
    ''' filtered". The same arguments go to the SQL builder so that the placeholders it writes match
    ''' the parameters added below. The caller receives an open reader.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtInclusaoInicial As DateTime = Nothing, Optional ByVal DtInclusaoFinal As DateTime = Nothing, Optional ByVal DtLancamentoInicial As DateTime = Nothing, Optional ByVal DtLancamentoFinal As DateTime = Nothing, Optional ByVal NmFornecedor As String = "", Optional ByVal NoDespesa As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal CdSeqDespesa As Integer = 0) As DbDataReader Implements IDespesaDAL._consultar

        Dim strSQL As String = DespesaDALSQL._consultarSQLSelect(CdFornecedor, CdPessoaUsuaria, DtInclusaoInicial, DtInclusaoFinal, DtLancamentoInicial, DtLancamentoFinal, NmFornecedor, NoDespesa, NoNota, CdSeqDespesa)

        ' The connection in BDados must already be open. Otherwise ExecuteReader fails, and that
        ' error is rethrown by the general catch.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' Zero is the "no filter" marker, so a supplier code of 0 cannot be searched for.
        If CdFornecedor <> 0 Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A date range is bound only when both ends differ from Nothing (DateTime.MinValue). For
        ' example, an initial date with a default final date adds neither parameter, and the
        ' builder, given the same values, should leave the range out.
        If Not DtInclusaoInicial = Nothing And Not DtInclusaoFinal = Nothing Then
            With cmd
                .Parameters.Add("@DtInclusaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtInclusaoFinal", SqlDbType.DateTime)
                .Parameters("@DtInclusaoInicial").Value = DtInclusaoInicial
                .Parameters("@DtInclusaoFinal").Value = DtInclusaoFinal
            End With
        End If

        ' Same both-ends rule as the inclusion range. A one-sided launch-date range adds no
        ' parameters.
        If Not DtLancamentoInicial = Nothing And Not DtLancamentoFinal = Nothing Then
            With cmd
                .Parameters.Add("@DtLancamentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtLancamentoFinal", SqlDbType.DateTime)
                .Parameters("@DtLancamentoInicial").Value = DtLancamentoInicial
                .Parameters("@DtLancamentoFinal").Value = DtLancamentoFinal
            End With
        End If

        If NoDespesa <> 0 Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        If NoNota <> 0 Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' In VB a Nothing string compares equal to String.Empty, so both Nothing and "" mean no
        ' name filter. The VarChar parameter has no explicit size, so the size comes from the
        ' value.
        If NmFornecedor <> String.Empty Then
            With cmd
                .Parameters.Add("@NmFornecedor", SqlDbType.VarChar)
                .Parameters("@NmFornecedor").Value = NmFornecedor
            End With
        End If

        If CdSeqDespesa <> 0 Then
            With cmd
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If

        ' The reader is handed to the caller unclosed. The caller must close it before running
        ' another command on the same connection, unless the connection allows multiple active
        ' result sets.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' MergeSqlEParametro builds the message from the command and the error. The original
            ' SqlException stays as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one record by user code and Despesa number through a reader. A key of 0 gets no
    ''' parameter, following the same placeholder rule as _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As DbDataReader Implements IDespesaDAL._obter

        Dim strSQL As String = DespesaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoDespesa)

        Dim cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' For an Integer, comparing with Nothing means comparing with 0, so this reads
        ' "CdPessoaUsuaria is non-zero".
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoDespesa <> Nothing Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts a row from the business object. The command's parameter list is fixed, so every
    ''' parameter gets either a value or DBNull before execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO) Implements IDespesaDAL._incluir

        ' A new command is built on each call, so no parameter values carry over between inserts.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With DespesaBO
            ' Two mappings are used below. Fields checked with IsDBNull pass through unless they
            ' hold DBNull. Fields checked against 0 or Nothing send DBNull for their default
            ' value, so 0 and DateTime.MinValue can never be stored in those columns.
            If Not IsDBNull(.CdDespesa) Then
                cmd.Parameters("@Cd_Despesa").Value = .CdDespesa
            Else
                cmd.Parameters("@Cd_Despesa").Value = Convert.DBNull
            End If

            If Not .CdFornecedor = 0 Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdSeqDespesa = 0 Then
                cmd.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
            Else
                cmd.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
            End If

            ' IsNothing tests only for a missing reference, so an empty description is sent as ""
            ' rather than DBNull.
            If Not IsNothing(.DsDespesa) Then
                cmd.Parameters("@Ds_Despesa").Value = .DsDespesa
            Else
                cmd.Parameters("@Ds_Despesa").Value = Convert.DBNull
            End If

            ' A date equal to Nothing is DateTime.MinValue. That value becomes DBNull, which keeps
            ' it out of the SQL datetime range.
            If Not .DtInclusao = Nothing Then
                cmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                cmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If

            If Not .DtLancamento = Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
            Else
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' A Despesa number of 0 becomes DBNull. Callers that need a number usually obtain it
            ' first through _consultarIdentificador.
            If Not .NoDespesa = 0 Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoNota) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If Not .NoTipoDespesa = 0 Then
                cmd.Parameters("@No_TipoDespesa").Value = .NoTipoDespesa
            Else
                cmd.Parameters("@No_TipoDespesa").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not .CdTipoDocumentoDespesa = 0 Then
                cmd.Parameters("@Cd_TipoDocumentoDespesa").Value = .CdTipoDocumentoDespesa
            Else
                cmd.Parameters("@Cd_TipoDocumentoDespesa").Value = Convert.DBNull
            End If

            If Not .DtPagamento = Nothing Then
                cmd.Parameters("@Dt_Pagamento").Value = .DtPagamento
            Else
                cmd.Parameters("@Dt_Pagamento").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count is discarded. Success here only means the statement ran without a
        ' SQL error.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same field-to-parameter mapping as _incluir, with the SQL text from
    ''' _consultarSQLUpdate. A change to one mapping should be mirrored in the other. Which row is
    ''' changed depends on the WHERE clause of that SQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO) Implements IDespesaDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With DespesaBO
            ' Same null rules as the insert: IsDBNull-checked fields pass through, and zero or
            ' default-date fields become DBNull.
            If Not IsDBNull(.CdDespesa) Then
                cmd.Parameters("@Cd_Despesa").Value = .CdDespesa
            Else
                cmd.Parameters("@Cd_Despesa").Value = Convert.DBNull
            End If

            If Not .CdFornecedor = 0 Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdSeqDespesa = 0 Then
                cmd.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
            Else
                cmd.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
            End If

            If Not IsNothing(.DsDespesa) Then
                cmd.Parameters("@Ds_Despesa").Value = .DsDespesa
            Else
                cmd.Parameters("@Ds_Despesa").Value = Convert.DBNull
            End If

            If Not .DtInclusao = Nothing Then
                cmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                cmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If

            If Not .DtLancamento = Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
            Else
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NoDespesa = 0 Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoNota) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If Not .NoTipoDespesa = 0 Then
                cmd.Parameters("@No_TipoDespesa").Value = .NoTipoDespesa
            Else
                cmd.Parameters("@No_TipoDespesa").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not .CdTipoDocumentoDespesa = 0 Then
                cmd.Parameters("@Cd_TipoDocumentoDespesa").Value = .CdTipoDocumentoDespesa
            Else
                cmd.Parameters("@Cd_TipoDocumentoDespesa").Value = Convert.DBNull
            End If

            If Not .DtPagamento = Nothing Then
                cmd.Parameters("@Dt_Pagamento").Value = .DtPagamento
            Else
                cmd.Parameters("@Dt_Pagamento").Value = Convert.DBNull
            End If

        End With

        ' As with the insert, the row count is ignored, so updating a key that matches no row
        ' raises no error.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by user code and Despesa number. Both values are set without the zero check used
    ''' elsewhere, so 0 is sent as 0, not DBNull. The row count is ignored, so deleting a missing
    ''' row is silent.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) Implements IDespesaDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoDespesa)

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_Despesa").Value = NoDespesa

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether a record exists by reading the first column of the first row as a string.
    ''' Any non-empty value counts as found.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Boolean Implements IDespesaDAL._existe

        Dim strSQL As String = DespesaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoDespesa)

        Dim cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoDespesa <> Nothing Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Dim msgErro As String

        Try
            ' The Object scalar is converted implicitly to String. With no rows ExecuteScalar
            ' returns Nothing, which converts to a Nothing string.
            msgErro = cmd.ExecuteScalar()

            ' VB treats a Nothing string as equal to String.Empty. So both "no rows" and an empty
            ' first column return False.
            If Not msgErro = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a single identifier value. The scalar is converted implicitly to Integer, so a Nothing
    ''' result becomes 0 and a DBNull result fails the cast inside the Try.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDespesaDAL._consultarIdentificador
        Dim strSQL As String = DespesaDALSQL._consultarSQLSelectIdentificador
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a stored checksum number for one record. The key parameters follow the non-zero rule,
    ''' matching the placeholders that _obterNoCheckSumSQLSelect emits for the same values.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Integer Implements IDespesaDAL._obterNoCheckSum

        Dim strSQL As String = DespesaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoDespesa)

        Dim cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoDespesa <> Nothing Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            ' A DBNull scalar maps to 0. Otherwise the query is executed again and its result
            ' converted with CInt. If the record is missing, ExecuteScalar gives Nothing, which is
            ' not DBNull, and CInt(Nothing) is 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as _consultarIdentificador, but with the sequence-identifier SQL. Nothing
    ''' becomes 0 through the implicit Integer conversion.
    ''' </summary>
    Private Function _consultarIdentificadorSeqDespesa(ByRef BDados As BancoDeDados) As Integer Implements IDespesaDAL._consultarIdentificadorSeqDespesa
        Dim strSQL As String = DespesaDALSQL._consultarSQLSelectIdentificadorSeqDespesa
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both parameters are always added, even when 0, so the SQL text must always contain both
    ''' placeholders.
    ''' </summary>
    Private Function _validarExclusaoDaDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoDespesa As Integer) As String Implements IDespesaDAL._validarExclusaoDaDespesa

        Dim strSQL As String = DespesaDALSQL._validarExclusaoDaDespesa

        Dim cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoDespesa", SqlDbType.Int)
            .Parameters("@NoDespesa").Value = NoDespesa
        End With

        Try
            ' Returns the first column of the first row as a String. With no rows the result is
            ' Nothing, which callers must tell apart from a returned message.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum for one record identified by the business object's user code and
    ''' Despesa number. A zero key is sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO) Implements IDespesaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With DespesaBO
            If Not .CdPessoaUsuaria = 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .NoDespesa = 0 Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update. It takes no parameters, so the SQL acts on the whole
    ''' table as written.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IDespesaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The table is reported valid only when the scalar equals 0. Any other number gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IDespesaDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = DespesaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim valid As Boolean = False

        Try
            ' The comparison is late-bound on the Object scalar. For example, a count of 3 gives
            ' False and 0 gives True.
            If cmd.ExecuteScalar = 0 Then
                valid = True
            End If
            Return valid
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same zero-means-valid test as the table check, limited to one record keyed by user code and
    ''' Despesa number.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO) As Boolean Implements IDespesaDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = DespesaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim valid As Boolean

        ' The parameters are declared before values are assigned, because the With block below
        ' sets values by name and would fail on a missing name.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        With DespesaBO
            If Not .CdPessoaUsuaria = 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .NoDespesa = 0 Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

        End With

        Try
            If cmd.ExecuteScalar = 0 Then
                valid = True
            End If
            Return valid
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'métodos para auxiliar as rotinas do dao
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String

        ' Builds the insert command with every column parameter declared but no values. _incluir
        ' fills them all. Each name must match a placeholder in _consultarSQLInsert.
        strSQL = DespesaDALSQL._consultarSQLInsert

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        ' The fourth argument sets SourceColumn, which only a DataAdapter reads. Here values are
        ' always assigned directly.
        cmd.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")
        cmd.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        ' The declared size of 60 limits the description value sent to SQL Server; the value is
        ' cut to that length.
        cmd.Parameters.Add("@Ds_Despesa", SqlDbType.VarChar, 60, "Ds_Despesa")
        cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 15, "Dt_Inclusao")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 15, "Dt_Lancamento")
        cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        cmd.Parameters.Add("@No_TipoDespesa", SqlDbType.Int, 10, "No_TipoDespesa")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")
        cmd.Parameters.Add("@Dt_Pagamento", SqlDbType.DateTime, 15, "Dt_Pagamento")

        Return cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String

        ' Mirrors the insert helper parameter for parameter. _alterar writes into these exact
        ' names, so adding a column means changing both helpers and both mapping blocks.
        strSQL = DespesaDALSQL._consultarSQLUpdate

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")
        cmd.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        cmd.Parameters.Add("@Ds_Despesa", SqlDbType.VarChar, 60, "Ds_Despesa")
        cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 15, "Dt_Inclusao")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 15, "Dt_Lancamento")
        cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        cmd.Parameters.Add("@No_TipoDespesa", SqlDbType.Int, 10, "No_TipoDespesa")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")
        cmd.Parameters.Add("@Dt_Pagamento", SqlDbType.DateTime, 15, "Dt_Pagamento")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As DbCommand

        Dim strSQL As String

        ' Only the two key parameters are declared. _excluir assigns their values after this
        ' returns.
        strSQL = DespesaDALSQL._consultarSQLDelete

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return cmd
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String

        ' Declares the two key parameters for the single-record checksum update.
        ' _atualizarCheckSumDeRegistroPAF fills them from the business object.
        strSQL = DespesaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return cmd
    End Function
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String

        ' The table checksum command needs no parameters, so it is returned as soon as it is
        ' built.
        strSQL = DespesaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlClient.SqlCommand(strSQL, conexao)
    End Function

End Class
