' Implements IParametroLmcDAL against SQL Server. Each public method takes its SQL text from
' ParametroLmcDALSQL, builds a SqlCommand on the caller's BDados.Conexao, binds the key values
' CdPessoaUsuaria and CdProduto (and, for writes, the other ParametroLmcBO fields), and runs it.
' Query methods return a reader or a scalar. Write methods get their commands from the private
' factory methods at the end of the class; those factories only declare parameters and leave the
' values to the caller. The connection is never opened or closed here, so callers must open it
' first and close any returned reader themselves. Every SqlException is rethrown as
' ExecuteSqlException, with message text merged from the command and the error and the original
' kept as the inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

Public Class ParametroLmcDALSqlServer
    Implements IParametroLmcDAL
#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns a live data reader over the rows chosen by _consultarSQLSelect. A key left at its
    ''' default of 0 is not bound as a parameter. The caller owns the reader and must close it
    ''' before reusing the connection for another command.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0) As Data.Common.DbDataReader Implements IParametroLmcDAL._consultar

        Dim sql As String

        sql = ParametroLmcDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' For an Integer, Nothing is 0, so @CdPessoaUsuaria is bound only for a nonzero code. The
        ' SQL builder receives the same value, so any change to this test must match how that
        ' builder decides whether to reference the parameter. For example, CdPessoaUsuaria = 0 and
        ' CdProduto = 7 binds only @CdProduto = 7.
        If Not CdPessoaUsuaria = Nothing Then

            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With

        End If
        If Not CdProduto = Nothing Then

            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With

        End If

        Try


            Return cmd.ExecuteReader

        Catch ex As SqlException
            ' Wraps the database error with text built from both the command and the exception,
            ' keeping the original as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Uses the same zero-means-unbound key rule as _consultar, but with the SQL from
    ''' _obterSQLSelect. The keys are passed ByRef yet never reassigned here.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As System.Data.Common.DbDataReader Implements IParametroLmcDAL._obter
        Dim sql As String

        sql = ParametroLmcDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then

            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With

        End If
        If Not CdProduto = Nothing Then

            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With

        End If

        Try


            Return cmd.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO) Implements IParametroLmcDAL._incluir


        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)


        With ParametroLmcBO

            ' A code of 0 is written as SQL NULL, not as 0. For example, CdProduto = 0 sends NULL
            ' for @Cd_Produto.
            If Not .CdPessoaUsuaria = Nothing Then

                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If
            If Not .CdProduto = Nothing Then

                cmd.Parameters("@Cd_Produto").Value = .CdProduto

            Else

                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull

            End If
            ' Only a missing observation becomes NULL; an empty string is still sent as an empty
            ' value.
            If .DsObservacao Is Nothing = False Then

                cmd.Parameters("@Ds_Observacao").Value = .DsObservacao

            Else

                cmd.Parameters("@Ds_Observacao").Value = Convert.DBNull

            End If
            ' IcSincronizado is sent as NULL only when it already holds DBNull; any other value is
            ' passed through unchanged.
            If IsDBNull(.IcSincronizado) = False Then

                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado

            Else

                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            End If

        End With

        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub
    ''' <summary>
    ''' Uses the same value mapping as _incluir: zero codes and a missing observation become NULL.
    ''' Which row changes is decided by the SQL text from _consultarSQLUpdate.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO) Implements IParametroLmcDAL._alterar

        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroLmcBO

            If Not .CdPessoaUsuaria = Nothing Then

                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If
            If Not .CdProduto = Nothing Then

                cmd.Parameters("@Cd_Produto").Value = .CdProduto

            Else

                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull

            End If
            If .DsObservacao Is Nothing = False Then

                cmd.Parameters("@Ds_Observacao").Value = .DsObservacao

            Else

                cmd.Parameters("@Ds_Observacao").Value = Convert.DBNull

            End If
            If IsDBNull(.IcSincronizado) = False Then

                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado

            Else

                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            End If

        End With

        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Deletes by the two codes. Unlike the insert and update, the values are bound as given, so a
    ''' code of 0 is sent as 0, not NULL.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IParametroLmcDAL._excluir

        Dim cmd As System.Data.Common.DbCommand
        ' The codes reach the command only through the two assignments that follow this call.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto)

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_Produto").Value = CdProduto

        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Reports whether _existeSQLSelect yields a value. ExecuteScalar returns the first column of
    ''' the first row, and that value is converted to a String here.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IParametroLmcDAL._existe
        Dim sql As String

        sql = ParametroLmcDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then

            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With

        End If
        If Not CdProduto = Nothing Then

            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With

        End If

        Dim r As String

        Try

            r = cmd.ExecuteScalar

            ' When no row matches, ExecuteScalar returns Nothing, which VB compares as equal to
            ' String.Empty, so the result is False. A first column holding 1 becomes "1" and gives
            ' True; a column holding an empty string gives False.
            If r <> String.Empty Then

                Return True

            Else

                Return False

            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador, implicitly converted to Integer;
    ''' no keys are bound.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroLmcDAL._consultarIdentificador

        Dim sql As String = ParametroLmcDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try

            Return cmd.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the integer scalar from _obterNoCheckSumSQLSelect, using the same zero-means-unbound
    ''' key rule as _consultar.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IParametroLmcDAL._obterNoCheckSum
        Dim sql As String

        sql = ParametroLmcDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then

            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With

        End If
        If Not CdProduto = Nothing Then

            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With

        End If

        Try

            ' The first execution only tests for DBNull and returns 0 in that case. Otherwise the
            ' query runs a second time, and that second result is the one returned.
            If IsDBNull(cmd.ExecuteScalar) = True Then

                Return 0

            End If

            Return cmd.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the command from _obterComandoCheckSumDeRegistroPAF for the row named by the two codes
    ''' of ParametroLmcBO, with zero codes sent as NULL. No other field of the object is read.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO) Implements IParametroLmcDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ParametroLmcBO

            If Not .CdPessoaUsuaria = Nothing Then

                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdProduto = Nothing Then

                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the command built from _selectUpDateCheckSumDeTabelaPAFSQL, which takes no parameters.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IParametroLmcDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0. For
    ''' example, a result of 2 gives False.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IParametroLmcDAL._validarCheckSumDeTabelaPAF
        Dim sql As String

        sql = ParametroLmcDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim vretorno As Boolean = False

        Try

            If cmd.ExecuteScalar = 0 Then
                vretorno = True

            End If
            Return vretorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Per-row counterpart of the table check. It binds the two codes from ParametroLmcBO (zero
    ''' codes as NULL) and returns True only for a scalar of 0.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO) As Boolean Implements IParametroLmcDAL._validarCheckSumDeRegistroPAF
        Dim sql As String

        sql = ParametroLmcDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' Starts as False by default, so any nonzero scalar leaves the result False.
        Dim vretorno As Boolean

        ' Parameters are declared inline here, not through a factory method. They use the
        ' underscore names that the SQL from _selectValidarCheckSumDeRegistroPAFSQL must contain.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        With ParametroLmcBO

            If Not .CdPessoaUsuaria = Nothing Then

                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdProduto = Nothing Then

                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

        End With

        Try

            If cmd.ExecuteScalar = 0 Then
                vretorno = True

            End If
            Return vretorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Builds the insert command with all four parameters declared but no values set. _incluir
    ''' assigns each value by name, so a name changed here must also change there and in the SQL
    ''' text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = ParametroLmcDALSQL._consultarSQLInsert

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 250, "Ds_Observacao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")


        Return cmd

    End Function
    ''' <summary>
    ''' Declares the same four parameters as the insert command, for _alterar to fill by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = ParametroLmcDALSQL._consultarSQLUpdate

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 250, "Ds_Observacao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd

    End Function
    ''' <summary>
    ''' Declares only the two key parameters; _excluir assigns their values after this method
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Common.DbCommand

        Dim sql As String = ParametroLmcDALSQL._consultarSQLDelete

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the two key parameters for the per-row SQL; _atualizarCheckSumDeRegistroPAF fills
    ''' them by name.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = ParametroLmcDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return cmd

    End Function

    ''' <summary>
    ''' Returns a command with no parameters, since its SQL needs no values from the caller.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = ParametroLmcDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Return New SqlClient.SqlCommand(sql, conexao)

    End Function

#End Region
End Class
