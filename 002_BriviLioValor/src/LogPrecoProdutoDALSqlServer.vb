' Reads and writes product price-log rows in SQL Server, keyed by person-user code, product code
' and edit date. The query methods get SQL text from LogPrecoProdutoDALSQL and add a typed
' parameter for each key that is nonzero or not Date's default. They then run the command on the
' connection held by BancoDeDados. Insert, update and delete take a command from the private
' builders at the end, which already declare a fixed parameter set, and fill it from a
' LogPrecoProdutoBO or from the keys. Each method that runs a command wraps a SqlException in
' ExecuteSqlException and rethrows any other exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class LogPrecoProdutoDALSqlServer
    Implements ILogPrecoProdutoDAL

    ''' <summary>
    ''' Returns an open reader over the log rows that match whichever of the four filters were
    ''' given; filters left at their defaults are not sent.
    ''' </summary>
    Protected Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioEdicao As Integer = 0, Optional ByVal DtEdicao As Date = Nothing) As System.Data.Common.DbDataReader Implements ILogPrecoProdutoDAL._consultar
        ' The same arguments decide both the SQL text and the parameters added below. If the text
        ' names a parameter that is not added here, execution fails and the error surfaces as
        ' ExecuteSqlException.
        Dim _sql As String = LogPrecoProdutoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdUsuarioEdicao, DtEdicao)

        Dim _sqlComm As SqlCommand = New SqlCommand(_sql, BDados.Conexao)

        ' In VB an Integer compared with Nothing is compared with 0, so 0 means "no filter". For
        ' example, CdPessoaUsuaria = 0 and CdProduto = 7 adds only @CdProduto.
        If Not CdPessoaUsuaria = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdProduto = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not CdUsuarioEdicao = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdUsuarioEdicao", SqlDbType.Int)
                .Parameters("@CdUsuarioEdicao").Value = CdUsuarioEdicao
            End With
        End If

        ' Nothing for a Date is Date.MinValue, so the optional default skips this filter. A real
        ' date, even at midnight, is still added.
        If Not DtEdicao = Nothing Then
            With _sqlComm
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If

        Try
            ' ExecuteReader needs BDados.Conexao to be open. The caller owns the returned reader
            ' and must close it.
            Return _sqlComm.ExecuteReader()
        Catch eSql As SqlException
            ' The new exception's message is built from the command and the SQL error, and the
            ' original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Looks up log rows by the three key parts, using the same zero-means-skip rule as _consultar.
    ''' The ByRef arguments are only read, so the caller's variables are left unchanged.
    ''' </summary>
    Protected Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As System.Data.Common.DbDataReader Implements ILogPrecoProdutoDAL._obter
        Dim _sql As String = LogPrecoProdutoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, DtEdicao)

        Dim _sqlComm As SqlCommand = New SqlCommand(_sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdProduto = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not DtEdicao = Nothing Then
            With _sqlComm
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If

        Try
            Return _sqlComm.ExecuteReader()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Inserts one log row from the business object.
    ''' </summary>
    Protected Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogPrecoProdutoBO As LogPrecoProdutoBO) Implements ILogPrecoProdutoDAL._incluir
        With BDados
            ' The command comes with five parameters already declared. Their names use underscores
            ' (@Cd_Produto), unlike the query parameters (@CdProduto).
            Dim _sqlComm As System.Data.Common.DbCommand = _consultarComandoIncluir(.Conexao)

            With LogPrecoProdutoBO
                ' Zero codes and a default (MinValue) date are stored as NULL. For example,
                ' CdUsuarioEdicao = 0 writes NULL, not 0.
                If Not .CdPessoaUsuaria = Nothing Then
                    _sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    _sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not .CdProduto = Nothing Then
                    _sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    _sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull
                End If
                If Not .CdUsuarioEdicao = Nothing Then
                    _sqlComm.Parameters("@Cd_UsuarioEdicao").Value = .CdUsuarioEdicao
                Else
                    _sqlComm.Parameters("@Cd_UsuarioEdicao").Value = Convert.DBNull
                End If
                If Not .DtEdicao = Nothing Then
                    _sqlComm.Parameters("@Dt_Edicao").Value = .DtEdicao
                Else
                    _sqlComm.Parameters("@Dt_Edicao").Value = Convert.DBNull
                End If
                ' VlPreco becomes NULL only when it holds DBNull.Value, so a price of 0 is written
                ' as 0.
                If Not IsDBNull(.VlPreco) Then
                    _sqlComm.Parameters("@Vl_Preco").Value = .VlPreco
                Else
                    _sqlComm.Parameters("@Vl_Preco").Value = Convert.DBNull
                End If
            End With

            Try
                ' The affected-row count is ignored, so the caller gets no sign of whether the
                ' statement changed anything.
                _sqlComm.ExecuteNonQuery()
            Catch eSql As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a log row using the same value-to-NULL mapping as _incluir. Which row changes
    ''' depends on how the UPDATE text from _consultarSQLUpdate uses these five values.
    ''' </summary>
    Protected Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogPrecoProdutoBO As LogPrecoProdutoBO) Implements ILogPrecoProdutoDAL._alterar
        With BDados
            Dim _sqlComm As System.Data.Common.DbCommand = _consultarComandoAtualizar(.Conexao)

            With LogPrecoProdutoBO
                If Not .CdPessoaUsuaria = Nothing Then
                    _sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    _sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not .CdProduto = Nothing Then
                    _sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    _sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull
                End If
                If Not .CdUsuarioEdicao = Nothing Then
                    _sqlComm.Parameters("@Cd_UsuarioEdicao").Value = .CdUsuarioEdicao
                Else
                    _sqlComm.Parameters("@Cd_UsuarioEdicao").Value = Convert.DBNull
                End If
                If Not .DtEdicao = Nothing Then
                    _sqlComm.Parameters("@Dt_Edicao").Value = .DtEdicao
                Else
                    _sqlComm.Parameters("@Dt_Edicao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlPreco) Then
                    _sqlComm.Parameters("@Vl_Preco").Value = .VlPreco
                Else
                    _sqlComm.Parameters("@Vl_Preco").Value = Convert.DBNull
                End If
            End With

            Try
                _sqlComm.ExecuteNonQuery()
            Catch eSql As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes the row identified by the three key parts.
    ''' </summary>
    Protected Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) Implements ILogPrecoProdutoDAL._excluir
        With BDados
            Dim _sqlComm As System.Data.Common.DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdProduto, DtEdicao)

            ' The keys are sent as given, with no zero-to-NULL mapping. A 0 code is matched as 0,
            ' and Date.MinValue lies outside SQL Server's datetime range, so passing it makes the
            ' call fail.
            _sqlComm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            _sqlComm.Parameters("@Cd_Produto").Value = CdProduto
            _sqlComm.Parameters("@Dt_Edicao").Value = DtEdicao

            Try
                _sqlComm.ExecuteNonQuery()
            Catch eSql As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether a row exists for the given keys, adding filters with the same
    ''' zero-means-skip rule.
    ''' </summary>
    Public Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As Boolean Implements ILogPrecoProdutoDAL._existe
        Dim _sql As String = LogPrecoProdutoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, DtEdicao)

        Dim _sqlComm As SqlCommand = New SqlCommand(_sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdProduto = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not DtEdicao = Nothing Then
            With _sqlComm
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If

        Dim _result As String
        Try
            ' The scalar result (first column of the first row) is implicitly converted to String.
            _result = _sqlComm.ExecuteScalar()

            ' With no row, ExecuteScalar returns Nothing, and VB treats a Nothing string as equal
            ' to String.Empty, so the method returns False. A value such as 42 becomes "42" and
            ' gives True.
            If Not _result = String.Empty Then

                Return True
            Else
                Return False
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, sqlEx), sqlEx)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query from _consultarSQLSelectIdentificador and returns its scalar as
    ''' an Integer.
    ''' </summary>
    Public Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogPrecoProdutoDAL._consultarIdentificador
        Dim _sql As String = LogPrecoProdutoDALSQL._consultarSQLSelectIdentificador()

        Dim _sqlComm As SqlCommand = New SqlCommand(_sql, BDados.Conexao)


        Try
            ' The Object result is implicitly converted to Integer. An empty result (Nothing)
            ' converts to 0.
            Return _sqlComm.ExecuteScalar()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns an Integer read for the given keys, using the same optional-filter rule as the other
    ''' queries.
    ''' </summary>
    Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As Integer Implements ILogPrecoProdutoDAL._obterNoCheckSum

        Dim _sql As String = LogPrecoProdutoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, DtEdicao)

        Dim _sqlComm As SqlCommand = New SqlCommand(_sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdProduto = Nothing Then
            With _sqlComm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not DtEdicao = Nothing Then
            With _sqlComm
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If

        Try

            ' A NULL value returns 0. With no row, ExecuteScalar gives Nothing: IsDBNull is False,
            ' and the second call's Nothing converts to 0. Both cases therefore yield 0, which
            ' callers cannot tell apart from a stored 0.
            If IsDBNull(_sqlComm.ExecuteScalar()) Then
                Return 0
            Else
                Return _sqlComm.ExecuteScalar()
            End If


        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Builds, but does not run, the INSERT command; _incluir sets every parameter's value before
    ''' executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = LogPrecoProdutoDALSQL._consultarSQLInsert()
        Dim enderecoComm As SqlCommand = New SqlCommand(sql, conexao)
        With enderecoComm
            ' Add(name, type, size, sourceColumn) also records the source column name, which a
            ' data adapter would use to map the parameter to a DataRow column.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Cd_UsuarioEdicao", SqlDbType.Int, 10, "Cd_UsuarioEdicao")
            .Parameters.Add("@Dt_Edicao", SqlDbType.DateTime, 10, "Dt_Edicao")
            .Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")
        End With

        Return enderecoComm
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert builder, so _alterar can fill them exactly
    ''' as _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = LogPrecoProdutoDALSQL._consultarSQLUpdate()
        Dim enderecoComm As SqlCommand = New SqlCommand(sql, conexao)
        With enderecoComm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Cd_UsuarioEdicao", SqlDbType.Int, 10, "Cd_UsuarioEdicao")
            .Parameters.Add("@Dt_Edicao", SqlDbType.DateTime, 10, "Dt_Edicao")
            .Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")
        End With
        Return enderecoComm
    End Function

    ''' <summary>
    ''' Declares only the three key parameters. Their values are assigned afterwards in _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As System.Data.Common.DbCommand
        Dim sql As String = LogPrecoProdutoDALSQL._consultarSQLDelete()
        Dim enderecoComm As SqlCommand = New SqlCommand(sql, conexao)
        With enderecoComm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Dt_Edicao", SqlDbType.DateTime, 10, "Dt_Edicao")
        End With
        Return enderecoComm
    End Function

End Class
