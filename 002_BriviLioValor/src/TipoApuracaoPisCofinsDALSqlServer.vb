' Reads and writes TipoApuracaoPisCofins rows on SQL Server through the ITipoApuracaoPisCofinsDAL
' interface. Each method takes its SQL text from TipoApuracaoPisCofinsDALSQL and runs it on the
' connection held by the caller's BancoDeDados. Query methods bind the key
' NoOpcaoTributacaoReceitaFederal only when it is non-zero. Insert, update, delete and row
' checksum commands instead come from the private builders at the end, which declare the
' parameters before the calling method fills in their values. No method opens, closes or disposes
' the connection, so BDados.Conexao must already be open, and every SqlException is rethrown as
' ExecuteSqlException carrying the command details.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Classe manipula os dados referenciado ao objeto TipoApuracaoPisCofinsBO
''' </summary>
Public Class TipoApuracaoPisCofinsDALSqlServer
    Implements ITipoApuracaoPisCofinsDAL

    ''' <summary>
    ''' Returns an open reader over the rows produced by _consultarSQLSelect. The caller owns the
    ''' reader and must close it, because a SqlConnection without MARS accepts no other command
    ''' while a reader is open.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NoOpcaoTributacaoReceitaFederal As Int32 = 0) As System.Data.Common.DbDataReader Implements ITipoApuracaoPisCofinsDAL._consultar
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._consultarSQLSelect(NoOpcaoTributacaoReceitaFederal)

        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        ' The default 0 means no key, so no parameter is added. The SQL text built for 0 must
        ' therefore not reference @NoOpcaoTributacaoReceitaFederal, or execution fails.
        If NoOpcaoTributacaoReceitaFederal <> 0 Then
            With Cmd
                .Parameters.Add("@NoOpcaoTributacaoReceitaFederal", SqlDbType.Int)
                .Parameters("@NoOpcaoTributacaoReceitaFederal").Value = NoOpcaoTributacaoReceitaFederal
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch e As SqlClient.SqlException
            ' Wraps the SQL error in a message that MergeSqlEParametro builds from the command and
            ' the error, and keeps the SqlException as the inner exception for callers that
            ' inspect it.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as _consultar but uses _obterSQLSelect for a single key. The key is
    ''' passed ByRef yet is never changed here, and the caller must close the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As System.Int32) As System.Data.Common.DbDataReader Implements ITipoApuracaoPisCofinsDAL._obter
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._obterSQLSelect(NoOpcaoTributacaoReceitaFederal)

        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If NoOpcaoTributacaoReceitaFederal <> 0 Then
            With Cmd
                .Parameters.Add("@NoOpcaoTributacaoReceitaFederal", SqlDbType.Int)
                .Parameters("@NoOpcaoTributacaoReceitaFederal").Value = NoOpcaoTributacaoReceitaFederal
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with its three parameters declared, fills each one from the
    ''' business object and executes it. The count of affected rows is discarded.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO) Implements ITipoApuracaoPisCofinsDAL._incluir
        Dim Cmd As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With TipoApuracaoPisCofinsBO
            ' A key of 0 is sent as NULL rather than 0. For example, an object with
            ' NoOpcaoTributacaoReceitaFederal = 0 inserts NULL into the key column.
            If .NoOpcaoTributacaoReceitaFederal <> 0 Then
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = .NoOpcaoTributacaoReceitaFederal
            Else
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = Convert.DBNull
            End If
            ' Nothing becomes NULL, while an empty string is sent as an empty string. Text longer
            ' than the declared size of 50 is cut to 50 characters when sent.
            If .DsTipoApuracaoPisCofins IsNot Nothing Then
                Cmd.Parameters("@Ds_TipoApuracaoPisCofins").Value = .DsTipoApuracaoPisCofins
            Else
                Cmd.Parameters("@Ds_TipoApuracaoPisCofins").Value = Convert.DBNull
            End If
            ' Only a DBNull value is mapped to NULL. Any other value, including False, is sent as
            ' it is.
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors _incluir with the update text and the same null rules. Which row changes depends on
    ''' how _consultarSQLUpdate uses the key parameter.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO) Implements ITipoApuracaoPisCofinsDAL._alterar
        Dim Cmd As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With TipoApuracaoPisCofinsBO
            If .NoOpcaoTributacaoReceitaFederal <> 0 Then
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = .NoOpcaoTributacaoReceitaFederal
            Else
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = Convert.DBNull
            End If
            If .DsTipoApuracaoPisCofins IsNot Nothing Then
                Cmd.Parameters("@Ds_TipoApuracaoPisCofins").Value = .DsTipoApuracaoPisCofins
            Else
                Cmd.Parameters("@Ds_TipoApuracaoPisCofins").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' The key is bound unconditionally here, so 0 is sent as 0 and not as NULL, unlike in insert
    ''' and update.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As Int32) Implements ITipoApuracaoPisCofinsDAL._excluir
        ' The builder accepts the key but only declares the parameter; the value is assigned on
        ' the next line.
        Dim Cmd As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, NoOpcaoTributacaoReceitaFederal)
        Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = NoOpcaoTributacaoReceitaFederal
        Try
            Cmd.ExecuteNonQuery()
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the scalar, read as a string, is non-empty. A query that yields no row
    ''' gives Nothing, which VB compares as equal to String.Empty, so a missing key returns False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As Int32) As Boolean Implements ITipoApuracaoPisCofinsDAL._existe
        Dim Resultado As String
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._existeSQLSelect(NoOpcaoTributacaoReceitaFederal)

        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If NoOpcaoTributacaoReceitaFederal <> 0 Then
            With Cmd
                .Parameters.Add("@NoOpcaoTributacaoReceitaFederal", SqlDbType.Int)
                .Parameters("@NoOpcaoTributacaoReceitaFederal").Value = NoOpcaoTributacaoReceitaFederal
            End With
        End If


        Try
            Resultado = CType(Cmd.ExecuteScalar(), String)
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador converted to Int32. It takes no key
    ''' and binds no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As System.Int32 Implements ITipoApuracaoPisCofinsDAL._consultarIdentificador
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._consultarSQLSelectIdentificador
        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Try
            Return CType(Cmd.ExecuteScalar(), Int32)
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for the key. When the column holds NULL it returns Nothing,
    ''' which as an Int32 is 0, so a checksum of 0 can't be told apart from NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As System.Int32) As System.Int32 Implements ITipoApuracaoPisCofinsDAL._obterNoCheckSum
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._obterNoCheckSumSQLSelect(NoOpcaoTributacaoReceitaFederal)

        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If NoOpcaoTributacaoReceitaFederal <> 0 Then
            With Cmd
                .Parameters.Add("@NoOpcaoTributacaoReceitaFederal", SqlDbType.Int)
                .Parameters("@NoOpcaoTributacaoReceitaFederal").Value = NoOpcaoTributacaoReceitaFederal
            End With
        End If

        Try
            ' The command is executed once for the NULL test and again to read the value, so the
            ' query runs twice when the result is not NULL.
            If IsDBNull(Cmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return CType(Cmd.ExecuteScalar(), Int32)
            End If
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-row checksum update for the object's key, sending NULL when the key is 0. Only
    ''' the key is read from the object.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO) Implements ITipoApuracaoPisCofinsDAL._atualizarCheckSumDeRegistroPAF
        Dim Cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TipoApuracaoPisCofinsBO
            If .NoOpcaoTributacaoReceitaFederal <> 0 Then
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = .NoOpcaoTributacaoReceitaFederal
            Else
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which has no parameters, and discards the count of
    ''' affected rows.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoApuracaoPisCofinsDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0; for example, 0 gives True and 3 gives False. The
    ''' comparison is late-bound on the Object returned by ExecuteScalar.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoApuracaoPisCofinsDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Resultado As Boolean = False

        Try
            If Cmd.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum by binding the key, as NULL when it is 0, and returning True only
    ''' when the scalar equals 0. Resultado starts as False by default, so any other value returns
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO) As Boolean Implements ITipoApuracaoPisCofinsDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Resultado As Boolean
        ' Here the key uses the underscored name @No_OpcaoTributacaoReceitaFederal, as in the
        ' builders below, and not the name used by the query methods above.
        Cmd.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")

        With TipoApuracaoPisCofinsBO
            If .NoOpcaoTributacaoReceitaFederal <> 0 Then
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = .NoOpcaoTributacaoReceitaFederal
            Else
                Cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = Convert.DBNull
            End If
        End With

        Try
            If Cmd.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

#Region " Metodos auxiliares "

    ''' <summary>
    ''' Declares the insert parameters without values, and _incluir fills them in. Their names must
    ''' match the placeholders in _consultarSQLInsert, and each one carries a source column name of
    ''' the same spelling.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._consultarSQLInsert

        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")
        Cmd.Parameters.Add("@Ds_TipoApuracaoPisCofins", SqlDbType.VarChar, 50, "Ds_TipoApuracaoPisCofins")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert builder, for use by _alterar with
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._consultarSQLUpdate
        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(conexao, SqlConnection))

        Cmd.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")
        Cmd.Parameters.Add("@Ds_TipoApuracaoPisCofins", SqlDbType.VarChar, 50, "Ds_TipoApuracaoPisCofins")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares only the key parameter for _consultarSQLDelete. The key argument is not read here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef NoOpcaoTributacaoReceitaFederal As Int32) As Common.DbCommand
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._consultarSQLDelete
        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")
        Return Cmd
    End Function

    ''' <summary>
    ''' Declares only the key parameter for the per-row checksum update, and
    ''' _atualizarCheckSumDeRegistroPAF fills it in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim Cmd = New SqlClient.SqlCommand(SQL, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")
        Return Cmd
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update command with no parameters declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoApuracaoPisCofinsDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlClient.SqlCommand(SQL, CType(conexao, SqlConnection))
    End Function

#End Region

End Class
