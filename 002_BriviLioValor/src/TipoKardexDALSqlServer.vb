' Carries out SQL Server reads and writes for kardex-type records through the connection exposed
' by a BancoDeDados. SQL text comes from TipoKardexDALSQL and is run as a SqlCommand on
' BDados.Conexao. The listing query can also filter by description. The private builders declare
' parameters for insert, update and delete, and the interface methods set their values from a
' TipoKardexBO or a code before executing. Database errors surface as ExecuteSqlException wrapping
' the SqlException, and readers are returned still open.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class TipoKardexDALSqlServer

    Implements ITipoKardexDAL

    ''' <summary>
    ''' The code and description filters are each bound only when set. A code of 0 binds nothing,
    ''' and a description that is empty or all spaces binds nothing, though a non-blank description
    ''' is sent untrimmed. DsTipoKardex must not be Nothing, because Trim is called on it.
    ''' _consultarSQLSelect receives both values, so its text has to refer to exactly the parameters
    ''' bound here.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdTipoKardex As Integer = 0, Optional DsTipoKardex As String = "") As System.Data.Common.DbDataReader Implements ITipoKardexDAL._consultar

        Dim sqlString = TipoKardexDALSQL._consultarSQLSelect(CdTipoKardex, DsTipoKardex)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoKardex <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoKardex", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        If DsTipoKardex.Trim <> "" Then
            With sqlComando
                ' No size is given, so SqlClient takes the length from the value assigned.
                .Parameters.Add("@DsTipoKardex", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoKardex").Value = DsTipoKardex
            End With
        End If

        ' The reader is returned open, and closing it is the caller's job. Until it is closed, the
        ' connection stays busy for other commands unless multiple active result sets are enabled.
        Try
            Dim dataReader As System.Data.SqlClient.SqlDataReader
            dataReader = sqlComando.ExecuteReader
            Return dataReader
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' Reads a single record. The code parameter is added only when nonzero, in step with the text
    ''' that _obterSQLSelect builds from the same value.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) As System.Data.Common.DbDataReader Implements ITipoKardexDAL._obter

        Dim sqlString = TipoKardexDALSQL._obterSQLSelect(CdTipoKardex)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoKardex <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoKardex", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        Try
            Dim dataReader As System.Data.SqlClient.SqlDataReader
            dataReader = sqlComando.ExecuteReader
            Return dataReader
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' Fills the insert command's three declared parameters from the business object. A missing or
    ''' misspelled parameter name makes the indexer throw before execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoKardexBO As TipoKardexBO) Implements ITipoKardexDAL._incluir

        Dim sqlComando = _consultarComandoIncluir(BDados.Conexao)
        With TipoKardexBO
            ' A code equal to Nothing (0 if numeric) goes to the database as NULL.
            If .CdTipoKardex <> Nothing Then
                sqlComando.Parameters("@Cd_TipoKardex").Value = .CdTipoKardex
            Else
                sqlComando.Parameters("@Cd_TipoKardex").Value = Convert.DBNull
            End If

            If .DsTipoKardex IsNot Nothing Then
                sqlComando.Parameters("@Ds_TipoKardex").Value = .DsTipoKardex
            Else
                sqlComando.Parameters("@Ds_TipoKardex").Value = Convert.DBNull
            End If

            ' Only an actual DBNull is passed on as DBNull; any other value, including Nothing, is
            ' assigned as it stands.
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors _incluir over the update command. The code travels inside TipoKardexBO along with
    ''' the other fields, so it has to be set there before the call.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoKardexBO As TipoKardexBO) Implements ITipoKardexDAL._alterar

        Dim sqlComando = _consultarComandoAtualizar(BDados.Conexao)
        With TipoKardexBO
            If .CdTipoKardex <> Nothing Then
                sqlComando.Parameters("@Cd_TipoKardex").Value = .CdTipoKardex
            Else
                sqlComando.Parameters("@Cd_TipoKardex").Value = Convert.DBNull
            End If

            If .DsTipoKardex IsNot Nothing Then
                sqlComando.Parameters("@Ds_TipoKardex").Value = .DsTipoKardex
            Else
                sqlComando.Parameters("@Ds_TipoKardex").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) Implements ITipoKardexDAL._excluir

        Dim sqlComando = _consultarComandoExcluir(BDados.Conexao, CdTipoKardex)
        sqlComando.Parameters("@Cd_TipoKardex").Value = CdTipoKardex
        Try
            sqlComando.ExecuteNonQuery()
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) As Boolean Implements ITipoKardexDAL._existe

        Dim sqlString = TipoKardexDALSQL._existeSQLSelect(CdTipoKardex)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoKardex <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoKardex", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        ' A missing row makes ExecuteScalar return Nothing, which converts to a Nothing string
        ' equal to String.Empty, so the result is False. Any first value that converts to
        ' non-empty text gives True, and a DBNull value raises InvalidCastException on conversion.
        Dim retorno As String
        Try
            retorno = sqlComando.ExecuteScalar

            If retorno <> String.Empty Then Return True
            Return False

        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' An empty scalar converts to 0, while a DBNull scalar fails the Integer conversion and is
    ''' rethrown.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoKardexDAL._consultarIdentificador

        Dim sqlString = TipoKardexDALSQL._consultarSQLSelectIdentificador()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        Try
            Return CType(sqlComando.ExecuteScalar, Integer)
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) As Integer Implements ITipoKardexDAL._obterNoCheckSum

        Dim sqlString = TipoKardexDALSQL._obterNoCheckSumSQLSelect(CdTipoKardex)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoKardex <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoKardex", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        ' The query is executed once to test for DBNull, which returns 0, and again to read the
        ' value. Example: no matching row gives Nothing, which is not DBNull, and CType(Nothing,
        ' Integer) is 0.
        Try
            If IsDBNull(sqlComando.ExecuteScalar) Then
                Return 0
            End If
            Return CType(sqlComando.ExecuteScalar, Integer)
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' Creates the insert command with declared, valueless parameters. Size 30 sets the
    ''' description's VarChar length, and the sizes on Int and Bit are ignored because those types
    ''' are fixed-length. Source-column names only matter for data-adapter use.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlString = TipoKardexDALSQL._consultarSQLInsert()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, conexao)
        With sqlComando
            .Parameters.Add("@Cd_TipoKardex", System.Data.SqlDbType.Int, 10, "Cd_TipoKardex")
            .Parameters.Add("@Ds_TipoKardex", System.Data.SqlDbType.VarChar, 30, "Ds_TipoKardex")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return sqlComando

    End Function

    ''' <summary>
    ''' Uses the same parameter set as the insert builder with the update text. _alterar assigns
    ''' values by these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlString = TipoKardexDALSQL._consultarSQLUpdate()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, conexao)
        With sqlComando
            .Parameters.Add("@Cd_TipoKardex", System.Data.SqlDbType.Int, 10, "Cd_TipoKardex")
            .Parameters.Add("@Ds_TipoKardex", System.Data.SqlDbType.VarChar, 30, "Ds_TipoKardex")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return sqlComando

    End Function

    ''' <summary>
    ''' Declares only the code parameter, leaving its value for _excluir to assign.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoKardex As Integer) As System.Data.Common.DbCommand

        Dim sqlString = TipoKardexDALSQL._consultarSQLDelete()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, conexao)
        With sqlComando
            .Parameters.Add("@Cd_TipoKardex", System.Data.SqlDbType.Int, 10, "Cd_TipoKardex")
        End With
        Return sqlComando

    End Function

End Class
