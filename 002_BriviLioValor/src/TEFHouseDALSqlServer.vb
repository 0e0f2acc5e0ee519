' Reads and writes TefHouse rows in SQL Server through the BancoDeDados connection. Every
' statement's text comes from TEFHouseDALSQL, and this class only supplies the parameters. Insert
' and update follow one pattern: a private builder creates the command with parameters mapped to
' the Nm_TefHouse and Cd_TefHouse columns, then the public method copies values from a TEFHouseBO
' and runs it. Query methods add a parameter only when the matching filter is non-blank or
' non-zero. Each method turns a SqlException into an ExecuteSqlException whose message merges the
' command with its parameters, and keeps the original as the inner exception.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data

Imports BriviLio.Valor.Comum.Conversor


Public Class TEFHouseDALSqlServer
    Implements ITEFHouseDAL


    ''' <summary>
    ''' The fourth argument of each Parameters.Add sets a source column, which only matters when a
    ''' data adapter fills values from a row; _incluir and _alterar assign the values themselves.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = TEFHouseDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sql, conexao)

        ' The names @Nm_TefHouse and @Cd_TefHouse must match both the placeholders in the insert
        ' SQL and the lookups in _incluir. The query methods use @NmTefHouse and @CdTefHouse
        ' without the underscore instead.
        cmd.Parameters.Add("@Nm_TefHouse", SqlDbType.VarChar, 30, "Nm_TefHouse")

        cmd.Parameters.Add("@Cd_TefHouse", SqlDbType.Int, 10, "Cd_TefHouse")

        Return cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = TEFHouseDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Nm_TefHouse", SqlDbType.VarChar, 30, "Nm_TefHouse")

        cmd.Parameters.Add("@Cd_TefHouse", SqlDbType.Int, 10, "Cd_TefHouse")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTefHouse As Integer) As DbCommand

        Dim sql As String = TEFHouseDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_TefHouse", SqlDbType.Int, 10, "Cd_TefHouse")

        Return cmd
    End Function


    ''' <summary>
    ''' A blank name and a code of 0 each mean no filter on that field. The returned reader is still
    ''' open on BDados.Conexao, so the caller owns it and must close it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmTefHouse As String = "", Optional ByVal CdTefHouse As Integer = 0) As DbDataReader Implements ITEFHouseDAL._consultar

        Dim sql As String = TEFHouseDALSQL._consultarSQLSelect(NmTefHouse, CdTefHouse)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Because of Trim, a name of only spaces adds no parameter. This test and the one below
        ' must agree with the placeholders that _consultarSQLSelect writes for the same arguments,
        ' or execution fails on a placeholder that has no parameter.
        If NmTefHouse.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmTefHouse", SqlDbType.VarChar)
                .Parameters("@NmTefHouse").Value = NmTefHouse
            End With
        End If

        If CdTefHouse <> 0 Then
            With cmd
                .Parameters.Add("@CdTefHouse", SqlDbType.Int)
                .Parameters("@CdTefHouse").Value = CdTefHouse
            End With
        End If


        Try

            Dim dp As SqlDataReader
            dp = cmd.ExecuteReader()
            Return dp

        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) As DbDataReader Implements ITEFHouseDAL._obter

        Dim sql As String = TEFHouseDALSQL._obterSQLSelect(CdTefHouse)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdTefHouse <> 0 Then
            With cmd
                .Parameters.Add("@CdTefHouse", SqlDbType.Int)
                .Parameters("@CdTefHouse").Value = CdTefHouse
            End With
        End If

        Try

            Dim dp As SqlDataReader
            dp = cmd.ExecuteReader()
            Return dp

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TEFHouseBO As TEFHouseBO) Implements ITEFHouseDAL._incluir

        Dim cmd As DbCommand
        With BDados
            cmd = _consultarComandoIncluir(.Conexao)
        End With


        ' A missing name is stored as an empty string, not NULL, while a code of 0 is sent as
        ' NULL. For example, a BO with NmTefHouse = Nothing and CdTefHouse = 0 inserts Nm_TefHouse
        ' '' and Cd_TefHouse NULL.
        With TEFHouseBO
            If Not IsNothing(.NmTefHouse) Then
                cmd.Parameters("@Nm_TefHouse").Value = .NmTefHouse
            Else
                cmd.Parameters("@Nm_TefHouse").Value = String.Empty
            End If

            If .CdTefHouse <> 0 Then
                cmd.Parameters("@Cd_TefHouse").Value = .CdTefHouse
            Else
                cmd.Parameters("@Cd_TefHouse").Value = Convert.DBNull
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

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TEFHouseBO As TEFHouseBO) Implements ITEFHouseDAL._alterar

        Dim cmd As DbCommand

        With BDados
            cmd = _consultarComandoAtualizar(.Conexao)
        End With


        ' Uses the same mapping as _incluir, so a BO whose code is 0 binds @Cd_TefHouse to NULL in
        ' the update.
        With TEFHouseBO
            If Not IsNothing(.NmTefHouse) Then
                cmd.Parameters("@Nm_TefHouse").Value = .NmTefHouse
            Else
                cmd.Parameters("@Nm_TefHouse").Value = String.Empty
            End If

            If .CdTefHouse <> 0 Then
                cmd.Parameters("@Cd_TefHouse").Value = .CdTefHouse
            Else
                cmd.Parameters("@Cd_TefHouse").Value = Convert.DBNull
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

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) Implements ITEFHouseDAL._excluir

        Dim cmd As DbCommand
        With BDados
            cmd = _consultarComandoExcluir(.Conexao, CdTefHouse)
        End With

        cmd.Parameters("@Cd_TefHouse").Value = CdTefHouse

        Try

            cmd.ExecuteNonQuery()

        Catch ex As SqlException


            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) As Boolean Implements ITEFHouseDAL._existe

        Dim sql As String = TEFHouseDALSQL._existeSQLSelect(CdTefHouse)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdTefHouse <> 0 Then
            With cmd
                .Parameters.Add("@CdTefHouse", SqlDbType.Int)
                .Parameters("@CdTefHouse").Value = CdTefHouse
            End With
        End If
        Dim dp As String
        Try

            ' ExecuteScalar returns Nothing when the query yields no rows, and CStr(Nothing) is an
            ' empty string, so no row gives False. A first value such as 1 becomes "1" and gives
            ' True.
            dp = CStr(cmd.ExecuteScalar())


            If dp = String.Empty Then
                Return False
            Else
                Return True
            End If

        Catch ex As Data.SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITEFHouseDAL._consultarIdentificador
        Dim sql As String = TEFHouseDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try

            ' CInt(Nothing) is 0, so a query returning no rows yields 0 rather than an exception.
            Return CInt(cmd.ExecuteScalar())

        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) As Integer Implements ITEFHouseDAL._obterNoCheckSum
        Dim sql As String = TEFHouseDALSQL._obterNoCheckSumSQLSelect(CdTefHouse)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdTefHouse <> 0 Then
            With cmd
                .Parameters.Add("@CdTefHouse", SqlDbType.Int)
                .Parameters("@CdTefHouse").Value = CdTefHouse
            End With
        End If
        Try

            ' The query runs once for the DBNull test and again to read the value. A NULL first
            ' column returns 0 here. With no rows ExecuteScalar returns Nothing, which is not
            ' DBNull, and CInt(Nothing) then also gives 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar())
            End If

        Catch ex As Data.SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception

            Throw ex

        End Try
    End Function
End Class
