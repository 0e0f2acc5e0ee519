''' <summary>
''' Reads and writes card-sale control-mode parameter records in SQL Server, keyed by a user person
''' code and a mode number. Each operation gets its SQL text from
''' ParametroModoControleVendaCartaoDALSQL, builds a SqlCommand on the connection held by the
''' BancoDeDados passed in, binds parameters and runs it. Read methods bind a key only when it is
''' non-zero and return either an open reader or a scalar. Insert and update fill a fixed parameter
''' set from a ParametroModoControleVendaCartaoBO, turning unset values into DBNull. SQL errors are
''' wrapped in ExecuteSqlException with a message built by MergeSqlEParametro from the command and
''' the error. No code here opens, closes or commits, so connection state and any transaction belong
''' to the caller's BancoDeDados.
''' </summary>
Public Class ParametroModoControleVendaCartaoDALSqlServer
    Implements IParametroModoControleVendaCartaoDAL

    ''' <summary>
    ''' Both keys are optional and default to Nothing, which for Integer is 0, so a caller can
    ''' filter by either key, by both or by neither. For example, _consultar(BDados, 5) filters only
    ''' on the user code.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoModoControleVendaCartao As Integer = Nothing) As System.Data.Common.DbDataReader Implements IParametroModoControleVendaCartaoDAL._consultar
        Dim SQL As String

        ' The SQL builder receives the same two values that decide below which parameters are
        ' bound. The text and the parameter list are therefore chosen from the same inputs, and a
        ' placeholder in the text without a bound parameter would make the query fail.
        SQL = ParametroModoControleVendaCartaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoModoControleVendaCartao)
        Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' For an Integer, comparing with Nothing is comparing with 0. A key of 0 is treated as
        ' absent and no @CdPessoaUsuaria parameter is added.
        If CdPessoaUsuaria <> Nothing Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoModoControleVendaCartao <> Nothing Then
            With Command
                .Parameters.Add("@NoModoControleVendaCartao", SqlDbType.Int)
                .Parameters("@NoModoControleVendaCartao").Value = NoModoControleVendaCartao
            End With
        End If
        Dim DataReader As SqlClient.SqlDataReader

        Try
            ' The reader is returned open and still holds the connection. The caller must read and
            ' close it before running another command on the same BDados.Conexao.
            DataReader = Command.ExecuteReader

            Return DataReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _consultar, binding keys only when non-zero, but both keys are required arguments
    ''' and the SQL comes from _obterSQLSelect. The caller again owns the open reader that is
    ''' returned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As System.Data.Common.DbDataReader Implements IParametroModoControleVendaCartaoDAL._obter
        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._obterSQLSelect(CdPessoaUsuaria, NoModoControleVendaCartao)
        Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoModoControleVendaCartao <> Nothing Then
            With Command
                .Parameters.Add("@NoModoControleVendaCartao", SqlDbType.Int)
                .Parameters("@NoModoControleVendaCartao").Value = NoModoControleVendaCartao
            End With
        End If
        Dim DataReader As SqlClient.SqlDataReader

        Try
            DataReader = Command.ExecuteReader

            Return DataReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO) Implements IParametroModoControleVendaCartaoDAL._incluir
        ' The command comes with all six write parameters already declared. This method only
        ' assigns their values, so parameter names must match those in _consultarComandoIncluir.
        Dim Command As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroModoControleVendaCartaoBO
            ' A value equal to Nothing (0 for the integer keys, the default for the dates) is sent
            ' as DBNull, so it is stored as NULL rather than as a zero or a default date.
            If (.CdPessoaUsuaria <> Nothing) Then
                Command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Command.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DtFinal <> Nothing Then
                Command.Parameters("@Dt_Final").Value = .DtFinal
            Else
                Command.Parameters("@Dt_Final").Value = System.Convert.DBNull
            End If
            If .DtInicial <> Nothing Then
                Command.Parameters("@Dt_Inicial").Value = .DtInicial
            Else
                Command.Parameters("@Dt_Inicial").Value = System.Convert.DBNull
            End If
            ' These two fields are tested with IsDBNull instead of a Nothing comparison, so a zero
            ' or False value is still written as itself. Only a DBNull value becomes NULL.
            If Not (IsDBNull(.IcSincronizado)) Then
                Command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Command.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not (IsDBNull(.NoBDFezAtualizacao)) Then
                Command.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                Command.Parameters("@No_BDFezAtualizacao").Value = System.Convert.DBNull
            End If
            If (.NoModoControleVendaCartao <> Nothing) Then
                Command.Parameters("@No_ModoControleVendaCartao").Value = .NoModoControleVendaCartao
            Else
                Command.Parameters("@No_ModoControleVendaCartao").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' ExecuteNonQuery's affected-row count is discarded. An insert that changes no row
            ' gives no signal to the caller; only a SqlException does.
            Command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO) Implements IParametroModoControleVendaCartaoDAL._alterar
        Dim Command As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroModoControleVendaCartaoBO
            If (.CdPessoaUsuaria <> Nothing) Then
                Command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Command.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DtFinal <> Nothing Then
                Command.Parameters("@Dt_Final").Value = .DtFinal
            Else
                Command.Parameters("@Dt_Final").Value = System.Convert.DBNull
            End If
            If .DtInicial <> Nothing Then
                Command.Parameters("@Dt_Inicial").Value = .DtInicial
            Else
                Command.Parameters("@Dt_Inicial").Value = System.Convert.DBNull
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                Command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Command.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not (IsDBNull(.NoBDFezAtualizacao)) Then
                Command.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                Command.Parameters("@No_BDFezAtualizacao").Value = System.Convert.DBNull
            End If
            If (.NoModoControleVendaCartao <> Nothing) Then
                Command.Parameters("@No_ModoControleVendaCartao").Value = .NoModoControleVendaCartao
            Else
                Command.Parameters("@No_ModoControleVendaCartao").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' The row count is ignored here too, so updating a key pair that has no row finishes
            ' without error.
            Command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) Implements IParametroModoControleVendaCartaoDAL._excluir
        Dim Command As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoModoControleVendaCartao)
        ' Unlike the read and write methods, the keys are bound directly with no Nothing test. A
        ' key of 0 is sent as the value 0, not as NULL or as a missing parameter.
        Command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Command.Parameters("@No_ModoControleVendaCartao").Value = NoModoControleVendaCartao
        Try
            Command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs a scalar query and treats any returned value whose text is not empty as proof that the
    ''' record exists.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As Boolean Implements IParametroModoControleVendaCartaoDAL._existe
        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._existeSQLSelect(CdPessoaUsuaria, NoModoControleVendaCartao)
        Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' The same zero-means-absent rule as the read methods applies. With both keys 0, no
        ' parameter is bound, and the result depends on what _existeSQLSelect produces for (0, 0).
        If CdPessoaUsuaria <> Nothing Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoModoControleVendaCartao <> Nothing Then
            With Command
                .Parameters.Add("@NoModoControleVendaCartao", SqlDbType.Int)
                .Parameters("@NoModoControleVendaCartao").Value = NoModoControleVendaCartao
            End With
        End If
        Dim Retorno As String

        Try
            ' ExecuteScalar returns the first column of the first row, and late binding converts
            ' it to String here. When no row is found the result is Nothing, which VB string
            ' comparison treats as equal to String.Empty, so False is returned.
            Retorno = Command.ExecuteScalar
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes no keys and returns the single scalar from _consultarSQLSelectIdentificador, converted
    ''' to Integer by late binding on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroModoControleVendaCartaoDAL._consultarIdentificador
        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._consultarSQLSelectIdentificador()
        Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Return Command.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds keys with the same zero-means-absent rule and returns the scalar from
    ''' _obterNoCheckSumSQLSelect as an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As Integer Implements IParametroModoControleVendaCartaoDAL._obterNoCheckSum
        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoModoControleVendaCartao)
        Dim Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoModoControleVendaCartao <> Nothing Then
            With Command
                .Parameters.Add("@NoModoControleVendaCartao", SqlDbType.Int)
                .Parameters("@NoModoControleVendaCartao").Value = NoModoControleVendaCartao
            End With
        End If

        Try
            ' A DBNull result, such as an aggregate over no rows, returns Nothing, which for this
            ' Integer function reaches the caller as 0. Otherwise the query is executed again and
            ' its value returned, so two round trips are made.
            If IsDBNull(Command.ExecuteScalar()) Then
                Return Nothing
            Else
                Return Command.ExecuteScalar()
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every column parameter declared and no values set. _incluir
    ''' then assigns a value or DBNull to each before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Command As SqlClient.SqlCommand

        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._consultarSQLInsert()
        Command = New SqlClient.SqlCommand(SQL, conexao)
        ' The overload used here is (name, type, size, source column). The size is informational
        ' for fixed-size Int, DateTime and Bit types, and the source column only matters if the
        ' command is used with a data adapter. The names must match the placeholders in
        ' _consultarSQLInsert's text.
        Command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Command.Parameters.Add("@Dt_Final", SqlDbType.DateTime, 10, "Dt_Final")
        Command.Parameters.Add("@Dt_Inicial", SqlDbType.DateTime, 10, "Dt_Inicial")
        Command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Command.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        Command.Parameters.Add("@No_ModoControleVendaCartao", SqlDbType.Int, 10, "No_ModoControleVendaCartao")
        Return Command
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert command, because _alterar assigns all of
    ''' them, including both keys, by the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Command As SqlClient.SqlCommand

        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._consultarSQLUpdate()
        Command = New SqlClient.SqlCommand(SQL, conexao)
        Command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Command.Parameters.Add("@Dt_Final", SqlDbType.DateTime, 10, "Dt_Final")
        Command.Parameters.Add("@Dt_Inicial", SqlDbType.DateTime, 10, "Dt_Inicial")
        Command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Command.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        Command.Parameters.Add("@No_ModoControleVendaCartao", SqlDbType.Int, 10, "No_ModoControleVendaCartao")

        Return Command
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, with no values. _excluir assigns them after this
    ''' returns, so the key arguments passed in here are not bound by this method.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As Data.Common.DbCommand
        Dim Command As SqlClient.SqlCommand

        Dim SQL As String

        SQL = ParametroModoControleVendaCartaoDALSQL._consultarSQLDelete()
        Command = New SqlClient.SqlCommand(SQL, conexao)
        ' The underscore names (@Cd_PessoaUsuaria) differ from the read methods' names
        ' (@CdPessoaUsuaria). Each must match the SQL text it is used with, so the two naming
        ' styles cannot be swapped between commands.
        Command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Command.Parameters.Add("@No_ModoControleVendaCartao", SqlDbType.Int, 10, "No_ModoControleVendaCartao")

        Return Command
    End Function

End Class
