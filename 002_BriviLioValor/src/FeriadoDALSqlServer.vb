' Gives SQL Server data access for holiday records keyed by date, and also maintains PAF checksums
' at the record and table level. Every operation follows the same steps: get the SQL text from
' FeriadoDALSQL, build a SqlCommand on the caller's BancoDeDados connection, bind the date and
' other values, and execute. Insert, update, delete and the checksum update get commands with
' their parameters already declared from private builder methods. The query methods add the single
' "@DtFeriado" parameter inline. A SqlException is wrapped in ExecuteSqlException, with a message
' built from the failing command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class FeriadoDALSqlServer
    Implements IFeriadoDAL

#Region " Métodos Públicos "

    Private Function _consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal DtFeriado As Date = Nothing) As System.Data.Common.DbDataReader Implements IFeriadoDAL._consultar

        ' The SQL text gets the date too, so the statement and the parameter binding below both
        ' depend on whether a date was given.
        Dim sqlStr As String = FeriadoDALSQL._consultarSQLSelect(DtFeriado)
        Dim sqlCmd As SqlCommand = New SqlCommand(sqlStr, BDados.Conexao)

        With sqlCmd
            ' The parameter name "@DtFeriado" must match the placeholder in the generated SQL. It
            ' differs from "@Dt_Feriado", which the insert, update and delete commands use.
            If DtFeriado <> Nothing Then
                .Parameters.Add("@DtFeriado", SqlDbType.DateTime)
                .Parameters("@DtFeriado").Value = DtFeriado
            End If

        End With

        Try
            Return sqlCmd.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same flow as _consultar, but the date is required by signature. Passing the default date
    ''' still skips the parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef DtFeriado As Date) As System.Data.Common.DbDataReader Implements IFeriadoDAL._obter


        Dim sqlStr As String = FeriadoDALSQL._obterSQLSelect(DtFeriado)
        Dim sqlCmd As SqlCommand = New SqlCommand(sqlStr, BDados.Conexao)

        With sqlCmd
            If DtFeriado <> Nothing Then
                .Parameters.Add("@DtFeriado", SqlDbType.DateTime)
                .Parameters("@DtFeriado").Value = DtFeriado
            End If

        End With

        Try
            Return sqlCmd.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The builder has already declared the three parameters with their SQL types. This method only
    ''' fills values by name, so the names here must match those in _consultarComandoIncluir.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef FeriadoBO As FeriadoBO) Implements IFeriadoDAL._incluir

        Dim sqlCmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With FeriadoBO

            ' A missing description is stored as database NULL rather than an empty string.
            If Not .DsFeriado Is Nothing Then
                sqlCmd.Parameters("@Ds_Feriado").Value = .DsFeriado
            Else
                sqlCmd.Parameters("@Ds_Feriado").Value = Convert.DBNull
            End If
            ' The default Date value is treated as "no date" and written as NULL instead of
            ' 01/01/0001.
            If .DtFeriado <> Nothing Then
                sqlCmd.Parameters("@Dt_Feriado").Value = .DtFeriado
            Else
                sqlCmd.Parameters("@Dt_Feriado").Value = Convert.DBNull
            End If
            ' The flag is sent as NULL only when it already holds DBNull. Any other value is
            ' passed through to the Bit parameter.
            If Not IsDBNull(.IcSincronizado) Then
                sqlCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            sqlCmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir, with the update text from FeriadoDALSQL. Which row
    ''' is changed depends on how that text uses the bound parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef FeriadoBO As FeriadoBO) Implements IFeriadoDAL._alterar

        Dim sqlCmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With FeriadoBO

            If Not .DsFeriado Is Nothing Then
                sqlCmd.Parameters("@Ds_Feriado").Value = .DsFeriado
            Else
                sqlCmd.Parameters("@Ds_Feriado").Value = Convert.DBNull
            End If
            If .DtFeriado <> Nothing Then
                sqlCmd.Parameters("@Dt_Feriado").Value = .DtFeriado
            Else
                sqlCmd.Parameters("@Dt_Feriado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            sqlCmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Unlike insert and update, the date is bound as is, with no NULL substitution for the default
    ''' date.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                              ByRef DtFeriado As Date) Implements IFeriadoDAL._excluir

        ' The builder takes DtFeriado but only declares the parameter, so the value is set on the
        ' next lines.
        Dim sqlCmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, DtFeriado)

        With sqlCmd

            .Parameters("@Dt_Feriado").Value = DtFeriado

        End With

        Try
            sqlCmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the scalar result converts to a non-empty string. For example, a returned
    ''' "1" gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef DtFeriado As Date) As Boolean Implements IFeriadoDAL._existe

        Dim strSql As String = FeriadoDALSQL._existeSQLSelect(DtFeriado)
        Dim sqlCmd As SqlCommand = New SqlCommand(strSql, BDados.Conexao)
        With sqlCmd
            If DtFeriado <> Nothing Then
                .Parameters.Add("@DtFeriado", SqlDbType.DateTime)
                .Parameters("@DtFeriado").Value = DtFeriado
            End If
        End With

        Dim resultado As String
        Try
            ' If no row comes back, the scalar is Nothing. VB string comparison treats that like
            ' an empty string, so the method returns False.
            resultado = sqlCmd.ExecuteScalar()
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The scalar object is converted implicitly to Integer. If no row comes back, the result is
    ''' Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFeriadoDAL._consultarIdentificador

        Dim sqlStr As String = FeriadoDALSQL._consultarSQLSelectIdentificador()
        Dim sqlCmd As SqlCommand = New SqlCommand(sqlStr, BDados.Conexao)

        Try
            Return sqlCmd.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the stored checksum value is NULL. Otherwise it returns the value as an
    ''' Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef DtFeriado As Date) As Integer Implements IFeriadoDAL._obterNoCheckSum

        Dim sqlStr As String = FeriadoDALSQL._obterNoCheckSumSQLSelect(DtFeriado)
        Dim sqlCmd As New SqlCommand(sqlStr, BDados.Conexao)
        With sqlCmd
            If DtFeriado <> Nothing Then
                .Parameters.Add("@DtFeriado", SqlDbType.DateTime)
                .Parameters("@DtFeriado").Value = DtFeriado
            End If
        End With

        Try
            ' The query runs twice: once to test for DBNull and again to fetch the value returned.
            ' That means two round trips, and both read the current data.
            If IsDBNull(sqlCmd.ExecuteScalar()) Then
                Return 0
            End If
            Return sqlCmd.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "Métodos para PAF-ECF"

    ''' <summary>
    ''' Runs the record checksum update for the holiday with this date. A default date is bound as
    ''' NULL, so the matching depends on how the SQL handles NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FeriadoBO As FeriadoBO) Implements IFeriadoDAL._atualizarCheckSumDeRegistroPAF

        Dim sqlCmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With FeriadoBO
            If .DtFeriado <> Nothing Then
                sqlCmd.Parameters("@Dt_Feriado").Value = .DtFeriado
            Else
                sqlCmd.Parameters("@Dt_Feriado").Value = Convert.DBNull
            End If
        End With

        Try
            sqlCmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Takes no parameters; the whole statement comes from FeriadoDALSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFeriadoDAL._atualizarCheckSumDeTabelaPAF

        Dim sqlCmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            sqlCmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The table is considered valid only when the scalar equals 0. Any non-zero result gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFeriadoDAL._validarCheckSumDeTabelaPAF

        Dim strSql As String = FeriadoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlCmd As SqlCommand = New SqlCommand(strSql, BDados.Conexao)
        Dim Resultado As Boolean = False
        Try
            If sqlCmd.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same zero-means-valid rule as the table check, applied to one record selected by the
    ''' holiday's date.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FeriadoBO As FeriadoBO) As Boolean Implements IFeriadoDAL._validarCheckSumDeRegistroPAF

        Dim strSql As String = FeriadoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim sqlCmd As SqlCommand = New SqlCommand(strSql, BDados.Conexao)
        ' Declared here rather than in a builder. The sourceColumn argument only matters to data
        ' adapters, since the value is set directly below.
        sqlCmd.Parameters.Add("@Dt_Feriado", SqlDbType.DateTime, 10, "Dt_Feriado")
        With FeriadoBO
            If .DtFeriado <> Nothing Then
                sqlCmd.Parameters("@Dt_Feriado").Value = .DtFeriado
            Else
                sqlCmd.Parameters("@Dt_Feriado").Value = Convert.DBNull
            End If
        End With

        ' The Boolean starts as False, so only a zero result sets it to True.
        Dim Resultado As Boolean
        Try
            If sqlCmd.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Returns a SqlCommand typed as DbCommand, with parameters declared but no values. Callers
    ''' look the parameters up by these exact names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = FeriadoDALSQL._consultarSQLInsert()

        Dim sqlComCon As SqlCommand = New SqlCommand(strSQL, conexao)
        With sqlComCon
            ' The description parameter is declared VarChar of size 30.
            .Parameters.Add("@Ds_Feriado", SqlDbType.VarChar, 30, "Ds_Feriado")
            .Parameters.Add("@Dt_Feriado", SqlDbType.DateTime, 10, "Dt_Feriado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return sqlComCon

    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert builder, so _alterar can fill them with the
    ''' same code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = FeriadoDALSQL._consultarSQLUpdate()

        Dim sqlComCon As SqlCommand = New SqlCommand(strSQL, conexao)
        With sqlComCon

            .Parameters.Add("@Ds_Feriado", SqlDbType.VarChar, 30, "Ds_Feriado")
            .Parameters.Add("@Dt_Feriado", SqlDbType.DateTime, 10, "Dt_Feriado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return sqlComCon

    End Function

    ''' <summary>
    ''' The DtFeriado argument is not used here. The value is assigned by _excluir after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef DtFeriado As Date) As System.Data.Common.DbCommand

        Dim strSQL As String = FeriadoDALSQL._consultarSQLDelete()

        Dim sqlComCon As SqlCommand = New SqlCommand(strSQL, conexao)
        With sqlComCon

            .Parameters.Add("@Dt_Feriado", SqlDbType.DateTime, 10, "Dt_Feriado")

        End With

        Return sqlComCon

    End Function

#Region "Métodos para PAF-ECF"

    ''' <summary>
    ''' Declares only the date parameter for the record checksum update.
    ''' _atualizarCheckSumDeRegistroPAF fills it in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = FeriadoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim sqlComCon As SqlCommand = New SqlCommand(strSQL, conexao)
        With sqlComCon

            .Parameters.Add("@Dt_Feriado", SqlDbType.DateTime, 10, "Dt_Feriado")

        End With

        Return sqlComCon

    End Function

    ''' <summary>
    ''' The table checksum update has no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = FeriadoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlCommand(strSQL, conexao)

    End Function

#End Region

#End Region

End Class
