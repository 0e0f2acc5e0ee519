' Reads and writes rows that link a CEST code to an NCM chapter on SQL Server. Each method gets
' its SQL text from NCMCapituloCESTDALSQL and builds a SqlCommand on the connection held by
' BancoDeDados. It binds the key values, runs the command, and wraps any SqlException in
' ExecuteSqlException together with the command's parameter text. The helpers in the Auxiliar
' region return commands whose parameters are declared but hold no values, and the caller fills
' them just before executing. Nothing here opens or closes the connection, so it must already be
' open, and readers returned from _consultar and _obter stay attached to it.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class NCMCapituloCESTDALSqlServer
    Implements INCMCapituloCESTDAL

    ''' <summary>
    ''' Optional filters use sentinels: an empty CdCEST or a CdNCMCapitulo of -1 means "not
    ''' supplied". The same arguments go to the SQL builder, and a parameter is added only for a
    ''' filter that was supplied.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdCEST As String = "",
                                Optional ByVal CdNCMCapitulo As Integer = -1) As Common.DbDataReader Implements INCMCapituloCESTDAL._consultar
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._consultarSQLSelect(CdCEST, CdNCMCapitulo)

        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))

        ' Trim makes a whitespace-only code count as absent, so "   " adds no @CdCEST, while
        ' "0101" adds it with that untrimmed value.
        If (Not CdCEST.Trim = "") Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If (Not CdNCMCapitulo = -1) Then
            With comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If


        Try
            ' The caller owns the returned reader and must close it, since the command and
            ' connection stay in use until it does.
            Return comando.ExecuteReader()
        Catch excecao As SqlException
            ' The message merges the command and its parameter values with the SQL error, and the
            ' original exception is kept as the inner one.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) As Common.DbDataReader Implements INCMCapituloCESTDAL._obter
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._obterSQLSelect(CdCEST, CdNCMCapitulo)

        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))

        If (Not CdCEST.Trim = "") Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If (Not CdNCMCapitulo = -1) Then
            With comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If


        Try
            Return comando.ExecuteReader()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMCapituloCESTBO As NCMCapituloCESTBO) Implements INCMCapituloCESTDAL._incluir
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With NCMCapituloCESTBO

            ' An empty code is sent as SQL NULL rather than as an empty string.
            If (Not .CdCEST = String.Empty) Then
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                comando.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            ' A chapter of -1 is stored as NULL, which matches the -1 sentinel used by the query
            ' methods.
            If (Not .CdNCMCapitulo = -1) Then
                comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            ' NULL is written only when IcSincronizado itself holds DBNull; any other value is
            ' passed through as is.
            If (Not IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Updates use the same three parameters and the same NULL mapping as _incluir. Which row is
    ''' changed depends entirely on the text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMCapituloCESTBO As NCMCapituloCESTBO) Implements INCMCapituloCESTDAL._alterar
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With NCMCapituloCESTBO

            If (Not .CdCEST = String.Empty) Then
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                comando.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            If (Not .CdNCMCapitulo = -1) Then
                comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Unlike insert and update, no sentinel mapping happens here: an empty code or a chapter of -1
    ''' is sent literally, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) Implements INCMCapituloCESTDAL._excluir
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCEST, CdNCMCapitulo)
        comando.Parameters("@Cd_CEST").Value = CdCEST
        comando.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
        Try
            comando.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Runs the existence query with the same optional-filter binding as _consultar and interprets
    ''' its first column as text.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) As Boolean Implements INCMCapituloCESTDAL._existe
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._existeSQLSelect(CdCEST, CdNCMCapitulo)

        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))

        If (Not CdCEST.Trim = "") Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If (Not CdNCMCapitulo = -1) Then
            With comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        Try
            ' If no row comes back, ExecuteScalar gives Nothing. CType leaves it as Nothing, and
            ' VB's string comparison treats Nothing as equal to String.Empty, so the method
            ' returns False.
            Dim dValue As String = CType(comando.ExecuteScalar(), String)

            ' Any non-empty result counts as found. For example, a numeric 1 converted by CType
            ' becomes "1" and yields True.
            If (Not dValue = String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try


    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador as an Integer. If there is no
    ''' row, ExecuteScalar gives Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMCapituloCESTDAL._consultarIdentificador
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))

        Try
            Return CInt(comando.ExecuteScalar())
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) As Integer Implements INCMCapituloCESTDAL._obterNoCheckSum
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._obterNoCheckSumSQLSelect(CdCEST, CdNCMCapitulo)

        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))

        If (Not CdCEST.Trim = "") Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If (Not CdNCMCapitulo = 0) Then
            With comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If


        Try
            ' The scalar query runs twice: first to test for a NULL checksum, which is reported as
            ' 0, and then again to read the value that is returned.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            End If

            Return CType(comando.ExecuteScalar(), Integer)

        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one row identified by code and chapter. The key values are mapped
    ''' to NULL by the same empty and -1 rules as _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMCapituloCESTBO As NCMCapituloCESTBO) Implements INCMCapituloCESTDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NCMCapituloCESTBO

            If (Not .CdCEST = String.Empty) Then
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                comando.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            If (Not .CdNCMCapitulo = -1) Then
                comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub
    ''' <summary>
    ''' Updates the table-level checksum. The command has no parameters, so the whole statement
    ''' comes from _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMCapituloCESTDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMCapituloCESTDAL._validarCheckSumDeTabelaPAF
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))
        Dim valida As Boolean = False

        Try
            ' The table is treated as valid only when the query returns the number 0. Any other
            ' count, such as 3, leaves valida False.
            If comando.ExecuteScalar = 0 Then
                valida = True
            End If
            Return valida
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMCapituloCESTBO As NCMCapituloCESTBO) As Boolean Implements INCMCapituloCESTDAL._validarCheckSumDeRegistroPAF
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(_stringSQL, CType(BDados.Conexao, SqlConnection))
        Dim valida As Boolean

        With NCMCapituloCESTBO

            If (Not .CdCEST = String.Empty) Then
                comando.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST").Value = .CdCEST
            End If

            If (Not .CdNCMCapitulo = -1) Then
                comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo").Value = .CdNCMCapitulo
            End If

        End With

        Try
            ' Like the table check, only a scalar equal to 0 sets valida to True. The local starts
            ' as False, so any other result returns False.
            If comando.ExecuteScalar = 0 Then
                valida = True
            End If
            Return valida
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

#Region "Auxiliar"
    ''' <summary>
    ''' Builds the insert command with typed parameters but no values, and _incluir assigns the
    ''' values. The third argument of Add is the size and the fourth is the source column name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As Common.DbCommand
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(_stringSQL, CType(conexao, SqlConnection))

        With comando
            ' VarChar size 7 makes SqlClient truncate longer strings when sending, so "123456789"
            ' would go out as "1234567". For the Int and Bit parameters the size is ignored,
            ' because those types have a fixed length.
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert command so that _alterar can fill them in
    ''' the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As Common.DbCommand
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._consultarSQLUpdate()
        Dim comando As New SqlClient.SqlCommand(_stringSQL, CType(conexao, SqlConnection))

        With comando
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Only the two key parameters are declared here. _excluir sets their values from its own
    ''' arguments.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) As DbCommand
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._consultarSQLDelete()
        Dim comando As New SqlClient.SqlCommand(_stringSQL, CType(conexao, SqlConnection))

        With comando
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Declares only the two key parameters used to find the row whose checksum is recomputed.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As Common.DbCommand
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(_stringSQL, CType(conexao, SqlClient.SqlConnection))

        With comando

            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")

        End With

        Return comando

    End Function

    ''' <summary>
    ''' Returns a command with no parameters for the table-wide checksum update.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As Common.DbCommand
        Dim _stringSQL As String = NCMCapituloCESTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(_stringSQL, CType(conexao, SqlClient.SqlConnection))


        Return comando

    End Function
#End Region

End Class
