' Provides the SQL Server data access for LacresMDFe records: queries, insert, update, delete, an
' existence test, and identifier and checksum lookups. All SQL text comes from LacresMDFeDALSQL,
' and each method wraps it in a SqlCommand on the open connection held by BancoDeDados.Conexao.
' The lookup methods pass the same filter arguments to the SQL builder and to the parameter list,
' so the two must agree on which filters are active. The write methods get an empty parameterized
' command from the private _consultarComando helpers and then fill in the values. Every
' SqlException is rethrown as ExecuteSqlException, with a message built from the command and the
' original error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class LacresMDFeDALSqlServer
    Implements ILacresMDFeDAL

#Region "Consultar"

    ''' <summary>
    ''' Returns an open reader over the matching rows; the caller owns it and must close it before
    ''' running another reader on the same connection. An Integer argument of 0 (Nothing) or a blank
    ''' description means "no filter", so no parameter is added for it. The SQL builder receives the
    ''' same values and must emit the matching placeholders only in those cases.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional DsLacreMDFe As String = "", Optional NoMDFe As Integer = Nothing) As System.Data.Common.DbDataReader Implements ILacresMDFeDAL._consultar
        Dim SQL As String = LacresMDFeDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsLacreMDFe, NoMDFe)
        ' DirectCast raises InvalidCastException if the connection is not a SqlConnection.
        Dim Cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Comparing an Integer to Nothing tests for 0, so a real key of 0 can never be used as a
        ' filter.
        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' DsLacreMDFe must not be Nothing, because Trim is called on it. Whitespace-only text such
        ' as "  " counts as blank and is skipped, while non-blank text is sent untrimmed.
        If Not DsLacreMDFe.Trim = "" Then
            With Cmd
                .Parameters.Add("@DsLacreMDFe", SqlDbType.VarChar)
                .Parameters("@DsLacreMDFe").Value = DsLacreMDFe
            End With
        End If

        If Not NoMDFe = Nothing Then
            With Cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If
        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            ' The wrapper message is built from the command and the error, so the SQL context of
            ' the failure travels with the exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same filtering rules as _consultar, but all three arguments are required and the
    ''' SQL comes from _obterSQLSelect. It returns an open reader that the caller must close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As System.Data.Common.DbDataReader Implements ILacresMDFeDAL._obter
        Dim SQL As String = LacresMDFeDALSQL._obterSQLSelect(CdPessoaUsuaria, DsLacreMDFe, NoMDFe)
        Dim Cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not DsLacreMDFe.Trim = "" Then
            With Cmd
                .Parameters.Add("@DsLacreMDFe", SqlDbType.VarChar)
                .Parameters("@DsLacreMDFe").Value = DsLacreMDFe
            End With
        End If

        If Not NoMDFe = Nothing Then
            With Cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If
        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Inserts one row from the business object, writing missing values as database NULL. For
    ''' example, CdPessoaUsuaria = 0 sends DBNull rather than 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LacresMDFeBO As LacresMDFeBO) Implements ILacresMDFeDAL._incluir

        Dim Cmd As Data.Common.DbCommand
        Cmd = _consultarComandoIncluir(BDados.Conexao)

        With LacresMDFeBO
            If Not .CdPessoaUsuaria = Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            ' In VB a Nothing string compares equal to String.Empty, so both Nothing and "" become
            ' NULL. Unlike the query methods, text made only of whitespace is stored as given.
            If Not .DsLacreMDFe = String.Empty Then
                Cmd.Parameters("@Ds_LacreMDFe").Value = .DsLacreMDFe
            Else
                Cmd.Parameters("@Ds_LacreMDFe").Value = System.Convert.DBNull
            End If

            ' Only a field holding DBNull.Value is sent as NULL here; any other value, including
            ' False, is written as it is.
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If Not .NoMDFe = Nothing Then
                Cmd.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                Cmd.Parameters("@No_MDFe").Value = System.Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Updates a row using the same NULL mapping as _incluir. All four parameters are filled, so
    ''' the SQL from _consultarSQLUpdate decides which ones identify the row and which ones are
    ''' written.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LacresMDFeBO As LacresMDFeBO) Implements ILacresMDFeDAL._alterar

        Dim Cmd As System.Data.Common.DbCommand
        Cmd = _consultarComandoAtualizar(BDados.Conexao)

        With LacresMDFeBO
            If Not .CdPessoaUsuaria = Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If Not .DsLacreMDFe = String.Empty Then
                Cmd.Parameters("@Ds_LacreMDFe").Value = .DsLacreMDFe
            Else
                Cmd.Parameters("@Ds_LacreMDFe").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If Not .NoMDFe = Nothing Then
                Cmd.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                Cmd.Parameters("@No_MDFe").Value = System.Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes by the three given values. Unlike the insert and update paths, the values are
    ''' assigned without the zero/empty-to-NULL mapping, so 0 or "" is sent literally.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) Implements ILacresMDFeDAL._excluir

        Dim Cmd As Data.Common.DbCommand
        Cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)

        With Cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Ds_LacreMDFe").Value = DsLacreMDFe
            .Parameters("@No_MDFe").Value = NoMDFe
        End With


        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Auxiliares"

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column. With no rows,
    ''' ExecuteScalar returns Nothing, which VB compares equal to String.Empty, so the result is
    ''' False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As Boolean Implements ILacresMDFeDAL._existe
        Dim SQL As String = LacresMDFeDALSQL._existeSQLSelect(CdPessoaUsuaria, DsLacreMDFe, NoMDFe)
        Dim Cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Dim RetornoSQL As String

        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not DsLacreMDFe.Trim = "" Then
            With Cmd
                .Parameters.Add("@DsLacreMDFe", SqlDbType.VarChar)
                .Parameters("@DsLacreMDFe").Value = DsLacreMDFe
            End With
        End If

        If Not NoMDFe = Nothing Then
            With Cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' The scalar is converted implicitly to String; a value such as 1 becomes "1" and
            ' yields True.
            RetornoSQL = Cmd.ExecuteScalar
            If RetornoSQL <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query as an Integer; CInt turns a Nothing result (no
    ''' rows) into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILacresMDFeDAL._consultarIdentificador
        Dim SQL As String = LacresMDFeDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return CInt(Cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum for the given keys, or 0 when the query yields DBNull, because Nothing
    ''' converts to 0 for an Integer return.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As Integer Implements ILacresMDFeDAL._obterNoCheckSum
        Dim SQL As String = LacresMDFeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsLacreMDFe, NoMDFe)
        Dim Cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not DsLacreMDFe.Trim = "" Then
            With Cmd
                .Parameters.Add("@DsLacreMDFe", SqlDbType.VarChar)
                .Parameters("@DsLacreMDFe").Value = DsLacreMDFe
            End With
        End If

        If Not NoMDFe = Nothing Then
            With Cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' The query runs twice, once to test for DBNull and again to fetch the value returned,
            ' so each call reaches the database two times.
            If IsDBNull(Cmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return Cmd.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "_Consultar comando"

    ''' <summary>
    ''' Builds the insert command with its four parameters declared but no values set; _incluir
    ''' fills them. The names here must match the placeholders in the text from _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = LacresMDFeDALSQL._consultarSQLInsert()
        Dim Cmd As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        ' The fourth argument sets SourceColumn, which matters only when the command is used with
        ' a data adapter; here the values are assigned directly.
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' With Size 20, a longer DsLacreMDFe is cut to 20 characters when sent. The size on the
        ' Int and Bit parameters has no effect, since those types have a fixed length.
        Cmd.Parameters.Add("@Ds_LacreMDFe", SqlDbType.VarChar, 20, "Ds_LacreMDFe")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert command, this time for the update SQL;
    ''' _alterar fills in the values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = LacresMDFeDALSQL._consultarSQLUpdate()
        Dim Cmd As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_LacreMDFe", SqlDbType.VarChar, 20, "Ds_LacreMDFe")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")

        Return Cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As System.Data.Common.DbCommand
        Dim SQL As String = LacresMDFeDALSQL._consultarSQLDelete()
        Dim Cmd As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlConnection))


        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_LacreMDFe", SqlDbType.VarChar, 20, "Ds_LacreMDFe")
        Cmd.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        Return Cmd
    End Function

#End Region


End Class
