' Provides SQL Server data access for release-key records, which are identified by serial number.
' It supports querying, fetching, inserting, updating, deleting, existence checks, and reading,
' updating and validating checksums at both record and table level. Each interface method takes
' its SQL text from ChaveLiberacaoDALSQL and builds a SqlCommand on the caller's BDados.Conexao,
' which must already be open. It then binds parameters and executes the command. Any SqlException
' is rethrown as ExecuteSqlException, with the command merged into the message and the original
' kept as the inner exception. Insert, update, delete and record-checksum updates get their
' parameterized commands from the private builders at the end, and each method fills in the values
' itself.
Imports System.Data.OleDb
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

Public Class ChaveLiberacaoDALSqlServer
    Implements BriviLio.Valor.IChaveLiberacaoDAL

    ''' <summary>
    ''' Returns an open reader on the shared connection, and the caller must close it. Either filter
    ''' can be left out, and a parameter is added only for a filter that was given. The SQL text is
    ''' built from the same two arguments, so if the text contains a placeholder whose parameter was
    ''' not added here, execution fails.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal DtLiberacao As DateTime = Nothing,
                                Optional ByVal NoSerie As String = "") As System.Data.Common.DbDataReader Implements IChaveLiberacaoDAL._consultar
        Dim sql As String = ChaveLiberacaoDALSQL._consultarSQLSelect(DtLiberacao, NoSerie)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        ' In VB, Nothing for a DateTime is DateTime.MinValue, so passing the default date skips
        ' the date filter rather than filtering on that date.
        If DtLiberacao <> Nothing Then
            With cmd
                .Parameters.Add("@DtLiberacao", SqlDbType.DateTime)
                .Parameters("@DtLiberacao").Value = DtLiberacao
            End With
        End If
        ' A serial made only of spaces, such as "  ", counts as absent. When a serial is bound,
        ' its untrimmed value is sent. Trim is called directly, so NoSerie must not be Nothing.
        If NoSerie.Trim <> "" Then
            With cmd
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro is given the command so the wrapped message can carry the SQL and
            ' its bound values, while the SqlException stays available as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as _consultar with the serial as the only filter, and the caller again owns the
    ''' returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As Comum.BancoDeDados, ByRef NoSerie As String) As System.Data.Common.DbDataReader Implements BriviLio.Valor.IChaveLiberacaoDAL._obter
        Dim sql As String = ChaveLiberacaoDALSQL._obterSQLSelect(NoSerie)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        If NoSerie.Trim <> "" Then
            With cmd
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command and translates "no value" markers on the business object into
    ''' DBNull, so that these columns are stored as SQL NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As Comum.BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO) Implements BriviLio.Valor.IChaveLiberacaoDAL._incluir
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoIncluir(BDados.Conexao)

        'Efetuado a inclusão do item
        With ChaveLiberacaoBO
            ' A missing description becomes NULL, and any other value, including an empty string,
            ' is sent as it is.
            If .DsChaveLiberacao IsNot Nothing Then
                Comando.Parameters("@Ds_ChaveLiberacao").Value = .DsChaveLiberacao
            Else
                Comando.Parameters("@Ds_ChaveLiberacao").Value = Convert.DBNull
            End If
            ' DateTime.MinValue (the VB Nothing date) is treated as "no date" and stored as NULL.
            If .DtLiberacao <> Nothing Then
                Comando.Parameters("@Dt_Liberacao").Value = .DtLiberacao
            Else
                Comando.Parameters("@Dt_Liberacao").Value = Convert.DBNull
            End If
            ' The flag is sent unchanged unless it already holds DBNull, in which case NULL is
            ' sent explicitly.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' VB string comparison treats Nothing as equal to String.Empty, so both a Nothing
            ' serial and "" are stored as NULL.
            If .NoSerie <> String.Empty Then
                Comando.Parameters("@No_Serie").Value = .NoSerie
            Else
                Comando.Parameters("@No_Serie").Value = Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same four bindings and the same null rules as _incluir, so a change to one mapping
    ''' should be made in both methods. Which row is changed depends on how the update SQL uses the
    ''' bound values.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As Comum.BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO) Implements BriviLio.Valor.IChaveLiberacaoDAL._alterar
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoAtualizar(BDados.Conexao)

        With ChaveLiberacaoBO
            If .DsChaveLiberacao IsNot Nothing Then
                Comando.Parameters("@Ds_ChaveLiberacao").Value = .DsChaveLiberacao
            Else
                Comando.Parameters("@Ds_ChaveLiberacao").Value = Convert.DBNull
            End If
            If .DtLiberacao <> Nothing Then
                Comando.Parameters("@Dt_Liberacao").Value = .DtLiberacao
            Else
                Comando.Parameters("@Dt_Liberacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoSerie <> String.Empty Then
                Comando.Parameters("@No_Serie").Value = .NoSerie
            Else
                Comando.Parameters("@No_Serie").Value = Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Removes the record or records selected by the delete SQL for this serial.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As Comum.BancoDeDados, ByRef NoSerie As String) Implements BriviLio.Valor.IChaveLiberacaoDAL._excluir

        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoExcluir(BDados.Conexao, NoSerie)

        ' Unlike insert and update, this binds the serial as it is, so an empty string is sent as
        ' "" and not as NULL.
        Comando.Parameters("@No_Serie").Value = NoSerie
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column for the given serial.
    ''' </summary>
    Private Function _existe(ByRef BDados As Comum.BancoDeDados, ByRef NoSerie As String) As Boolean Implements IChaveLiberacaoDAL._existe
        Dim sql As String = ChaveLiberacaoDALSQL._existeSQLSelect(NoSerie)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim resultado As String
        If NoSerie.Trim <> "" Then
            With cmd
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If
        Try
            ' The scalar result is converted to String. When there are no rows the result is
            ' Nothing, which compares equal to String.Empty in VB, so the method returns False. A
            ' value such as "ABC" makes it return True.
            resultado = cmd.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of the identifier query, converted implicitly to
    ''' Integer. A query that returns no rows yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As Comum.BancoDeDados) As Integer Implements BriviLio.Valor.IChaveLiberacaoDAL._consultarIdentificador
        Dim sql As String = ChaveLiberacaoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for the serial, or 0 when the database value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As Comum.BancoDeDados, ByRef NoSerie As String) As Integer Implements BriviLio.Valor.IChaveLiberacaoDAL._obterNoCheckSum
        Dim sql As String = ChaveLiberacaoDALSQL._obterNoCheckSumSQLSelect(NoSerie)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        If NoSerie.Trim <> "" Then
            With cmd
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to get the value returned.
            ' For example, a stored checksum of 1234 costs two round trips and returns 1234, while
            ' a NULL checksum costs one round trip and returns 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record, identified by its release date and serial, using the
    ''' command built by _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As Comum.BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO) Implements BriviLio.Valor.IChaveLiberacaoDAL._atualizarCheckSumDeRegistroPAF

        Dim Comando As System.Data.Common.DbCommand
        Comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ChaveLiberacaoBO
            If .DtLiberacao <> Nothing Then
                Comando.Parameters("@Dt_Liberacao").Value = .DtLiberacao
            Else
                Comando.Parameters("@Dt_Liberacao").Value = Convert.DBNull
            End If
            ' Only a Nothing serial becomes NULL here. An empty string is sent as "", which
            ' differs from the String.Empty rule in _incluir and _alterar.
            If .NoSerie IsNot Nothing Then
                Comando.Parameters("@No_Serie").Value = .NoSerie
            Else
                Comando.Parameters("@No_Serie").Value = Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the table-level checksum update, which takes no parameters, so its effect depends
    ''' entirely on the SQL text.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) Implements BriviLio.Valor.IChaveLiberacaoDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As System.Data.Common.DbCommand
        Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The table is treated as valid only when the validation query returns exactly 0. Any other
    ''' count, such as 3, makes the method return False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) As Boolean Implements BriviLio.Valor.IChaveLiberacaoDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = ChaveLiberacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Starts as False so that every non-zero result falls through to invalid.
        Dim ok As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                ok = True
            End If
            Return ok
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one record's checksum with the same date and serial bindings as the record update,
    ''' except that the parameters are declared inline here and not through a builder. The method
    ''' returns True only when the scalar result is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As Comum.BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO) As Boolean Implements BriviLio.Valor.IChaveLiberacaoDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ChaveLiberacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim ok As Boolean

        ' Sizes and source columns match _obterComandoCheckSumDeRegistroPAF, and keeping them
        ' aligned keeps validation consistent with the update.
        cmd.Parameters.Add("@Dt_Liberacao", SqlDbType.DateTime, 10, "Dt_Liberacao")
        cmd.Parameters.Add("@No_Serie", SqlDbType.VarChar, 32, "No_Serie")

        With ChaveLiberacaoBO
            If .DtLiberacao <> Nothing Then
                cmd.Parameters("@Dt_Liberacao").Value = .DtLiberacao
            Else
                cmd.Parameters("@Dt_Liberacao").Value = Convert.DBNull
            End If
            If .NoSerie IsNot Nothing Then
                cmd.Parameters("@No_Serie").Value = .NoSerie
            Else
                cmd.Parameters("@No_Serie").Value = Convert.DBNull
            End If
        End With

        Try
            If cmd.ExecuteScalar = 0 Then
                ok = True
            End If
            Return ok
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region " _consultarComando "

    ''' <summary>
    ''' Creates the insert command with typed parameters and leaves their values for _incluir to
    ''' fill. The source-column names only matter to data adapters, not to direct ExecuteNonQuery
    ''' calls.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = ChaveLiberacaoDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(sql, conexao)
        'Start Without ID
        Comando.Parameters.Add("@Ds_ChaveLiberacao", SqlDbType.VarChar, 10, "Ds_ChaveLiberacao")
        Comando.Parameters.Add("@Dt_Liberacao", SqlDbType.DateTime, 10, "Dt_Liberacao")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_Serie", SqlDbType.VarChar, 32, "No_Serie")
        'End Without ID

        Return Comando

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, because _alterar binds the same four
    ''' names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = ChaveLiberacaoDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(sql, conexao)

        'Start Without ID
        Comando.Parameters.Add("@Ds_ChaveLiberacao", SqlDbType.VarChar, 10, "Ds_ChaveLiberacao")
        Comando.Parameters.Add("@Dt_Liberacao", SqlDbType.DateTime, 10, "Dt_Liberacao")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_Serie", SqlDbType.VarChar, 32, "No_Serie")
        'End Without ID

        Return Comando
    End Function

    ''' <summary>
    ''' Declares only the serial parameter, and _excluir assigns its value after the command is
    ''' returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef NoSerie As String) As System.Data.Common.DbCommand
        Dim sql As String = ChaveLiberacaoDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(sql, conexao)
        Comando.Parameters.Add("@No_Serie", SqlDbType.VarChar, 32, "No_Serie")
        Return Comando
    End Function

    ''' <summary>
    ''' Builds the command for the per-record checksum update, which is keyed by release date and
    ''' serial.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = ChaveLiberacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(sql, conexao)
        Comando.Parameters.Add("@Dt_Liberacao", SqlDbType.DateTime, 10, "Dt_Liberacao")
        Comando.Parameters.Add("@No_Serie", SqlDbType.VarChar, 32, "No_Serie")
        Return Comando
    End Function

    ''' <summary>
    ''' Builds the table-level checksum update, which has no parameters to declare.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = ChaveLiberacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(sql, conexao)
        Return Comando
    End Function

#End Region
End Class
