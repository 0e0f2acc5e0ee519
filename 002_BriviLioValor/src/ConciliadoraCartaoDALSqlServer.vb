''' <summary>
''' Provides the SQL Server data access for card reconcilers. Each contract method gets its
''' statement text from ConciliadoraCartaoDALSQL, builds a SqlCommand on the connection held by the
''' shared BancoDeDados, binds parameters and runs it. _consultar and _obter return an open data
''' reader, so the caller owns it and must close it before that connection runs another reader. The
''' insert, update and delete methods get commands from private factories that only declare typed
''' parameters, then fill those parameters from a ConciliadoraCartaoBO or a code. Each public method
''' wraps SqlException in ExecuteSqlException and rethrows any other exception unchanged.
''' </summary>
Public Class ConciliadoraCartaoDALSqlServer
    Implements IConciliadoraCartaoDAL

#Region "Métodos de acesso a dados"

    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal CdConciliadoraCartao as Integer = 0) as System.Data.Common.DbDataReader Implements IConciliadoraCartaoDAL._consultar

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._consultarSQLSelect(CdConciliadoraCartao)

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' The parameter exists only for non-zero codes. If the builder's text and this test
        ' disagree, SqlClient fails on a missing or extra parameter.
        If Not CdConciliadoraCartao = 0 Then
            With cmd
                .Parameters.Add("@CdConciliadoraCartao", SqlDbType.Int)
                .Parameters("@CdConciliadoraCartao").Value = CdConciliadoraCartao
            End With
        End If

        Try
            ' The reader is returned open and the command is not disposed here. The reader's
            ' lifetime belongs to the caller.
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' The message merges the statement text with its parameter values, and the original
            ' SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' This follows the same zero-means-unbound rule as _consultar but uses the builder's
    ''' single-record statement. The ByRef code is only read, never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdConciliadoraCartao as Integer) as System.Data.Common.DbDataReader Implements IConciliadoraCartaoDAL._obter

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._obterSQLSelect(CdConciliadoraCartao)

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If Not CdConciliadoraCartao = 0 Then
            With cmd
                .Parameters.Add("@CdConciliadoraCartao", SqlDbType.Int)
                .Parameters("@CdConciliadoraCartao").Value = CdConciliadoraCartao
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Copies the business object into the insert command's declared parameters, then executes it
    ''' on the shared connection.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ConciliadoraCartaoBO As ConciliadoraCartaoBO) Implements IConciliadoraCartaoDAL._incluir

        With BDados
            Dim cmd As Data.Common.DbCommand = _consultarComandoIncluir(.Conexao)
            With ConciliadoraCartaoBO

            ' The Integer code is tested as a Boolean, so any non-zero value counts as True. Code
            ' 7 is sent as 7, while code 0 is sent as SQL NULL.
            If .CdConciliadoraCartao Then
                cmd.Parameters("@Cd_ConciliadoraCartao").Value = .CdConciliadoraCartao
            Else
                cmd.Parameters("@Cd_ConciliadoraCartao").Value = Convert.DBNull
            End If

            ' A missing name is stored as an empty string rather than NULL, so the column receives
            ' '' when NmConciliadoraCartao is Nothing.
            If Not .NmConciliadoraCartao Is Nothing Then
                cmd.Parameters("@Nm_ConciliadoraCartao").Value = .NmConciliadoraCartao
            Else
                cmd.Parameters("@Nm_ConciliadoraCartao").Value = String.Empty
            End If

            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' The binding rules match _incluir: a zero code becomes NULL and a missing name becomes an
    ''' empty string, this time in the update statement.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ConciliadoraCartaoBO As ConciliadoraCartaoBO) Implements IConciliadoraCartaoDAL._alterar

         With BDados
            Dim cmd As Data.Common.DbCommand = _consultarComandoAtualizar(.Conexao)
            With ConciliadoraCartaoBO

            If .CdConciliadoraCartao Then
                cmd.Parameters("@Cd_ConciliadoraCartao").Value = .CdConciliadoraCartao
            Else
                cmd.Parameters("@Cd_ConciliadoraCartao").Value = Convert.DBNull
            End If

            If Not .NmConciliadoraCartao Is Nothing Then
                cmd.Parameters("@Nm_ConciliadoraCartao").Value = .NmConciliadoraCartao
            Else
                cmd.Parameters("@Nm_ConciliadoraCartao").Value = String.Empty
            End If

            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Binds the code into the parameter declared by _consultarComandoExcluir and runs the delete.
    ''' No rows are returned to the caller.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdConciliadoraCartao as Integer) Implements IConciliadoraCartaoDAL._excluir

        With BDados
            Dim cmd As Data.Common.DbCommand = _consultarComandoExcluir(.Conexao, CdConciliadoraCartao)
             With cmd
                 ' The factory only declares the parameter, so the value must be set here before
                 ' execution.
                 .Parameters("@Cd_ConciliadoraCartao").Value = CdConciliadoraCartao
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty text value. For a first column holding
    ''' 3, the string is "3", so the result is True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdConciliadoraCartao as Integer) as Boolean Implements IConciliadoraCartaoDAL._existe

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._existeSQLSelect(CdConciliadoraCartao)

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim Existe As String

        If Not CdConciliadoraCartao = 0 Then
            With cmd
                .Parameters.Add("@CdConciliadoraCartao", SqlDbType.Int)
                .Parameters("@CdConciliadoraCartao").Value = CdConciliadoraCartao
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when no row matches. In VB, Nothing compares equal to
            ' String.Empty, so no row gives False.
            Existe = cmd.ExecuteScalar
            If Not Existe = String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar value converted to
    ''' Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) as Integer Implements IConciliadoraCartaoDAL._consultarIdentificador

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._consultarSQLSelectIdentificador

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL,BDados.Conexao)

        Try
            Return cmd.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdConciliadoraCartao as Integer) as Integer Implements IConciliadoraCartaoDAL._obterNoCheckSum

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._obterNoCheckSumSQLSelect(CdConciliadoraCartao)

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If Not CdConciliadoraCartao = 0 Then
            With cmd
                .Parameters.Add("@CdConciliadoraCartao", SqlDbType.Int)
                .Parameters("@CdConciliadoraCartao").Value = CdConciliadoraCartao
            End With
        End If

        Try
            ' A NULL result, such as an aggregate over no rows, is returned as 0. Otherwise the
            ' scalar query runs again and that value is converted to Integer.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region

#Region "Métodos de acesso a dados (Privado)"

    ''' <summary>
    ''' Declares the insert parameters with their SQL types, sizes and source column names. The
    ''' values are assigned later by _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao as System.Data.Common.DbConnection) as System.Data.Common.DbCommand

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._consultarSQLInsert

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_ConciliadoraCartao", SqlDbType.Int, 10, "Cd_ConciliadoraCartao")
        ' The VarChar size of 40 makes SqlClient send at most 40 characters, so a longer name is
        ' cut to 40 when sent.
        cmd.Parameters.Add("@Nm_ConciliadoraCartao", SqlDbType.VarChar, 40, "Nm_ConciliadoraCartao")

        Return cmd
    
    End Function

    ''' <summary>
    ''' Declares the same two parameters as the insert factory, so _alterar can reuse the _incluir
    ''' binding code unchanged.
    ''' </summary>
    Private Function _consultarComandoAtualizar (ByRef conexao as System.Data.Common.DbConnection) as System.Data.Common.DbCommand

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._consultarSQLUpdate

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_ConciliadoraCartao", SqlDbType.Int, 10, "Cd_ConciliadoraCartao")
        cmd.Parameters.Add("@Nm_ConciliadoraCartao", SqlDbType.VarChar, 40, "Nm_ConciliadoraCartao")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares only the code parameter for the delete statement. _excluir assigns its value before
    ''' execution.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao as System.Data.Common.DbConnection, ByRef CdConciliadoraCartao as Integer) as System.Data.Common.DbCommand

        Dim SQL As String
        SQL = ConciliadoraCartaoDALSQL._consultarSQLDelete

        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_ConciliadoraCartao", SqlDbType.Int, 10, "Cd_ConciliadoraCartao")

        Return cmd

    End Function

#End Region

End Class
