' Reads and writes TituloEPatente rows in SQL Server, checks whether a code exists, fetches an
' identifier, and updates or validates stored checksums for a single row or the whole table. Each
' interface method takes its SQL text from TituloEPatenteDALSQL and builds a SqlCommand on
' BDados.Conexao, which must already be open for ExecuteReader, ExecuteScalar and ExecuteNonQuery
' to run. Insert, update, delete and checksum commands get their parameter collections from the
' private builders below, and the public method then fills in the values. A code of 0 is treated
' as absent: it adds no parameter in the query methods and is sent as NULL in insert, update and
' checksum commands. Each SqlException is wrapped in ExecuteSqlException, with the original kept
' as the inner exception.
Imports BriviLio.Valor.Comum.Conversor

Public Class TituloEPatenteDALSqlServer
    Implements ITituloEPatenteDAL

#Region " Métodos Públicos "

    Private Function _consultar(ByRef BDados As BancoDeDados,
                      Optional ByVal CdTituloEPatente As Int32 = 0) As Common.DbDataReader Implements ITituloEPatenteDAL._consultar
        Dim strSQL As String = TituloEPatenteDALSQL._consultarSQLSelect(CdTituloEPatente)
        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdTituloEPatente <> 0 Then
            With objCommand
                .Parameters.Add("@CdTituloEPatente", SqlDbType.Int)
                .Parameters("@CdTituloEPatente").Value = CdTituloEPatente
            End With
        End If

        Try
            Dim dr As SqlClient.SqlDataReader
            ' The reader is returned open and the caller must close it; until then it keeps the
            ' connection busy for other commands.
            dr = objCommand.ExecuteReader()
            Return dr
        Catch x As SqlClient.SqlException
            ' The message is built from the failing command and the exception, so the caller sees
            ' the statement and its parameters alongside the database error.
            Throw New ExecuteSqlException(objCommand.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same flow as _consultar but with the statement from _obterSQLSelect; code 0 again binds no
    ''' parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                      ByRef CdTituloEPatente As Int32) As Common.DbDataReader Implements ITituloEPatenteDAL._obter
        Dim strSQL As String = TituloEPatenteDALSQL._obterSQLSelect(CdTituloEPatente)
        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdTituloEPatente <> 0 Then
            With objCommand
                .Parameters.Add("@CdTituloEPatente", SqlDbType.Int)
                .Parameters("@CdTituloEPatente").Value = CdTituloEPatente
            End With
        End If

        Try
            Dim dr As SqlClient.SqlDataReader
            dr = objCommand.ExecuteReader()
            Return dr
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(objCommand.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses a command whose four parameters are pre-typed by _consultarComandoIncluir, so only
    ''' their values are set here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                   ByRef TituloEPatenteBO As TituloEPatenteBO) Implements ITituloEPatenteDAL._incluir
        Dim cmd As Common.DbCommand
        With BDados
            cmd = _consultarComandoIncluir(.Conexao)
        End With
        With TituloEPatenteBO
            ' A code of 0 is written as NULL and any other code is written as given; for example,
            ' 0 becomes NULL and 7 stays 7.
            If (.CdTituloEPatente <> 0) Then
                cmd.Parameters("@Cd_TituloEPatente").Value = .CdTituloEPatente
            Else
                cmd.Parameters("@Cd_TituloEPatente").Value = Convert.DBNull
            End If

            ' Only a DBNull value in IcSincronizado becomes NULL; any other value is passed as the
            ' bit parameter.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL; an empty string is sent as an empty string.
            If (.NmAbreviacaoTituloEPatente IsNot Nothing) Then
                cmd.Parameters("@Nm_AbreviacaoTituloEPatente").Value = .NmAbreviacaoTituloEPatente
            Else
                cmd.Parameters("@Nm_AbreviacaoTituloEPatente").Value = Convert.DBNull
            End If

            If (.NmTituloEPatente IsNot Nothing) Then
                cmd.Parameters("@Nm_TituloEPatente").Value = .NmTituloEPatente
            Else
                cmd.Parameters("@Nm_TituloEPatente").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the same four values with the same NULL rules as _incluir, but runs the update
    ''' statement built by _consultarComandoAtualizar.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                   ByRef TituloEPatenteBO As TituloEPatenteBO) Implements ITituloEPatenteDAL._alterar
        Dim cmd As Common.DbCommand
        With BDados
            cmd = _consultarComandoAtualizar(.Conexao)
        End With
        With TituloEPatenteBO
            If (.CdTituloEPatente <> 0) Then
                cmd.Parameters("@Cd_TituloEPatente").Value = .CdTituloEPatente
            Else
                cmd.Parameters("@Cd_TituloEPatente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NmAbreviacaoTituloEPatente IsNot Nothing) Then
                cmd.Parameters("@Nm_AbreviacaoTituloEPatente").Value = .NmAbreviacaoTituloEPatente
            Else
                cmd.Parameters("@Nm_AbreviacaoTituloEPatente").Value = Convert.DBNull
            End If

            If (.NmTituloEPatente IsNot Nothing) Then
                cmd.Parameters("@Nm_TituloEPatente").Value = .NmTituloEPatente
            Else
                cmd.Parameters("@Nm_TituloEPatente").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike insert and update, the code is bound directly, so 0 is sent as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                   ByRef CdTituloEPatente As Int32) Implements ITituloEPatenteDAL._excluir
        Dim cmd As Common.DbCommand
        With BDados
            cmd = _consultarComandoExcluir(.Conexao, CdTituloEPatente)
        End With
        cmd.Parameters("@Cd_TituloEPatente").Value = CdTituloEPatente
        Try
            cmd.ExecuteNonQuery()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the query yields a non-empty first value, and False otherwise.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdTituloEPatente As Int32) As Boolean Implements ITituloEPatenteDAL._existe
        Dim strSQL As String = TituloEPatenteDALSQL._existeSQLSelect(CdTituloEPatente)
        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim strRetorno As String
        If CdTituloEPatente <> 0 Then
            With objCommand
                .Parameters.Add("@CdTituloEPatente", SqlDbType.Int)
                .Parameters("@CdTituloEPatente").Value = CdTituloEPatente
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when there is no row; stored in a String, Nothing
            ' equals String.Empty under VB's = operator, so the result is False. A value of 5
            ' becomes "5" and gives True.
            strRetorno = objCommand.ExecuteScalar()
            If strRetorno = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(objCommand.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and returns its first column, implicitly converted to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITituloEPatenteDAL._consultarIdentificador

        Dim strSQL As String = TituloEPatenteDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the checksum query for the given code, or 0 when that value is
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTituloEPatente As Int32) As Integer Implements ITituloEPatenteDAL._obterNoCheckSum
        Dim strSQL As String = TituloEPatenteDALSQL._obterNoCheckSumSQLSelect(CdTituloEPatente)
        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdTituloEPatente <> 0 Then
            With objCommand
                .Parameters.Add("@CdTituloEPatente", SqlDbType.Int)
                .Parameters("@CdTituloEPatente").Value = CdTituloEPatente
            End With
        End If

        Try
            ' The query runs once to test for NULL and runs again on the next line to produce the
            ' returned value, so it executes twice for a non-NULL result.
            If IsDBNull(objCommand.ExecuteScalar()) Then Return 0

            Return objCommand.ExecuteScalar()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(objCommand.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds only the code, with 0 sent as NULL, and runs the row checksum update built by
    ''' _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TituloEPatenteBO As TituloEPatenteBO) Implements ITituloEPatenteDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand
        With BDados
            cmd = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With
        With TituloEPatenteBO
            If (.CdTituloEPatente <> 0) Then
                cmd.Parameters("@Cd_TituloEPatente").Value = .CdTituloEPatente
            Else
                cmd.Parameters("@Cd_TituloEPatente").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITituloEPatenteDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand
        With BDados
            cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query returns 0; for example, 0 gives True and 3 gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITituloEPatenteDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = TituloEPatenteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim resultado As Boolean = False

        Try

            ' The Object result is compared to 0 through late-bound VB conversion, so a numeric
            ' string such as "0" also counts as a match.
            If Cmd.ExecuteScalar() = 0 Then resultado = True

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(Cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Same rule as the table check, scoped to one code: a scalar of 0 gives True, and anything
    ''' else leaves resultado at its default of False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TituloEPatenteBO As TituloEPatenteBO) As Boolean Implements ITituloEPatenteDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = TituloEPatenteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim resultado As Boolean

        ' The size argument has no effect on the fixed-size Int type; the last argument sets
        ' SourceColumn, which only matters when the command is used with a data adapter.
        Cmd.Parameters.Add("@Cd_TituloEPatente", SqlDbType.Int, 10, "Cd_TituloEPatente")

        With TituloEPatenteBO
            If (.CdTituloEPatente <> 0) Then
                Cmd.Parameters("@Cd_TituloEPatente").Value = .CdTituloEPatente
            Else
                Cmd.Parameters("@Cd_TituloEPatente").Value = Convert.DBNull
            End If

        End With

        Try

            If Cmd.ExecuteScalar() = 0 Then resultado = True

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(Cmd.MergeSqlEParametro(x), x)
        Catch ex As Exception
            Throw ex
        End Try

        Return resultado

    End Function

#End Region

#Region " Métodos Privados"

    ''' <summary>
    ''' Returns an insert command whose parameters have types and sizes but no values; the caller
    ''' must assign every value before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLComando As String = TituloEPatenteDALSQL._consultarSQLInsert()
        Dim cmd = New SqlClient.SqlCommand(strSQLComando, conexao)
        With cmd
            .Parameters.Add("@Cd_TituloEPatente", SqlDbType.Int, 10, "Cd_TituloEPatente")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' For VarChar parameters, SqlParameter sends at most Size characters, so an
            ' abbreviation longer than 15 or a name longer than 50 is cut to that length.
            .Parameters.Add("@Nm_AbreviacaoTituloEPatente", SqlDbType.VarChar, 15, "Nm_AbreviacaoTituloEPatente")
            .Parameters.Add("@Nm_TituloEPatente", SqlDbType.VarChar, 50, "Nm_TituloEPatente")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, so _alterar can fill them with
    ''' identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLComando As String = TituloEPatenteDALSQL._consultarSQLUpdate()
        Dim cmd = New SqlClient.SqlCommand(strSQLComando, conexao)
        With cmd
            .Parameters.Add("@Cd_TituloEPatente", SqlDbType.Int, 10, "Cd_TituloEPatente")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_AbreviacaoTituloEPatente", SqlDbType.VarChar, 15, "Nm_AbreviacaoTituloEPatente")
            .Parameters.Add("@Nm_TituloEPatente", SqlDbType.VarChar, 50, "Nm_TituloEPatente")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the key parameter, and _excluir sets its value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdTituloEPatente As Int32) As Common.DbCommand
        Dim strSQLComando As String = TituloEPatenteDALSQL._consultarSQLDelete()
        Dim cmd = New SqlClient.SqlCommand(strSQLComando, conexao)
        With cmd
            .Parameters.Add("@Cd_TituloEPatente", SqlDbType.Int, 10, "Cd_TituloEPatente")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Prepares the per-row checksum update with the key parameter only.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLComando As String = TituloEPatenteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Cmd = New SqlClient.SqlCommand(strSQLComando, conexao)
        With Cmd
            .Parameters.Add("@Cd_TituloEPatente", SqlDbType.Int, 10, "Cd_TituloEPatente")
        End With
        Return Cmd
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update command, which has no parameters to declare.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLComando As String = TituloEPatenteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlClient.SqlCommand(strSQLComando, conexao)
    End Function

#End Region

End Class
