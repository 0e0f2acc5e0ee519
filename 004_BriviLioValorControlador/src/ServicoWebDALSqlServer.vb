' Reads and writes ServicoWeb rows in SQL Server for IServicoWebDAL, taking SQL text from
' ServicoWebDALSQL and running it on the open connection of the BancoDeDados argument. Query
' methods bind only the identifiers that are not zero, so the text builder and this class must
' agree on which filters appear. Write methods take a command from the private builders at the end
' of the class, which declare every parameter, and then fill in the values from ServicoWebBO.
' SqlExceptions are rethrown as ExecuteSqlException carrying the command details, and readers are
' returned to the caller still open.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common

Public Class ServicoWebDALSqlServer
    Implements IServicoWebDAL

    ''' <summary>
    ''' Returns an open reader over the matching rows; a zero argument drops that filter, so a call
    ''' with both at zero binds no parameters. The caller owns the reader and has to close it, and
    ''' until then the connection cannot run another command unless multiple active result sets are
    ''' enabled on it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdServicoWeb As Int32 = 0, Optional ByVal IdCliente As Int32 = 0) As Data.Common.DbDataReader Implements IServicoWebDAL._consultar
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader

        ' The SQL text is built from IdServicoWeb and IdCliente, so the parameters below have
        ' to be added under the same zero tests or the text and the parameters will not match.
        SQL = ServicoWebDALSQL._consultarSQLSelect(IdServicoWeb, IdCliente)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        ' Example: IdServicoWeb 5 and IdCliente 0 bind only @IdServicoWeb, with the value 5.
        If IdServicoWeb <> 0 Then
            With cmd
                .Parameters.Add("@IdServicoWeb", SqlDbType.Int)
                .Parameters("@IdServicoWeb").Value = IdServicoWeb
            End With
        End If

        If IdCliente <> 0 Then
            With cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        ' A SqlException is wrapped in an ExecuteSqlException whose message
        ' ParaString.MergeSqlEParametro builds from the command and the error, with the original
        ' kept as the inner exception; other exceptions are thrown again.
        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Reads by identifier with SQL from _obterSQLSelect. As in _consultar, a zero identifier adds
    ''' no parameter, so the builder must also leave the filter out for zero. The reader is returned
    ''' open for the caller to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdServicoWeb As Integer) As Data.Common.DbDataReader Implements IServicoWebDAL._obter
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader

        SQL = ServicoWebDALSQL._obterSQLSelect(IdServicoWeb)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If IdServicoWeb <> 0 Then
            With cmd
                .Parameters.Add("@IdServicoWeb", SqlDbType.Int)
                .Parameters("@IdServicoWeb").Value = IdServicoWeb
            End With
        End If

        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Inserts with the command from _consultarComandoIncluir, whose four parameters already exist,
    ''' so only their values are set here. Text fields that are Nothing are sent as empty strings,
    ''' and zero identifiers are sent as database NULL; for example, a ServicoWebBO with IdCliente 0
    ''' and NmServicoWeb Nothing is stored with a NULL client and an empty name.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ServicoWebBO As ServicoWebBO) Implements IServicoWebDAL._incluir
        Dim cmd As DbCommand

        cmd = _consultarComandoIncluir(BDados.Conexao)

        With ServicoWebBO
            If Not .DsUrlServicoWeb Is Nothing Then
                cmd.Parameters("@DsUrlServicoWeb").Value = .DsUrlServicoWeb
            Else
                cmd.Parameters("@DsUrlServicoWeb").Value = String.Empty
            End If
            If .IdCliente <> 0 Then
                cmd.Parameters("@IdCliente").Value = .IdCliente
            Else
                cmd.Parameters("@IdCliente").Value = Convert.DBNull
            End If
            If .IdServicoWeb <> 0 Then
                cmd.Parameters("@IdServicoWeb").Value = .IdServicoWeb
            Else
                cmd.Parameters("@IdServicoWeb").Value = Convert.DBNull
            End If
            If Not .NmServicoWeb Is Nothing Then
                cmd.Parameters("@NmServicoWeb").Value = .NmServicoWeb
            Else
                cmd.Parameters("@NmServicoWeb").Value = String.Empty
            End If
        End With

        ' The row count from ExecuteNonQuery is not read, so an insert that changes no row still
        ' returns normally.
        Try
            cmd.ExecuteNonQuery()
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Sub

    ''' <summary>
    ''' Updates with the same value mapping as _incluir, on the command from
    ''' _consultarComandoAtualizar. A zero IdServicoWeb becomes NULL, so which rows match then
    ''' depends on the update text in ServicoWebDALSQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ServicoWebBO As ServicoWebBO) Implements IServicoWebDAL._alterar
        Dim cmd As DbCommand

        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With ServicoWebBO
            If Not .DsUrlServicoWeb Is Nothing Then
                cmd.Parameters("@DsUrlServicoWeb").Value = .DsUrlServicoWeb
            Else
                cmd.Parameters("@DsUrlServicoWeb").Value = String.Empty
            End If
            If .IdCliente <> 0 Then
                cmd.Parameters("@IdCliente").Value = .IdCliente
            Else
                cmd.Parameters("@IdCliente").Value = Convert.DBNull
            End If
            If .IdServicoWeb <> 0 Then
                cmd.Parameters("@IdServicoWeb").Value = .IdServicoWeb
            Else
                cmd.Parameters("@IdServicoWeb").Value = Convert.DBNull
            End If
            If Not .NmServicoWeb Is Nothing Then
                cmd.Parameters("@NmServicoWeb").Value = .NmServicoWeb
            Else
                cmd.Parameters("@NmServicoWeb").Value = String.Empty
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by identifier; the value is assigned here because _consultarComandoExcluir only
    ''' declares the parameter. Unlike the query methods, there is no zero test, so 0 is sent as the
    ''' value 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdServicoWeb As Integer) Implements IServicoWebDAL._excluir
        Dim cmd As DbCommand

        cmd = _consultarComandoExcluir(BDados.Conexao, IdServicoWeb)
        cmd.Parameters("@IdServicoWeb").Value = IdServicoWeb

        Try
            cmd.ExecuteNonQuery()
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the _existeSQLSelect lookup returns a non-empty first value. The scalar is
    ''' converted to String: with no row, ExecuteScalar gives Nothing, which Visual Basic treats as
    ''' equal to an empty string, so the result is False; a value such as 7 becomes "7" and gives
    ''' True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdServicoWeb As Integer) As Boolean Implements IServicoWebDAL._existe
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim resultado As String

        SQL = ServicoWebDALSQL._existeSQLSelect(IdServicoWeb)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If IdServicoWeb <> 0 Then
            With cmd
                .Parameters.Add("@IdServicoWeb", SqlDbType.Int)
                .Parameters("@IdServicoWeb").Value = IdServicoWeb
            End With
        End If

        Try
            resultado = cmd.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value of _consultarSQLSelectIdentificador, converted to Integer by Visual
    ''' Basic's implicit conversion from the Object that ExecuteScalar returns.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IServicoWebDAL._consultarIdentificador
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = ServicoWebDALSQL._consultarSQLSelectIdentificador
        cmd = New SqlCommand(SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Returns the first value of the _obterNoCheckSumSQLSelect query as an Integer, with a
    ''' database NULL mapped to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdServicoWeb As Integer) As Integer Implements IServicoWebDAL._obterNoCheckSum
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = ServicoWebDALSQL._obterNoCheckSumSQLSelect(IdServicoWeb)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If IdServicoWeb <> 0 Then
            With cmd
                .Parameters.Add("@IdServicoWeb", SqlDbType.Int)
                .Parameters("@IdServicoWeb").Value = IdServicoWeb
            End With
        End If

        Try
            ' The query runs once for the NULL test and again for the returned value. With no row,
            ' ExecuteScalar gives Nothing, which is not DBNull, and Nothing converts to 0, so a
            ' missing row also returns 0; a row holding 42 returns 42.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all four parameters declared and no values, so callers must
    ''' set every value before executing it. The last argument of each Add names the source column
    ''' that the parameter maps to.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = ServicoWebDALSQL._consultarSQLInsert
        cmd = New SqlCommand(SQL, conexao)
        ' With a declared VarChar size of 300, at most 300 characters of the URL are sent; the
        ' name is limited to 100 characters in the same way.
        cmd.Parameters.Add("@DsUrlServicoWeb", SqlDbType.VarChar, 300, "DsUrlServicoWeb")
        cmd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        cmd.Parameters.Add("@IdServicoWeb", SqlDbType.Int, 10, "IdServicoWeb")
        cmd.Parameters.Add("@NmServicoWeb", SqlDbType.VarChar, 100, "NmServicoWeb")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameters, types and sizes as the insert builder so that _alterar can
    ''' fill both commands with identical code; a change to one list has to be made in the other.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = ServicoWebDALSQL._consultarSQLUpdate
        cmd = New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@DsUrlServicoWeb", SqlDbType.VarChar, 300, "DsUrlServicoWeb")
        cmd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        cmd.Parameters.Add("@IdServicoWeb", SqlDbType.Int, 10, "IdServicoWeb")
        cmd.Parameters.Add("@NmServicoWeb", SqlDbType.VarChar, 100, "NmServicoWeb")
        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdServicoWeb As Integer) As DbCommand
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = ServicoWebDALSQL._consultarSQLDelete
        cmd = New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@IdServicoWeb", SqlDbType.Int, 10, "IdServicoWeb")
        Return cmd
    End Function

End Class
