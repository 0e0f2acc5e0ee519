' Reads and writes rows of one table on the connection held by a BancoDeDados. Each row is keyed
' by a management account code, a user person code and a posting date, and carries a synchronised
' flag and credit, debit, opening and closing values. Every method gets its SQL text from
' SaldoDiarioContaGerencialDALSql, builds a SqlCommand on BDados.Conexao, binds parameters by name
' and runs it as a reader, a scalar or a non-query. The insert, update, delete and per-record
' checksum paths get their commands from private builder methods at the end of the class. Those
' builders register the parameters, and the calling method then fills them in. Every execution
' wraps a SqlException in Valor.ExecuteSqlException and rethrows any other exception without
' wrapping.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Members are Private but bound to ISaldoDiarioContaGerencialDAL through Implements, so callers
''' reach them only through an interface reference.
''' </summary>
Public Class SaldoDiarioContaGerencialDALSqlServer
    Implements ISaldoDiarioContaGerencialDAL


    ''' <summary>
    ''' Optional filters use Nothing to mean "not given": for Int32 that is 0 and for DateTime it is
    ''' DateTime.MinValue, so a code of 0 is treated here the same as an omitted filter. The SQL
    ''' text is built from the same three arguments, and each parameter below is added only under
    ''' the same test, so the bound parameters must stay in step with the placeholders
    ''' _consultarSQLSelect emits.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal DtLancamento As DateTime = Nothing) As System.Data.Common.DbDataReader Implements ISaldoDiarioContaGerencialDAL._consultar
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._consultarSQLSelect(CdContaGerencial, CdPessoaUsuaria, DtLancamento)
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        ' For example, CdContaGerencial = 5, CdPessoaUsuaria = 0 and DtLancamento left at its
        ' default bind only @CdContaGerencial = 5.
        If CdContaGerencial <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        Try
            ' The reader is returned open on BDados.Conexao, and the caller must read and close
            ' it. Until it is closed, no other command can run on that connection unless multiple
            ' active result sets are enabled.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The wrapped exception carries a message merged from the command and the
            ' SqlException, and keeps the original as its inner exception; the same wrapping
            ' recurs in every method below.
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Any non-SQL failure is rethrown without wrapping, so callers still see its original
            ' exception type.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches by full key with the same conditional binding as _consultar; the ByRef arguments are
    ''' only read, and a key at 0 or DateTime.MinValue is left unbound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime) As System.Data.Common.DbDataReader Implements ISaldoDiarioContaGerencialDAL._obter
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._obterSQLSelect(CdContaGerencial, CdPessoaUsuaria, DtLancamento)
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If CdContaGerencial <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The names set below must match those registered by
    ''' _consultarComandoIncluir exactly, because the name indexer of the parameter collection
    ''' throws for a name that was never added.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO) Implements ISaldoDiarioContaGerencialDAL._incluir
        Dim cmd As SqlCommand = _consultarComandoIncluir(BDados.Conexao)

        ' Key fields map 0 and DateTime.MinValue to DBNull, so an unset key reaches the database
        ' as NULL rather than as zero or year 1.
        With SaldoDiarioContaGerencialBO
            ' parametros chaves
            If .CdContaGerencial <> Nothing Then cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmd.Parameters("@Cd_ContaGerencial").Value = DBNull.Value
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If .DtLancamento <> Nothing Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value

            ' atributo não chave
            If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            ' Non-key properties may already hold DBNull, which is sent as NULL. Any other value,
            ' including 0 or False, is sent as is, so unlike the keys a zero here is not turned
            ' into NULL.
            If Not IsDBNull(.VlCredito) Then cmd.Parameters("@Vl_Credito").Value = .VlCredito Else cmd.Parameters("@Vl_Credito").Value = DBNull.Value
            If Not IsDBNull(.VlDebito) Then cmd.Parameters("@Vl_Debito").Value = .VlDebito Else cmd.Parameters("@Vl_Debito").Value = DBNull.Value
            If Not IsDBNull(.VlSaldoFinal) Then cmd.Parameters("@Vl_SaldoFinal").Value = .VlSaldoFinal Else cmd.Parameters("@Vl_SaldoFinal").Value = DBNull.Value
            If Not IsDBNull(.VlSaldoInicial) Then cmd.Parameters("@Vl_SaldoInicial").Value = .VlSaldoInicial Else cmd.Parameters("@Vl_SaldoInicial").Value = DBNull.Value
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row with the same binding rules as _incluir, using the command from
    ''' _consultarComandoAtualizar; which row is matched depends on the SQL text from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO) Implements ISaldoDiarioContaGerencialDAL._alterar
        Dim cmd As SqlCommand = _consultarComandoAtualizar(BDados.Conexao)

        With SaldoDiarioContaGerencialBO
            ' parametros chaves
            If .CdContaGerencial <> Nothing Then cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmd.Parameters("@Cd_ContaGerencial").Value = DBNull.Value
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If .DtLancamento <> Nothing Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value

            ' atributo não chave
            If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            If Not IsDBNull(.VlCredito) Then cmd.Parameters("@Vl_Credito").Value = .VlCredito Else cmd.Parameters("@Vl_Credito").Value = DBNull.Value
            If Not IsDBNull(.VlDebito) Then cmd.Parameters("@Vl_Debito").Value = .VlDebito Else cmd.Parameters("@Vl_Debito").Value = DBNull.Value
            If Not IsDBNull(.VlSaldoFinal) Then cmd.Parameters("@Vl_SaldoFinal").Value = .VlSaldoFinal Else cmd.Parameters("@Vl_SaldoFinal").Value = DBNull.Value
            If Not IsDBNull(.VlSaldoInicial) Then cmd.Parameters("@Vl_SaldoInicial").Value = .VlSaldoInicial Else cmd.Parameters("@Vl_SaldoInicial").Value = DBNull.Value
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by full key. Unlike the other methods, the keys are bound with no Nothing test, so 0
    ''' or DateTime.MinValue is sent as that literal value rather than skipped or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime) Implements ISaldoDiarioContaGerencialDAL._excluir
        Dim cmd As SqlCommand = _consultarComandoExcluir(BDados.Conexao, CdContaGerencial, CdPessoaUsuaria, DtLancamento)

        With cmd
            .Parameters("@Cd_ContaGerencial").Value = CdContaGerencial
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Dt_Lancamento").Value = DtLancamento
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the key query returned a value, binding the keys under the same conditional
    ''' rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime) As Boolean Implements ISaldoDiarioContaGerencialDAL._existe
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._existeSQLSelect(CdContaGerencial, CdPessoaUsuaria, DtLancamento)
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        ' retorno
        Dim retorno As String

        If CdContaGerencial <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        Try
            ' The scalar result is converted to String by implicit late-bound conversion. A
            ' missing row yields Nothing, which VB string comparison treats as equal to
            ' String.Empty, so the method returns False; any non-empty value returns True.
            retorno = cmd.ExecuteScalar()
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and returns its scalar result converted implicitly to Int32.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements ISaldoDiarioContaGerencialDAL._consultarIdentificador
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._consultarSQLSelectIdentificador()
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one key, binding the keys with the same conditional rules as
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime) As Int32 Implements ISaldoDiarioContaGerencialDAL._obterNoCheckSum
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._obterNoCheckSumSQLSelect(CdContaGerencial, CdPessoaUsuaria, DtLancamento)
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If CdContaGerencial <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        Try
            ' A DBNull result gives 0. Otherwise the command executes a second time, and that
            ' second result is converted to Int32 and returned.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the key of the given object. Only the three keys are
    ''' bound, and 0 or DateTime.MinValue is sent as NULL, as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO) Implements ISaldoDiarioContaGerencialDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As SqlCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With SaldoDiarioContaGerencialBO
            ' parametros chaves
            If .CdContaGerencial <> Nothing Then cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmd.Parameters("@Cd_ContaGerencial").Value = DBNull.Value
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If .DtLancamento <> Nothing Then cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento Else cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update; the command carries no parameters, so it does not
    ''' depend on any row or key.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISaldoDiarioContaGerencialDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As SqlCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar result equals 0; any other number leaves Valido at False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISaldoDiarioContaGerencialDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Dim Valido As Boolean = False

        Try
            If cmd.ExecuteScalar = 0 Then
                Valido = True
            End If
            Return Valido
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Per-record form of the check above. The SQL text takes no arguments, so the same text runs
    ''' whatever keys are set, and keys at 0 or DateTime.MinValue are simply not bound. Parameter
    ''' names here use the underscore form, unlike the query methods above.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO) As Boolean Implements ISaldoDiarioContaGerencialDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Dim Valido As Boolean

        With SaldoDiarioContaGerencialBO
            If .CdContaGerencial <> Nothing Then
                cmd.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int)
                cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .DtLancamento <> Nothing Then
                ' SqlDbType.Date sends only the date part, so any time of day on DtLancamento is
                ' dropped for this check. The insert, update and delete commands send it as
                ' DateTime.
                cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.Date)
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            End If
        End With

        Try
            ' Valido starts as False, the Boolean default, so any nonzero result returns False.
            If cmd.ExecuteScalar = 0 Then
                Valido = True
            End If
            Return Valido
        Catch ex As SqlException
            Throw New Valor.ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all eight parameters registered but unset; _incluir fills
    ''' them by name. The fourth argument gives each parameter's source column name. The command is
    ''' returned as DbCommand and narrowed back to SqlCommand by the caller through implicit
    ''' conversion.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' monta o SQL
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._consultarSQLInsert()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        With cmd
            ' parametros chaves
            .Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")

            ' atributo não chave
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
            .Parameters.Add("@Vl_Debito", SqlDbType.Decimal, 15, "Vl_Debito")
            .Parameters.Add("@Vl_SaldoFinal", SqlDbType.Decimal, 15, "Vl_SaldoFinal")
            .Parameters.Add("@Vl_SaldoInicial", SqlDbType.Decimal, 15, "Vl_SaldoInicial")
        End With

        ' retorna comando
        Return cmd
    End Function

    ''' <summary>
    ''' Registers the same eight parameters as the insert builder, over the update text; _alterar
    ''' relies on these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._consultarSQLUpdate()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        With cmd
            ' parametros chaves
            .Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")

            ' atributo não chave
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
            .Parameters.Add("@Vl_Debito", SqlDbType.Decimal, 15, "Vl_Debito")
            .Parameters.Add("@Vl_SaldoFinal", SqlDbType.Decimal, 15, "Vl_SaldoFinal")
            .Parameters.Add("@Vl_SaldoInicial", SqlDbType.Decimal, 15, "Vl_SaldoInicial")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Registers only the three key parameters over the delete text; _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime) As System.Data.Common.DbCommand
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._consultarSQLDelete()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        With cmd
            .Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Registers the three key parameters for the per-record checksum update;
    ''' _atualizarCheckSumDeRegistroPAF fills them, mapping unset keys to DBNull.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        With cmd
            .Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Wraps the table checksum update text in a command with no parameters, used as is by
    ''' _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = SaldoDiarioContaGerencialDALSql._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(SQL, conexao)
    End Function

End Class
