' Reads and writes rows of the UF table through an open PostgreSQL connection taken from
' BancoDeDados.Conexao, and keeps per-row and per-table checksums for them. SQL text comes from
' the UFDALSQL and UFDALSQLPostGreSql builders, and the private helpers at the end turn it into
' NpgsqlCommand objects with their parameters declared. The interface methods then fill in the
' parameter values from plain arguments or a UFBO, run the command, and hand back a reader, a
' scalar or nothing. Every database call shares the same error path: a DataException is wrapped in
' ExecuteSqlException together with text built from the failing command, and any other exception
' is thrown again.
Imports Npgsql
Imports NpgsqlTypes
Imports System.Transactions
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements IUFDAL for Npgsql, so every member casts BDados.Conexao to NpgsqlConnection and fails
''' with an InvalidCastException when the connection is of another provider; it holds no state of
''' its own between calls.
''' </summary>
Public Class UFDALPostGreSql
    Implements IUFDAL

#Region "Métodos Herdados"

    ''' <summary>
    ''' Filtered query: each argument left at its default (0 for the codes, "" for the texts) means
    ''' no filter, and the four values go both to the SQL builder and to the parameter checks below.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdUF As Integer = 0, Optional ByVal CdUfIBGE As Integer = 0, Optional ByVal DsSiglaUF As String = "", Optional ByVal NmUF As String = "") As System.Data.Common.DbDataReader Implements IUFDAL._consultar

        ' Unlike the other members, which use UFDALSQL, this query's text comes from the
        ' PostgreSQL-specific builder.
        Dim strSQL As String = UFDALSQLPostGreSql._consultarSQLSelect(CdUF, CdUfIBGE, DsSiglaUF, NmUF)

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))                                                                              '* Recupera o comando para buscar a informação.

        ' A filter is bound only when it holds a value, e.g. CdUF = 0 adds no @CdUF parameter, and
        ' CdUF = 12 adds @CdUF = 12.
        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        If CdUfIBGE <> 0 Then
            With cmd
                .Parameters.Add("@CdUfIBGE", SqlDbType.Int)
                .Parameters("@CdUfIBGE").Value = CdUfIBGE
            End With
        End If

        ' Text filters are tested after Trim, so DsSiglaUF = "  " binds nothing, while a non-blank
        ' value is bound without trimming.
        If DsSiglaUF.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsSiglaUF", SqlDbType.VarChar)
                .Parameters("@DsSiglaUF").Value = DsSiglaUF
            End With
        End If

        If NmUF.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmUF", SqlDbType.VarChar)
                .Parameters("@NmUF").Value = NmUF
            End With
        End If

        Try                                                                                                                                                                         '* Tratando erro ao consultar banco de dados.
            ' The reader is returned still open on the shared connection; the caller owns it and
            ' has to close it before that connection can run another command.
            Dim oDtReader As System.Data.IDataReader = cmd.ExecuteReader()
            Return CType(oDtReader, System.Data.Common.DbDataReader)

        Catch exc As System.Data.DataException
            ' Only DataException is wrapped; MergeSqlEParametro receives both the command and the
            ' error, so the new message can carry the SQL and its parameters along with the
            ' original exception as inner.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)

        Catch exc As Exception
            ' Any other exception, such as one raised by Npgsql itself, goes up unwrapped.
            Throw exc

        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As System.Data.Common.DbDataReader Implements IUFDAL._obter

        Dim strSQL As String = UFDALSQL._obterSQLSelect(CdUF)

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))                                                                              '* Recupera o comando para buscar a informação.

        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        Try                                                                                                                                                                         '* Tratando erro ao consultar banco de dados.
            Dim oDtReader As System.Data.IDataReader = cmd.ExecuteReader()
            Return CType(oDtReader, System.Data.Common.DbDataReader)
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Inserts a UFBO using the command prepared by _consultarComandoIncluir, whose parameter names
    ''' must match the ones filled in here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) Implements IUFDAL._incluir

        Dim cmd As NpgsqlCommand = CType(_consultarComandoIncluir(BDados.Conexao), NpgsqlCommand)

        With UFBO
            ' The key is written as NULL when it is 0, so a UFBO that was never given a code is
            ' inserted with a null Cd_UF and not with 0.
            If .CdUF <> 0 Then                                                                                                                                                      '* Tratamento para campos Nullable
                cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

            ' Only a value that is actually DBNull becomes NULL here; unlike CdUF, a zero IBGE
            ' code is written as 0.
            If Not IsDBNull(.CdUfIBGE) Then                                                                                                                                         '* Tratamento para campos Nullable
                cmd.Parameters("@Cd_UfIBGE").Value = .CdUfIBGE
            Else
                cmd.Parameters("@Cd_UfIBGE").Value = Convert.DBNull
            End If

            ' Strings are NULL only when Nothing; an empty string is written as an empty string.
            If .DsPerfilPAF IsNot Nothing Then                                                                                                                                            '* Tratamento para campos Nullable
                cmd.Parameters("@Ds_PerfilPAF").Value = .DsPerfilPAF
            Else
                cmd.Parameters("@Ds_PerfilPAF").Value = Convert.DBNull
            End If

            If .DsSiglaUF IsNot Nothing Then                                                                                                                                            '* Tratamento para campos Nullable
                cmd.Parameters("@Ds_SiglaUF").Value = .DsSiglaUF
            Else
                cmd.Parameters("@Ds_SiglaUF").Value = Convert.DBNull
            End If

            ' Same DBNull-only test as CdUfIBGE, so a False flag is stored as False and not as
            ' NULL.
            If Not IsDBNull(.IcSincronizado) Then                                                                                                                                   '* Tratamento para campos Nullable
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmUF IsNot Nothing Then                                                                                                                                            '* Tratamento para campos Nullable
                cmd.Parameters("@Nm_UF").Value = .NmUF
            Else
                cmd.Parameters("@Nm_UF").Value = Convert.DBNull
            End If


        End With

        Try                                                                                                                                                                         '* Tratando erro ao inserir dado no banco de dados.
            cmd.ExecuteNonQuery()
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row through the command prepared by _consultarComandoAtualizar, using the same
    ''' value mapping as _incluir: 0 key to NULL, DBNull to NULL for the IBGE code and the flag, and
    ''' Nothing to NULL for the strings.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) Implements IUFDAL._alterar

        Dim cmd As NpgsqlCommand = CType(_consultarComandoAtualizar(BDados.Conexao), NpgsqlCommand)

        With UFBO
            ' Which row gets updated depends on how the update SQL uses @Cd_UF; with CdUF = 0 that
            ' parameter is NULL.
            If .CdUF <> 0 Then                                                                                                                                                      '* Tratamento para campos Nullable
                cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdUfIBGE) Then                                                                                                                                         '* Tratamento para campos Nullable
                cmd.Parameters("@Cd_UfIBGE").Value = .CdUfIBGE
            Else
                cmd.Parameters("@Cd_UfIBGE").Value = Convert.DBNull
            End If

            If .DsPerfilPAF IsNot Nothing Then                                                                                                                                            '* Tratamento para campos Nullable
                cmd.Parameters("@Ds_PerfilPAF").Value = .DsPerfilPAF
            Else
                cmd.Parameters("@Ds_PerfilPAF").Value = Convert.DBNull
            End If

            If .DsSiglaUF IsNot Nothing Then                                                                                                                                            '* Tratamento para campos Nullable
                cmd.Parameters("@Ds_SiglaUF").Value = .DsSiglaUF
            Else
                cmd.Parameters("@Ds_SiglaUF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then                                                                                                                                   '* Tratamento para campos Nullable
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmUF IsNot Nothing Then                                                                                                                                            '* Tratamento para campos Nullable
                cmd.Parameters("@Nm_UF").Value = .NmUF
            Else
                cmd.Parameters("@Nm_UF").Value = Convert.DBNull
            End If


        End With

        Try                                                                                                                                                                         '* Tratando erro ao atualizar dado no banco de dados.
            cmd.ExecuteNonQuery()
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) Implements IUFDAL._excluir

        Dim cmd As NpgsqlCommand = CType(_consultarComandoExcluir(BDados.Conexao, CdUF), NpgsqlCommand)

        ' Bound even when CdUF is 0, unlike the NULL mapping used in _incluir and _alterar.
        cmd.Parameters("@Cd_UF").Value = CdUF

        Try                                                                                                                                                                         '* Tratando erro ao excluir dado no banco de dados.
            cmd.ExecuteNonQuery()
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a value for the code.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As Boolean Implements IUFDAL._existe

        Dim strSQL As String = UFDALSQL._existeSQLSelect(CdUF)

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))

        Dim Retorno As String

        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        Try                                                                                                                                                                         '* Tratando erro ao consultar banco de dados.
            ' With no row, ExecuteScalar gives Nothing and CStr(Nothing) is "", so the result is
            ' False; any non-empty text, e.g. "1", gives True.
            Retorno = CStr(cmd.ExecuteScalar)
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Reads an identifier value from the builder's query with no parameters; CInt turns a missing
    ''' row (Nothing) into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IUFDAL._consultarIdentificador

        Dim strSQL As String = UFDALSQL._consultarSQLSelectIdentificador

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))

        Try                                                                                                                                                                         '* Tratando erro ao consultar banco de dados.
            Return CInt(cmd.ExecuteScalar)
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number of one UF, with 0 standing for both a NULL column and a
    ''' missing row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As Integer Implements IUFDAL._obterNoCheckSum

        Dim strSQL As String = UFDALSQL._obterNoCheckSumSQLSelect(CdUF)

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))                                                                              '* Recupera o comando para buscar a informação.

        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        Try                                                                                                                                                                         '* Tratando erro ao consultar banco de dados.

            ' The query runs twice: once to test for DBNull, and again to convert the value, so
            ' both runs must see the same data; with no row, IsDBNull(Nothing) is False and
            ' CInt(Nothing) gives 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function


    ''' <summary>
    ''' Runs the per-row checksum statement for the UFBO's code, which is the only value it binds;
    ''' CdUF = 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) Implements IUFDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As NpgsqlCommand = CType(_obterComandoCheckSumDeRegistroPAF(BDados.Conexao), NpgsqlCommand)

        With UFBO
            If .CdUF <> 0 Then                                                                                                                                                      '* Tratamento para campos Nullable
                cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try


    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum statement, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IUFDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As NpgsqlCommand = CType(_obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao), NpgsqlCommand)

        Try
            cmd.ExecuteNonQuery()
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try


    End Sub

    ''' <summary>
    ''' True only when the validation query returns 0, e.g. a scalar of 0 gives True and a scalar of
    ''' 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IUFDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = UFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))

        Dim RetornoMetodoComoFalse As Boolean = False

        Try
            ' ExecuteScalar returns Object, so this comparison with 0 is late-bound and relies on
            ' the query yielding a numeric value.
            If cmd.ExecuteScalar = 0 Then
                RetornoMetodoComoFalse = True
            End If
            Return RetornoMetodoComoFalse
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) As Boolean Implements IUFDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = UFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(BDados.Conexao, NpgsqlConnection))

        ' Left at its default of False and set to True only when the scalar is 0.
        Dim RetornoMetodoComoFalse As Boolean

        ' Declared the same way as in the command helpers, as Double with size 10 and a source
        ' column, while the value assigned is the Integer CdUF.
        cmd.Parameters.Add("@Cd_UF", NpgsqlDbType.Double, 10, "Cd_UF")

        With UFBO
            If .CdUF <> 0 Then                                                                                                                                                      '* Tratamento para campos Nullable
                cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
        End With

        Try
            If cmd.ExecuteScalar = 0 Then
                RetornoMetodoComoFalse = True
            End If
            Return RetornoMetodoComoFalse
        Catch exc As System.Data.DataException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

#End Region


#Region "Métodos Privados"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared and no values set, so
    ''' _incluir has to fill all six before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = UFDALSQL._consultarSQLInsert

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(conexao, NpgsqlConnection))                                                                                      '* Recupera o comando para inserir uma nova informação.

        ' The integer codes are declared as Double, the texts as Varchar with sizes 2, 2 and 25,
        ' and the flag as Boolean; the last argument names the source column, which only matters
        ' when the command is used with a data adapter.
        cmd.Parameters.Add("@Cd_UF", NpgsqlDbType.Double, 10, "Cd_UF")
        cmd.Parameters.Add("@Cd_UfIBGE", NpgsqlDbType.Double, 10, "Cd_UfIBGE")
        cmd.Parameters.Add("@Ds_PerfilPAF", NpgsqlDbType.Varchar, 2, "Ds_PerfilPAF")
        cmd.Parameters.Add("@Ds_SiglaUF", NpgsqlDbType.Varchar, 2, "Ds_SiglaUF")
        cmd.Parameters.Add("@Ic_Sincronizado", NpgsqlDbType.Boolean, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_UF", NpgsqlDbType.Varchar, 25, "Nm_UF")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert helper, so _alterar can use the same value
    ''' mapping as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = UFDALSQL._consultarSQLUpdate

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(conexao, NpgsqlConnection))

        cmd.Parameters.Add("@Cd_UF", NpgsqlDbType.Double, 10, "Cd_UF")
        cmd.Parameters.Add("@Cd_UfIBGE", NpgsqlDbType.Double, 10, "Cd_UfIBGE")
        cmd.Parameters.Add("@Ds_PerfilPAF", NpgsqlDbType.Varchar, 2, "Ds_PerfilPAF")
        cmd.Parameters.Add("@Ds_SiglaUF", NpgsqlDbType.Varchar, 2, "Ds_SiglaUF")
        cmd.Parameters.Add("@Ic_Sincronizado", NpgsqlDbType.Boolean, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_UF", NpgsqlDbType.Varchar, 25, "Nm_UF")

        Return cmd

    End Function

    ''' <summary>
    ''' CdUF is accepted but the parameter is created without a value; _excluir assigns it after the
    ''' command is returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdUF As Integer) As System.Data.Common.DbCommand

        Dim strSQL As String = UFDALSQL._consultarSQLDelete

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(conexao, NpgsqlConnection))

        cmd.Parameters.Add("@Cd_UF", NpgsqlDbType.Double, 10, "Cd_UF")

        Return cmd

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = UFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(strSQL, CType(conexao, NpgsqlConnection))

        cmd.Parameters.Add("@Cd_UF", NpgsqlDbType.Double, 10, "Cd_UF")

        Return cmd

    End Function

    ''' <summary>
    ''' The table-wide checksum statement needs no parameters, so the command is returned as soon as
    ''' it is created.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSQL As String = UFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Return New NpgsqlCommand(strSQL, CType(conexao, NpgsqlConnection))

    End Function


#End Region

End Class
