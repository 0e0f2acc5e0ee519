' Implements IAdministradoraTerminalDAL against SQL Server for records keyed by two integer codes,
' the administradora terminal code and the pessoa usuaria code. The SQL text comes from
' AdministradoraTerminalDALSQL; this class binds the parameters and runs the command on
' BDados.Conexao. Reads return an open DbDataReader or a scalar. Writes and checksum updates run
' through ExecuteNonQuery on commands prepared by the private builder functions at the end. Every
' method that runs a command turns a SqlException into an ExecuteSqlException, whose message comes
' from MergeSqlEParametro with the command and the original exception kept as the inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

''' <summary>
''' Every interface method is Private and reachable only through IAdministradoraTerminalDAL. The
''' class holds no fields, so all state comes from the BancoDeDados passed to each call.
''' </summary>
Public Class AdministradoraTerminalDALSqlServer : Implements IAdministradoraTerminalDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match the optional filters. The caller owns the
    ''' reader and must close it before running another command on the same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                          Optional ByVal CdAdministradoraTerminal As Integer = 0, _
                          Optional ByVal CdPessoaUsuaria As Integer = 0) _
                          As Common.DbDataReader Implements IAdministradoraTerminalDAL._consultar

        ' The filter values go to the SQL builder as well as into the parameters below, so the
        ' text it returns has to reference exactly the parameters that are added here.
        Dim strSQL As String = AdministradoraTerminalDALSQL._consultarSQLSelect(CdAdministradoraTerminal, CdPessoaUsuaria)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' A code of zero means the filter was not given and no parameter is added. For example,
        ' (0, 7) adds only @CdPessoaUsuaria = 7. These read parameters have no underscore, unlike
        ' the @Cd_ names used by the write commands.
        If CdAdministradoraTerminal <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraTerminal", SqlDbType.Int)
                .Parameters("@CdAdministradoraTerminal").Value = CdAdministradoraTerminal
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            _consultar = cmd.ExecuteReader()
        Catch ExSql As SqlClient.SqlException
            ' Wraps the SQL error with the command's bound parameters so the failing statement can
            ' be diagnosed. The SqlException stays as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try


    End Function

    ''' <summary>
    ''' Works like _consultar but uses the _obterSQLSelect text. Both codes are ByRef but never
    ''' changed. Zero still means that parameter is omitted, and the caller must close the returned
    ''' reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                          ByRef CdAdministradoraTerminal As Integer, _
                          ByRef CdPessoaUsuaria As Integer) _
                          As Common.DbDataReader Implements IAdministradoraTerminalDAL._obter

        Dim strSQL As String = AdministradoraTerminalDALSQL._obterSQLSelect(CdAdministradoraTerminal, CdPessoaUsuaria)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdAdministradoraTerminal <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraTerminal", SqlDbType.Int)
                .Parameters("@CdAdministradoraTerminal").Value = CdAdministradoraTerminal
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            _obter = cmd.ExecuteReader()
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try


    End Function
     
    ''' <summary>
    ''' Inserts one row from the business object using the insert command, whose four parameters are
    ''' declared in _consultarComandoIncluir.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef AdministradoraTerminalBO As AdministradoraTerminalBO) _
                         Implements IAdministradoraTerminalDAL._incluir

        Dim consulta As Common.DbCommand

        With BDados
            ' The builder only declares the parameters, and all their values are filled in the
            ' With block below.
            consulta = _consultarComandoIncluir(.Conexao)
        End With

        With consulta
            ' A zero code is sent as SQL NULL, not as 0. An object with CdAdministradoraTerminal =
            ' 0 therefore binds NULL to @Cd_AdministradoraTerminal.
            If AdministradoraTerminalBO.CdAdministradoraTerminal <> 0 Then
                .Parameters("@Cd_AdministradoraTerminal").Value = AdministradoraTerminalBO.CdAdministradoraTerminal
            Else
                .Parameters("@Cd_AdministradoraTerminal").Value = Convert.DBNull
            End If
            If AdministradoraTerminalBO.CdPessoaUsuaria <> 0 Then
                .Parameters("@Cd_PessoaUsuaria").Value = AdministradoraTerminalBO.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IcSincronizado is passed through unless it holds DBNull, in which case NULL is bound
            ' explicitly.
            If IsDBNull(AdministradoraTerminalBO.IcSincronizado) = False Then
                .Parameters("@Ic_Sincronizado").Value = AdministradoraTerminalBO.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' A name of Nothing becomes NULL. An empty string is still sent as an empty string.
            If AdministradoraTerminalBO.NmAdministradoraTerminal Is Nothing = False Then
                .Parameters("@Nm_AdministradoraTerminal").Value = AdministradoraTerminalBO.NmAdministradoraTerminal
            Else
                .Parameters("@Nm_AdministradoraTerminal").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected row count is discarded, so an insert that touches no row does not raise
            ' an error here.
            consulta.ExecuteNonQuery()
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(consulta, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates one row using the same field-to-parameter mapping as _incluir. The parameter names
    ''' must stay in step with _consultarComandoAtualizar, because indexing a missing parameter name
    ''' throws.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef AdministradoraTerminalBO As AdministradoraTerminalBO) _
                         Implements IAdministradoraTerminalDAL._alterar

        Dim consulta As Common.DbCommand

        With BDados
            consulta = _consultarComandoAtualizar(.Conexao)
        End With

        With consulta
            ' Zero codes bind NULL here as well. Which row gets updated then depends on how the
            ' update SQL treats a NULL key.
            If AdministradoraTerminalBO.CdAdministradoraTerminal <> 0 Then
                .Parameters("@Cd_AdministradoraTerminal").Value = AdministradoraTerminalBO.CdAdministradoraTerminal
            Else
                .Parameters("@Cd_AdministradoraTerminal").Value = Convert.DBNull
            End If
            If AdministradoraTerminalBO.CdPessoaUsuaria <> 0 Then
                .Parameters("@Cd_PessoaUsuaria").Value = AdministradoraTerminalBO.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If IsDBNull(AdministradoraTerminalBO.IcSincronizado) = False Then
                .Parameters("@Ic_Sincronizado").Value = AdministradoraTerminalBO.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If AdministradoraTerminalBO.NmAdministradoraTerminal Is Nothing = False Then
                .Parameters("@Nm_AdministradoraTerminal").Value = AdministradoraTerminalBO.NmAdministradoraTerminal
            Else
                .Parameters("@Nm_AdministradoraTerminal").Value = Convert.DBNull
            End If

        End With

        Try
            ' The row count is ignored, so updating a key that does not exist completes silently.
            consulta.ExecuteNonQuery()
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(consulta, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two codes. Unlike the other write methods, the values are bound exactly as
    ''' given, so a zero code is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdAdministradoraTerminal As Integer, _
                         ByRef CdPessoaUsuaria As Integer) _
                         Implements IAdministradoraTerminalDAL._excluir

        Dim consulta As Common.DbCommand

        With BDados
            consulta = _consultarComandoExcluir(.Conexao, CdAdministradoraTerminal, CdPessoaUsuaria)
        End With

        With consulta
            ' The builder only declares @Cd_AdministradoraTerminal and @Cd_PessoaUsuaria, and
            ' their values are set here.
            .Parameters("@Cd_AdministradoraTerminal").Value = CdAdministradoraTerminal
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            consulta.ExecuteNonQuery()
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(consulta, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists by running a scalar query and checking for a non-empty
    ''' result.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                           ByRef CdAdministradoraTerminal As Integer, _
                           ByRef CdPessoaUsuaria As Integer) _
                           As Boolean Implements IAdministradoraTerminalDAL._existe

        Dim strSQL As String = AdministradoraTerminalDALSQL._existeSQLSelect(CdAdministradoraTerminal, CdPessoaUsuaria)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Dim strTeste As String

        ' As in the reads, a zero code omits its parameter, so (5, 0) checks using only
        ' @CdAdministradoraTerminal.
        If CdAdministradoraTerminal <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraTerminal", SqlDbType.Int)
                .Parameters("@CdAdministradoraTerminal").Value = CdAdministradoraTerminal
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            ' The scalar is converted to String. A value of 1 becomes "1" and yields True. When no
            ' row comes back, ExecuteScalar returns Nothing. VB string comparison treats Nothing
            ' as equal to String.Empty, so the result is False.
            strTeste = cmd.ExecuteScalar()

            If strTeste <> String.Empty Then _existe = True Else _existe = False
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function
    ''' <summary>
    ''' Runs a parameterless scalar query and converts its first column to Integer through an
    ''' implicit conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) _
                           As Integer Implements IAdministradoraTerminalDAL._consultarIdentificador

        Dim strSQL As String = AdministradoraTerminalDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Try
            _consultarIdentificador = cmd.ExecuteScalar()

        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum for the record identified by the two codes, or 0 when the column
    ''' is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdAdministradoraTerminal As Integer, _
                                      ByRef CdPessoaUsuaria As Integer) _
                                      As Integer Implements IAdministradoraTerminalDAL._obterNoCheckSum

        Dim strSQL As String = AdministradoraTerminalDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraTerminal, CdPessoaUsuaria)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' Zero codes omit their parameters, as in the other read methods.
        If CdAdministradoraTerminal <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraTerminal", SqlDbType.Int)
                .Parameters("@CdAdministradoraTerminal").Value = CdAdministradoraTerminal
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try

            ' The query is executed up to twice. The first call only tests for DBNull, and the
            ' second fetches the value that is returned. For example, a stored NULL gives 0 after
            ' one round trip, while a stored 123 takes two round trips and returns 123. When no
            ' row exists, the second call returns Nothing, which converts to 0.
            If IsDBNull(cmd.ExecuteScalar()) = True Then
                _obterNoCheckSum = 0
            Else
                _obterNoCheckSum = cmd.ExecuteScalar()
            End If


        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the checksum of a single record, identified by the two codes on the business
    ''' object.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                ByRef AdministradoraTerminalBO As AdministradoraTerminalBO) _
                                                Implements IAdministradoraTerminalDAL._atualizarCheckSumDeRegistroPAF

        Dim consulta As Common.DbCommand

        With BDados
            consulta = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With consulta
            ' Zero codes bind NULL, following the same rule as _incluir and _alterar.
            If AdministradoraTerminalBO.CdAdministradoraTerminal <> 0 Then
                .Parameters("@Cd_AdministradoraTerminal").Value = AdministradoraTerminalBO.CdAdministradoraTerminal
            Else
                .Parameters("@Cd_AdministradoraTerminal").Value = Convert.DBNull
            End If
            If AdministradoraTerminalBO.CdPessoaUsuaria <> 0 Then
                .Parameters("@Cd_PessoaUsuaria").Value = AdministradoraTerminalBO.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            consulta.ExecuteNonQuery()
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(consulta, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum. The command has no parameters, so only the connection
    ''' is needed.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
                                                Implements IAdministradoraTerminalDAL._atualizarCheckSumDeTabelaPAF

        Dim consulta As Common.DbCommand

        With BDados
            consulta = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
            consulta.ExecuteNonQuery()
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(consulta, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. For example, a result of 0
    ''' gives True, and a result of 3 leaves icRetorno False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IAdministradoraTerminalDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = AdministradoraTerminalDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' Starts as False so that any non-zero result reports the table checksum as not valid.
        Dim icRetorno As Boolean = False

        Try
            ' The comparison uses the Object returned by ExecuteScalar, so the numeric conversion
            ' happens at run time.
            If cmd.ExecuteScalar() = 0 Then
                icRetorno = True
            End If
            Return icRetorno
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Validates the checksum of one record and returns True when the scalar equals 0. Unlike the
    ''' other checksum commands, its parameters are declared inline here instead of in a builder
    ''' function.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                             ByRef AdministradoraTerminalBO As AdministradoraTerminalBO) _
                                             As Boolean Implements IAdministradoraTerminalDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = AdministradoraTerminalDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        ' The size and source-column arguments mirror the builders below. The parameter names must
        ' match the ones referenced by _selectValidarCheckSumDeRegistroPAFSQL.
        cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")


        ' A Boolean local defaults to False in VB, so a non-zero scalar returns False just as in
        ' the table-level check.
        Dim icRetorno As Boolean

        With AdministradoraTerminalBO
            ' Zero codes bind NULL, using the same convention as the record checksum update.
            If .CdAdministradoraTerminal <> 0 Then
                cmd.Parameters("@Cd_AdministradoraTerminal").Value = .CdAdministradoraTerminal
            Else
                cmd.Parameters("@Cd_AdministradoraTerminal").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            If cmd.ExecuteScalar() = 0 Then
                icRetorno = True
            End If
            Return icRetorno
        Catch ExSql As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ExSql), ExSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Prepares the insert command on the given connection with its four parameters declared but
    ''' not filled. _incluir assigns the values by name, so any rename here must also be made there
    ''' and in the insert SQL.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = AdministradoraTerminalDALSQL._consultarSQLInsert()

        Dim cmd As New Data.SqlClient.SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The name parameter is declared as VarChar with a size of 50.
        cmd.Parameters.Add("@Nm_AdministradoraTerminal", SqlDbType.VarChar, 50, "Nm_AdministradoraTerminal")


        Return cmd
    End Function

    ''' <summary>
    ''' Prepares the update command with the same four parameters as the insert. _alterar fills
    ''' them, and the update SQL text must use these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = AdministradoraTerminalDALSQL._consultarSQLUpdate()

        Dim cmd As New Data.SqlClient.SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_AdministradoraTerminal", SqlDbType.VarChar, 50, "Nm_AdministradoraTerminal")


        Return cmd
    End Function

    ''' <summary>
    ''' Prepares the delete command with the two key parameters declared. _excluir assigns their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, _
                                              ByRef CdAdministradoraTerminal As Integer, _
                                              ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim strSQL As String = AdministradoraTerminalDALSQL._consultarSQLDelete()

        Dim cmd As New Data.SqlClient.SqlCommand(strSQL, conexao)
        cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

    ''' <summary>
    ''' Prepares the record checksum update command with the two key parameters.
    ''' _atualizarCheckSumDeRegistroPAF assigns them, using NULL for zero codes.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim strSQL As String = AdministradoraTerminalDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As New Data.SqlClient.SqlCommand(strSQL, conexao)
        cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

    ''' <summary>
    ''' Prepares the table checksum update command. It has no parameters, so it is ready to run once
    ''' the connection is set.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim strSQL As String = AdministradoraTerminalDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New Data.SqlClient.SqlCommand(strSQL, conexao)

        Return cmd
    End Function

End Class
