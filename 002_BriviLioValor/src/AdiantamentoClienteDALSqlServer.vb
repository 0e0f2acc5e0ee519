' Persists and queries AdiantamentoCliente rows in SQL Server for a data-access interface, turning
' each interface call into one parameterized SqlCommand on the connection held by the caller's
' BancoDeDados. The SQL text comes from AdiantamentoClienteDALSQL. The query methods pass their
' filter values to it and then add a typed parameter for each value that is not zero, empty or the
' default date, so the placeholders in the text and the parameters added here must agree. Insert
' and update first get a command with all fourteen parameters declared by a private builder, then
' fill them from an AdiantamentoClienteBO, sending NULL for unset fields. Every execution wraps a
' SqlException in an ExecuteSqlException whose message merges the command text with its
' parameters. Readers are returned open and the connection is never opened or closed here, so both
' belong to the caller.
Imports BriviLio.Valor.Comum

Public Class AdiantamentoClienteDALSqlServer
    Implements IAdiantamentoClienteDAL

    ''' <summary>
    ''' Runs the filtered query and hands back the live reader. A filter counts as absent when it is
    ''' 0, an empty or Nothing string, or a default date, so a real code of 0 cannot be searched
    ''' for. The same arguments go to _consultarSQLSelect first, and each parameter below is added
    ''' only under the matching condition, so both sides must change together when a filter is
    ''' added.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdAdiantamentoCliente As Integer = 0, Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmCliente As String = "", Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As Common.DbDataReader Implements IAdiantamentoClienteDAL._consultar

        Dim sql As String = AdiantamentoClienteDALSQL._consultarSQLSelect(CdAdiantamentoCliente, CdCliente, CdPessoaUsuaria, NmCliente, DtInicial, DtFinal)

        ' The command uses BDados.Conexao as is, so that connection must already be open. While
        ' the returned reader stays open, the same connection cannot run another command unless it
        ' allows multiple active result sets.
        Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Query parameters here are named without underscores (@CdAdiantamentoCliente), while the
        ' insert, update and delete commands use underscored names (@Cd_AdiantamentoCliente), so
        ' each name must match the text of its own SQL builder.
        If CdAdiantamentoCliente <> 0 Then
            With command
                .Parameters.Add("@CdAdiantamentoCliente", SqlDbType.Int)
                .Parameters("@CdAdiantamentoCliente").Value = CdAdiantamentoCliente
            End With

        End If

        If CdCliente <> 0 Then
            With command
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With

        End If

        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With

        End If

        ' In Visual Basic a Nothing string compares equal to String.Empty, so both skip the name
        ' filter.
        If NmCliente <> String.Empty Then
            With command
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With

        End If


        ' An unset Date equals Date.MinValue, which is what Nothing compares against here. The
        ' range is applied only as a pair: with DtInicial given and DtFinal left at its default,
        ' neither date parameter is added.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            With command
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters("@DtFinal").Value = DtFinal
            End With

        End If

        Try
            Return command.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' The wrapped exception keeps the SqlException as its inner exception, and its message
            ' is built by MergeSqlEParametro from the failed command, so the SQL and the parameter
            ' values surface together.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads by CdAdiantamentoCliente and CdPessoaUsuaria. Unlike _consultar, the SQL text takes no
    ''' arguments. The two keys only decide which parameters are added, and for an Integer,
    ''' comparing with Nothing means comparing with 0.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IAdiantamentoClienteDAL._obter

        Dim sql As String

        sql = AdiantamentoClienteDALSQL._obterAdiantamentoSQL()

        Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdAdiantamentoCliente <> Nothing Then
            With command
                .Parameters.Add("@CdAdiantamentoCliente", SqlDbType.Int)
                .Parameters("@CdAdiantamentoCliente").Value = CdAdiantamentoCliente
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return command.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The command comes from _consultarComandoIncluir
    ''' with every parameter declared but unset. Each block below assigns one of them by name, so a
    ''' name missing from the builder fails at the indexer before anything is sent.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdiantamentoClienteBO As AdiantamentoClienteBO) Implements IAdiantamentoClienteDAL._incluir

        Dim command As Common.DbCommand

        command = _consultarComandoIncluir(BDados.Conexao)
        With AdiantamentoClienteBO

            ' Fields tested with <> Nothing hold value-type defaults when unset, so the default
            ' becomes NULL. For example, a CdBanco of 0 is written as NULL rather than 0.
            If .CdAdiantamentoCliente <> Nothing Then
                command.Parameters("@Cd_AdiantamentoCliente").Value = .CdAdiantamentoCliente
            Else
                command.Parameters("@Cd_AdiantamentoCliente").Value = Convert.DBNull
            End If

            If .CdAgencia <> Nothing Then
                command.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                command.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If

            If .CdBanco <> Nothing Then
                command.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                command.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If

            If .CdCliente <> Nothing Then
                command.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                command.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If .CdConta <> Nothing Then
                command.Parameters("@Cd_Conta").Value = .CdConta
            Else
                command.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If

            If .CdHaver <> Nothing Then
                command.Parameters("@Cd_Haver").Value = .CdHaver
            Else
                command.Parameters("@Cd_Haver").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DtAdiantamentoCliente <> Nothing Then
                command.Parameters("@Dt_AdiantamentoCliente").Value = .DtAdiantamentoCliente
            Else
                command.Parameters("@Dt_AdiantamentoCliente").Value = Convert.DBNull
            End If

            ' These three fields are tested with IsDBNull instead, so only a DBNull value becomes
            ' NULL. A plain default such as an amount of 0 or a False flag is sent as that value.
            If Not IsDBNull(.IcSincronizado) Then
                command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                command.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoDestinoRecurso) Then
                command.Parameters("@No_DestinoRecurso").Value = .NoDestinoRecurso
            Else
                command.Parameters("@No_DestinoRecurso").Value = Convert.DBNull
            End If

            If .NoLancamentoCaixaGeral <> Nothing Then
                command.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                command.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If .NoLanCcBancaria <> Nothing Then
                command.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                command.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlAdiantamento) Then
                command.Parameters("@Vl_Adiantamento").Value = .VlAdiantamento
            Else
                command.Parameters("@Vl_Adiantamento").Value = Convert.DBNull
            End If

            If .NoRecebimento <> Nothing Then
                command.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                command.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so the only failure signal is an exception.
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same field-to-parameter rules as _incluir, including the
    ''' NULL-for-default and IsDBNull cases. A change to either mapping usually needs the same
    ''' change in the other and in both parameter builders.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdiantamentoClienteBO As AdiantamentoClienteBO) Implements IAdiantamentoClienteDAL._alterar

        Dim command As Common.DbCommand

        command = _consultarComandoAtualizar(BDados.Conexao)
        With AdiantamentoClienteBO

            ' The key follows the same rule as the other fields, so a CdAdiantamentoCliente of 0
            ' is sent as NULL.
            If .CdAdiantamentoCliente <> Nothing Then
                command.Parameters("@Cd_AdiantamentoCliente").Value = .CdAdiantamentoCliente
            Else
                command.Parameters("@Cd_AdiantamentoCliente").Value = Convert.DBNull
            End If

            If .CdAgencia <> Nothing Then
                command.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                command.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If

            If .CdBanco <> Nothing Then
                command.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                command.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If

            If .CdCliente <> Nothing Then
                command.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                command.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If .CdConta <> Nothing Then
                command.Parameters("@Cd_Conta").Value = .CdConta
            Else
                command.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If

            If .CdHaver <> Nothing Then
                command.Parameters("@Cd_Haver").Value = .CdHaver
            Else
                command.Parameters("@Cd_Haver").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DtAdiantamentoCliente <> Nothing Then
                command.Parameters("@Dt_AdiantamentoCliente").Value = .DtAdiantamentoCliente
            Else
                command.Parameters("@Dt_AdiantamentoCliente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                command.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoDestinoRecurso) Then
                command.Parameters("@No_DestinoRecurso").Value = .NoDestinoRecurso
            Else
                command.Parameters("@No_DestinoRecurso").Value = Convert.DBNull
            End If

            If .NoLancamentoCaixaGeral <> Nothing Then
                command.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                command.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If .NoLanCcBancaria <> Nothing Then
                command.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                command.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlAdiantamento) Then
                command.Parameters("@Vl_Adiantamento").Value = .VlAdiantamento
            Else
                command.Parameters("@Vl_Adiantamento").Value = Convert.DBNull
            End If

            If .NoRecebimento <> Nothing Then
                command.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                command.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            ' Because the row count is ignored, an update that matches no row finishes without an
            ' error.
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by CdAdiantamentoCliente and CdPessoaUsuaria. Unlike the query methods, both keys
    ''' are always sent exactly as given, so 0 is passed as 0 rather than being skipped or turned
    ''' into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) Implements IAdiantamentoClienteDAL._excluir

        Dim command As Common.DbCommand

        command = _consultarComandoExcluir(BDados.Conexao, CdAdiantamentoCliente, CdPessoaUsuaria)
        command.Parameters("@Cd_AdiantamentoCliente").Value = CdAdiantamentoCliente
        command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IAdiantamentoClienteDAL._existe
        Dim sql As String
        Dim command As SqlClient.SqlCommand
        Dim existe As String

        ' The keys go both to _existeSQLSelect and, when nonzero, into parameters below, matching
        ' the rule used by _consultar.
        sql = AdiantamentoClienteDALSQL._existeSQLSelect(CdAdiantamentoCliente, CdPessoaUsuaria)
        command = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdAdiantamentoCliente <> Nothing Then
            With command
                .Parameters.Add("@CdAdiantamentoCliente", SqlDbType.Int)
                .Parameters("@CdAdiantamentoCliente").Value = CdAdiantamentoCliente
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar returns Object, which is converted to String on assignment. With no
            ' row it returns Nothing, which compares equal to String.Empty and yields False. Any
            ' other converted value counts, so a scalar of 0 becomes "0" and yields True.
            existe = command.ExecuteScalar()

            If existe <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the _consultarSQLSelectIdentificador query converted to Integer.
    ''' When the query returns no row, Nothing converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAdiantamentoClienteDAL._consultarIdentificador
        Dim sql As String
        Dim command As SqlClient.SqlCommand

        sql = AdiantamentoClienteDALSQL._consultarSQLSelectIdentificador()

        command = New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return command.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar of the _obterNoCheckSumSQLSelect query as an Integer, with parameters
    ''' added under the same nonzero rule as _existe.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IAdiantamentoClienteDAL._obterNoCheckSum
        Dim sql As String
        Dim command As SqlClient.SqlCommand

        sql = AdiantamentoClienteDALSQL._obterNoCheckSumSQLSelect(CdAdiantamentoCliente, CdPessoaUsuaria)

        command = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdAdiantamentoCliente <> Nothing Then
            With command
                .Parameters.Add("@CdAdiantamentoCliente", SqlDbType.Int)
                .Parameters("@CdAdiantamentoCliente").Value = CdAdiantamentoCliente
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once to test for DBNull and again to produce the returned value, so
            ' the result comes from the second execution. A DBNull first result gives 0. With no
            ' row, Nothing is not DBNull, the second call also returns Nothing, and that converts
            ' to 0.
            If IsDBNull(command.ExecuteScalar()) Then
                Return 0
            Else
                Return command.ExecuteScalar()
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with each parameter declared by name, type, size and source column
    ''' but no value, leaving the values to _incluir. The source column is consulted only by a data
    ''' adapter; here every value is assigned directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim command As SqlClient.SqlCommand

        sql = AdiantamentoClienteDALSQL._consultarSQLInsert()

        command = New SqlClient.SqlCommand(sql, conexao)

        With command
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

            .Parameters.Add("@Cd_AdiantamentoCliente", SqlDbType.Int, 10, "Cd_AdiantamentoCliente")

            .Parameters.Add("@Dt_AdiantamentoCliente", SqlDbType.Date, 10, "Dt_AdiantamentoCliente")

            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")

            .Parameters.Add("@Vl_Adiantamento", SqlDbType.Decimal, 15, "Vl_Adiantamento")

            .Parameters.Add("@No_DestinoRecurso", SqlDbType.Int, 10, "No_DestinoRecurso")

            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")

            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")

            .Parameters.Add("@Cd_Haver", SqlDbType.Int, 10, "Cd_Haver")

            .Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")

            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return command
    End Function
    ''' <summary>
    ''' Declares the same fourteen parameters as the insert builder in a different order. SqlClient
    ''' binds named parameters by name, so the order has no effect.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim command As SqlClient.SqlCommand

        sql = AdiantamentoClienteDALSQL._consultarSQLUpdate()

        command = New SqlClient.SqlCommand(sql, conexao)

        With command
            .Parameters.Add("@Cd_AdiantamentoCliente", SqlDbType.Int, 10, "Cd_AdiantamentoCliente")

            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")

            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")

            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")

            .Parameters.Add("@Cd_Haver", SqlDbType.Int, 10, "Cd_Haver")

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

            .Parameters.Add("@Dt_AdiantamentoCliente", SqlDbType.Date, 10, "Dt_AdiantamentoCliente")

            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

            .Parameters.Add("@No_DestinoRecurso", SqlDbType.Int, 10, "No_DestinoRecurso")

            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")

            .Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

            .Parameters.Add("@Vl_Adiantamento", SqlDbType.Decimal, 15, "Vl_Adiantamento")

            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return command
    End Function

    ''' <summary>
    ''' Builds the delete command with the two key parameters. The key arguments are not read here;
    ''' _excluir assigns both values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim sql As String
        Dim command As SqlClient.SqlCommand

        sql = AdiantamentoClienteDALSQL._consultarSQLDelete()

        command = New SqlClient.SqlCommand(sql, conexao)

        With command
            .Parameters.Add("@Cd_AdiantamentoCliente", SqlDbType.Int, 10, "Cd_AdiantamentoCliente")

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return command
    End Function

End Class
