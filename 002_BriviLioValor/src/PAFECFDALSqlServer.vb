' Reads and writes PAF ECF rows on SQL Server, keyed by a release number and a version number.
' Each method takes its SQL text from PAFECFDALSQL, binds integer or bit parameters, runs it on
' the open connection held by BancoDeDados, and converts an SqlException into an
' ExecuteSqlException. That exception's message comes from ParaString.MergeSqlEParametro, built
' from the failing command and its parameters. The private helpers at the end build the
' parameterised insert, update, delete and checksum commands that the public methods fill from a
' PAFECFBO. The checksum routines refresh a stored checksum for one row or for the whole table,
' then test it by reading a scalar.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conexao
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.DAL
Imports BriviLio.Valor.Comum.Excecoes
Imports BriviLio.Valor.Comum.BO
Imports System.Data.SqlClient

Public Class PAFECFDALSqlServer
    Implements IPAFECFDAL

#Region "Public Methods"
    ''' <summary>
    ''' Returns an open reader over the rows selected by release and version. The caller owns the
    ''' reader and must close it before running another command on the same connection. Both filters
    ''' default to 0, because Nothing for an Integer is 0, and that value counts as not supplied.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NoRelease As Integer = Nothing, Optional ByVal NoVersao As Integer = Nothing) As System.Data.Common.DbDataReader Implements IPAFECFDAL._consultar
        ' The SQL builder receives the same two values that decide which parameters are added
        ' below. Its text must reference @NoRelease and @NoVersao only when they are nonzero, or
        ' execution fails with a missing-parameter error.
        Dim lsSql As String = PAFECFDALSQL._consultarSQLSelect(NoRelease, NoVersao)
        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)
        ' Example: NoRelease = 5, NoVersao = 0 adds only @NoRelease, so the command carries one
        ' parameter.
        If NoRelease <> Nothing Then
            With loCmd
                .Parameters.Add("@NoRelease", SqlDbType.Int)
                .Parameters("@NoRelease").Value = NoRelease
            End With
        End If
        If NoVersao <> Nothing Then
            With loCmd
                .Parameters.Add("@NoVersao", SqlDbType.Int)
                .Parameters("@NoVersao").Value = NoVersao
            End With
        End If
        Try
            Dim aDataReader As SqlDataReader
            aDataReader = loCmd.ExecuteReader
            Return aDataReader
        Catch loEx As SqlException
            ' The wrapped exception keeps the SqlException as its inner exception and adds the
            ' command text and parameters to the message.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _consultar, but both keys are required arguments passed by reference, and the
    ''' SQL comes from _obterSQLSelect. A key of 0 still adds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As System.Data.Common.DbDataReader Implements IPAFECFDAL._obter
        Dim lsSql As String = PAFECFDALSQL._obterSQLSelect(NoRelease, NoVersao)
        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)
        If NoRelease <> Nothing Then
            With loCmd
                .Parameters.Add("@NoRelease", SqlDbType.Int)
                .Parameters("@NoRelease").Value = NoRelease
            End With
        End If
        If NoVersao <> Nothing Then
            With loCmd
                .Parameters.Add("@NoVersao", SqlDbType.Int)
                .Parameters("@NoVersao").Value = NoVersao
            End With
        End If
        Try
            Dim aDataReader As SqlDataReader
            aDataReader = loCmd.ExecuteReader
            Return aDataReader
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Each field is written as DBNull when it holds its
    ''' type's default value, so a release or version of 0 is stored as NULL rather than 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO) Implements IPAFECFDAL._incluir
        ' The command arrives with all four parameters already declared, so this method only
        ' assigns their values.
        Dim loCmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With PAFECFBO
            If .DtInstalacao <> Nothing Then
                loCmd.Parameters("@Dt_Instalacao").Value = .DtInstalacao
            Else
                loCmd.Parameters("@Dt_Instalacao").Value = DBNull.Value
            End If

            ' This field falls back to NULL only when it holds DBNull.Value itself, not when it
            ' equals its default like the other fields.
            If Not IsDBNull(.IcSincronizado) Then
                loCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                loCmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoRelease <> Nothing Then
                loCmd.Parameters("@No_Release").Value = .NoRelease
            Else
                loCmd.Parameters("@No_Release").Value = DBNull.Value
            End If

            If .NoVersao <> Nothing Then
                loCmd.Parameters("@No_Versao").Value = .NoVersao
            Else
                loCmd.Parameters("@No_Versao").Value = DBNull.Value
            End If
        End With

        Try
            loCmd.ExecuteNonQuery()
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row with the same value mapping as _incluir. A zero release or version becomes
    ''' NULL, so the UPDATE's key match depends on how its SQL treats NULL keys.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO) Implements IPAFECFDAL._alterar
        Dim loCmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With PAFECFBO
            If .DtInstalacao <> Nothing Then
                loCmd.Parameters("@Dt_Instalacao").Value = .DtInstalacao
            Else
                loCmd.Parameters("@Dt_Instalacao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                loCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                loCmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoRelease <> Nothing Then
                loCmd.Parameters("@No_Release").Value = .NoRelease
            Else
                loCmd.Parameters("@No_Release").Value = DBNull.Value
            End If

            If .NoVersao <> Nothing Then
                loCmd.Parameters("@No_Versao").Value = .NoVersao
            Else
                loCmd.Parameters("@No_Versao").Value = DBNull.Value
            End If
        End With

        Try
            loCmd.ExecuteNonQuery()
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by release and version. Unlike the other writers, these keys are assigned directly,
    ''' so a key of 0 is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) Implements IPAFECFDAL._excluir
        Dim loCmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, NoRelease, NoVersao)

        loCmd.Parameters("@No_Release").Value = NoRelease
        loCmd.Parameters("@No_Versao").Value = NoVersao
        Try
            loCmd.ExecuteNonQuery()
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the existence query yields a non-empty value. If no row matches,
    ''' ExecuteScalar returns Nothing, and VB string comparison treats Nothing as equal to
    ''' String.Empty, so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As Boolean Implements IPAFECFDAL._existe
        Dim lsSql As String = PAFECFDALSQL._existeSQLSelect(NoRelease, NoVersao)
        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)

        Dim ls_existe As String

        If NoRelease <> Nothing Then
            With loCmd
                .Parameters.Add("@NoRelease", SqlDbType.Int)
                .Parameters("@NoRelease").Value = NoRelease
            End With
        End If

        If NoVersao <> Nothing Then
            With loCmd
                .Parameters.Add("@NoVersao", SqlDbType.Int)
                .Parameters("@NoVersao").Value = NoVersao
            End With
        End If

        Try
            ls_existe = CType(loCmd.ExecuteScalar, String)

            ' Example: a scalar of "1" gives True, and an empty result set gives False.
            If ls_existe <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer read from the identifier query. With no row, ExecuteScalar gives Nothing
    ''' and CType converts it to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPAFECFDAL._consultarIdentificador
        'Funçao retorna o identificador sequencial
        Dim lsSql As String = PAFECFDALSQL._consultarSQLSelectIdentificador()

        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)

        Try
            Return CType(loCmd.ExecuteScalar, Integer)
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one release/version pair, or 0 when there is none. Both a
    ''' NULL column and an empty result produce 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As Integer Implements IPAFECFDAL._obterNoCheckSum
        Dim lsSql As String = PAFECFDALSQL._obterNoCheckSumSQLSelect(NoRelease, NoVersao)
        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)
        If NoRelease <> Nothing Then
            With loCmd
                .Parameters.Add("@NoRelease", SqlDbType.Int)
                .Parameters("@NoRelease").Value = NoRelease
            End With
        End If
        If NoVersao <> Nothing Then
            With loCmd
                .Parameters.Add("@NoVersao", SqlDbType.Int)
                .Parameters("@NoVersao").Value = NoVersao
            End With
        End If
        Try
            ' The query runs once for the NULL test and a second time to read the value. Any
            ' change made between the two runs can be seen in the returned number.
            If IsDBNull(loCmd.ExecuteScalar) Then
                Return 0
            Else
                ' CInt of Nothing, from an empty result set, also gives 0.
                Return CInt(loCmd.ExecuteScalar)
            End If

        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of the row identified by the object's release and version. Zero keys
    ''' are sent as NULL, as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO) Implements IPAFECFDAL._atualizarCheckSumDeRegistroPAF
        Dim loCmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With PAFECFBO
            If .NoRelease <> Nothing Then
                loCmd.Parameters("@No_Release").Value = .NoRelease
            Else
                loCmd.Parameters("@No_Release").Value = DBNull.Value
            End If
            If .NoVersao <> Nothing Then
                loCmd.Parameters("@No_Versao").Value = .NoVersao
            Else
                loCmd.Parameters("@No_Versao").Value = DBNull.Value
            End If
        End With

        Try
            loCmd.ExecuteNonQuery()
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the table-level checksum with a parameterless command. No row keys are involved.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPAFECFDAL._atualizarCheckSumDeTabelaPAF
        Dim loCmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            loCmd.ExecuteNonQuery()
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try

    End Sub

    ''' <summary>
    ''' Treats a scalar of 0 as a valid table checksum. Example: a result of 0 returns True, and a
    ''' result of 3 returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPAFECFDAL._validarCheckSumDeTabelaPAF
        Dim lsSql As String = PAFECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)
        Dim resultado As Boolean = False

        Try
            ' The comparison is late-bound on the Object returned by ExecuteScalar, so the numeric
            ' result is compared to 0 without an explicit cast.
            If loCmd.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of the row identified by the object's keys. It returns True only when
    ''' the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO) As Boolean Implements IPAFECFDAL._validarCheckSumDeRegistroPAF
        Dim lsSql As String = PAFECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim loCmd As New SqlCommand(lsSql, BDados.Conexao)
        ' Parameters here use the underscore names, @No_Release and @No_Versao, which the SQL from
        ' _selectValidarCheckSumDeRegistroPAFSQL must match. The query methods above use
        ' @NoRelease instead.
        loCmd.Parameters.Add("@No_Release", SqlDbType.Int, 10, "No_Release")
        loCmd.Parameters.Add("@No_Versao", SqlDbType.Int, 10, "No_Versao")

        ' Left unassigned, so it keeps the Boolean default False unless the scalar is 0.
        Dim resultado As Boolean

        With PAFECFBO
            If .NoRelease <> Nothing Then
                loCmd.Parameters("@No_Release").Value = .NoRelease
            Else
                loCmd.Parameters("@No_Release").Value = DBNull.Value
            End If
            If .NoVersao <> Nothing Then
                loCmd.Parameters("@No_Versao").Value = .NoVersao
            Else
                loCmd.Parameters("@No_Versao").Value = DBNull.Value
            End If
        End With

        Try
            If loCmd.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch loEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(loCmd, loEx), loEx)
        Catch loEx As Exception
            Throw loEx
        End Try
    End Function
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Builds the INSERT command with its four parameters declared and no values. _incluir assigns
    ''' every value before execution.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim lsSql As String = PAFECFDALSQL._consultarSQLInsert

        Dim loCmd As New SqlCommand(lsSql, conexao)

        ' Each parameter's name must match a placeholder in the SQL from _consultarSQLInsert. The
        ' source-column argument names the matching DataRow column.
        loCmd.Parameters.Add("@Dt_Instalacao", SqlDbType.DateTime, 10, "Dt_Instalacao")
        loCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        loCmd.Parameters.Add("@No_Release", SqlDbType.Int, 10, "No_Release")
        loCmd.Parameters.Add("@No_Versao", SqlDbType.Int, 10, "No_Versao")

        Return loCmd
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same four parameters as the insert. The SQL from
    ''' _consultarSQLUpdate must use these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim lsSql As String = PAFECFDALSQL._consultarSQLUpdate
        Dim loCmd As New SqlCommand(lsSql, conexao)

        loCmd.Parameters.Add("@Dt_Instalacao", SqlDbType.DateTime, 10, "Dt_Instalacao")
        loCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        loCmd.Parameters.Add("@No_Release", SqlDbType.Int, 10, "No_Release")
        loCmd.Parameters.Add("@No_Versao", SqlDbType.Int, 10, "No_Versao")

        Return loCmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the DELETE. Their values are assigned by _excluir,
    ''' not from the arguments passed here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As System.Data.Common.DbCommand
        Dim lsSql As String = PAFECFDALSQL._consultarSQLDelete
        Dim loCmd As New SqlCommand(lsSql, conexao)
        loCmd.Parameters.Add("@No_Release", SqlDbType.Int, 10, "No_Release")
        loCmd.Parameters.Add("@No_Versao", SqlDbType.Int, 10, "No_Versao")

        Return loCmd
    End Function

    ''' <summary>
    ''' Builds the per-row checksum update, keyed by release and version.
    ''' _atualizarCheckSumDeRegistroPAF supplies the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim lsSql As String = PAFECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim loCmd As New SqlCommand(lsSql, conexao)
        loCmd.Parameters.Add("@No_Release", SqlDbType.Int, 10, "No_Release")
        loCmd.Parameters.Add("@No_Versao", SqlDbType.Int, 10, "No_Versao")

        Return loCmd
    End Function

    ''' <summary>
    ''' Returns the table checksum command with no parameters, because the SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL needs none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim lsSql As String = PAFECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim loCmd As New SqlCommand(lsSql, conexao)

        Return loCmd
    End Function
#End Region

End Class
