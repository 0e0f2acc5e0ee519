' Runs the checksum-table reads, writes and checks against SQL Server over the open connection
' held by BancoDeDados. Each public method gets its SQL text from CheckSumTabelaDALSQL, creates a
' SqlCommand on BDados.Conexao, binds the table name (and, for writes, the checksum), then
' executes it. A SqlException is rethrown as ExecuteSqlException, with text from
' ParaString.MergeSqlEParametro that joins the command and the error. The private factories at the
' end declare the parameters, so the write methods only fill in their values.
Imports BriviLio.Valor.Comum.Conversor

Public Class CheckSumTabelaDALSqlServer
    Implements ICheckSumTabelaDAL

#Region "ICheckSumTabelaDAL"

    ''' <summary>
    ''' Returns an open DbDataReader that the caller owns and must close. Without MARS, the
    ''' connection can't run another command while the reader is open.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional NmTabela As String = "") As Common.DbDataReader Implements ICheckSumTabelaDAL._consultar
        Dim strSQL As String = CheckSumTabelaDALSQL._consultarSQLSelect(NmTabela)
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)


        ' The SQL text is built from the same name, so @NmTabela is bound only when the name is
        ' not blank. An empty or all-space name sends no parameter. Because Trim is called on the
        ' name, a Nothing name would fail here before any query runs.
        If NmTabela.Trim <> "" Then
            With strSentenca
                .Parameters.Add("@NmTabela", SqlDbType.VarChar)
                .Parameters("@NmTabela").Value = NmTabela
            End With
        End If

        Try
            ' Only SqlException is wrapped, so the message carries the command's parameters. Any
            ' other exception is rethrown as it is.
            Return strSentenca.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _consultar, but the SQL comes from _obterSQLSelect. The name is always required
    ''' and passed by reference.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As Common.DbDataReader Implements ICheckSumTabelaDAL._obter
        Dim strSQL As String = CheckSumTabelaDALSQL._obterSQLSelect(NmTabela)
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)


        If NmTabela.Trim <> "" Then
            With strSentenca
                .Parameters.Add("@NmTabela", SqlDbType.VarChar)
                .Parameters("@NmTabela").Value = NmTabela
            End With
        End If

        Try
            Return strSentenca.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row using the command from _consultarComandoIncluir. The two parameters already
    ''' exist there, so only their values are set here.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO) Implements ICheckSumTabelaDAL._incluir
        With BDados
            Dim comando As Common.DbCommand = _consultarComandoIncluir(.Conexao)
            With CheckSumTabelaBO
                ' In VB, both Nothing and "" compare equal to String.Empty, so either one is
                ' stored as SQL NULL.
                If .NmTabela <> String.Empty Then
                    comando.Parameters("@Nm_Tabela").Value = .NmTabela
                Else
                    comando.Parameters("@Nm_Tabela").Value = Convert.DBNull
                End If
                ' A checksum that is DBNull goes as NULL; any other value is sent unchanged.
                If Not IsDBNull(.NoCheckSum) Then
                    comando.Parameters("@No_CheckSum").Value = .NoCheckSum
                Else
                    comando.Parameters("@No_CheckSum").Value = Convert.DBNull
                End If
                Try
                    comando.ExecuteNonQuery()
                Catch ex As SqlClient.SqlException
                    Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO) Implements ICheckSumTabelaDAL._alterar
        With BDados
            Dim comando As Common.DbCommand = _consultarComandoAtualizar(.Conexao)
            With CheckSumTabelaBO
                If .NmTabela <> String.Empty Then
                    comando.Parameters("@Nm_Tabela").Value = .NmTabela
                Else
                    comando.Parameters("@Nm_Tabela").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoCheckSum) Then
                    comando.Parameters("@No_CheckSum").Value = .NoCheckSum
                Else
                    comando.Parameters("@No_CheckSum").Value = Convert.DBNull
                End If
                Try
                    comando.ExecuteNonQuery()
                Catch ex As SqlClient.SqlException
                    Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmTabela As String) Implements ICheckSumTabelaDAL._excluir
        With BDados
            Dim comando As Common.DbCommand = _consultarComandoExcluir(.Conexao, NmTabela)
            ' The name is sent as given, with no blank check. An empty name is sent as an empty
            ' string, not as NULL.
            comando.Parameters("@Nm_Tabela").Value = NmTabela
            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the lookup's first column is a non-empty value. The parameter is bound the
    ''' same way as in _consultar.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As Boolean Implements ICheckSumTabelaDAL._existe

        Dim strSQL As String = CheckSumTabelaDALSQL._existeSQLSelect(NmTabela)
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If NmTabela.Trim <> "" Then
            With strSentenca
                .Parameters.Add("@NmTabela", SqlDbType.VarChar)
                .Parameters("@NmTabela").Value = NmTabela
            End With
        End If

        Dim msg As String

        Try
            ' ExecuteScalar returns Nothing when there is no row. Nothing assigned to a String is
            ' Nothing, which VB treats as equal to "". So a missing row gives False.
            msg = strSentenca.ExecuteScalar
            If msg <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query without parameters and converts the single scalar it returns to
    ''' Integer.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICheckSumTabelaDAL._consultarIdentificador
        Dim strSQL As String = CheckSumTabelaDALSQL._consultarSQLSelectIdentificador()
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Try
            Return strSentenca.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for the table, or 0 when the query yields NULL.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As Integer Implements ICheckSumTabelaDAL._obterNoCheckSum
        Dim strSQL As String = CheckSumTabelaDALSQL._obterNoCheckSumSQLSelect(NmTabela)
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If NmTabela.Trim <> "" Then
            With strSentenca
                .Parameters.Add("@NmTabela", SqlDbType.VarChar)
                .Parameters("@NmTabela").Value = NmTabela
            End With
        End If

        Try
            ' The scalar is read once for the DBNull test. When it is not null, the query runs a
            ' second time, and that second result is converted to Integer.
            If IsDBNull(strSentenca.ExecuteScalar()) Then
                Return 0
            Else
                Return strSentenca.ExecuteScalar()
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record update from _obterComandoCheckSumDeRegistroPAF for one table name.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO) Implements ICheckSumTabelaDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With CheckSumTabelaBO

                ' Unlike _incluir, this only tests for Nothing. An empty string is therefore sent
                ' as "" rather than NULL.
                If .NmTabela IsNot Nothing Then
                    comando.Parameters("@Nm_Tabela").Value = .NmTabela
                Else
                    comando.Parameters("@Nm_Tabela").Value = Convert.DBNull
                End If
                Try
                    comando.ExecuteNonQuery()
                Catch ex As SqlClient.SqlException
                    Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update with no parameters. Its scope is whatever
    ''' _selectUpDateCheckSumDeTabelaPAFSQL covers.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICheckSumTabelaDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Any other number gives False.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICheckSumTabelaDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = CheckSumTabelaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Dim retorno As Boolean = False
        Try
            ' The comparison is late-bound on the Object returned by ExecuteScalar. For example, a
            ' result of 0 gives True and a result of 3 gives False.
            If strSentenca.ExecuteScalar = 0 Then retorno = True
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO) As Boolean Implements ICheckSumTabelaDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = CheckSumTabelaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim strSentenca As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        ' This query uses @Nm_Tabela with an underscore, while the lookups above use @NmTabela.
        ' Each SQL text must use the matching name.
        strSentenca.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        With CheckSumTabelaBO

            ' As in _atualizarCheckSumDeRegistroPAF, only Nothing becomes NULL, so an empty name
            ' is sent as "".
            If .NmTabela IsNot Nothing Then
                strSentenca.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                strSentenca.Parameters("@Nm_Tabela").Value = Convert.DBNull
            End If

            Dim retorno As Boolean = False
            Try
                If strSentenca.ExecuteScalar = 0 Then retorno = True
                Return retorno
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(strSentenca, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

#End Region

#Region "Rotinas privadas para acesso ao Banco de Dados"

    ''' <summary>
    ''' Builds the insert command with both parameters declared and no values. _incluir then assigns
    ''' the values before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = CheckSumTabelaDALSQL._consultarSQLInsert

        Dim COMANDO As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)
        ' The size 100 caps what SqlClient sends. A longer name is cut to its first 100 characters
        ' for input.
        COMANDO.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        COMANDO.Parameters.Add("@No_CheckSum", SqlDbType.Int, 10, "No_CheckSum")

        Return COMANDO
    End Function

    ''' <summary>
    ''' Builds the update command with the same two parameters as the insert, so _alterar can fill
    ''' them the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = CheckSumTabelaDALSQL._consultarSQLUpdate

        Dim COMANDO As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        COMANDO.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        COMANDO.Parameters.Add("@No_CheckSum", SqlDbType.Int, 10, "No_CheckSum")

        Return COMANDO
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef NmTabela As String) As Common.DbCommand
        Dim strSQL As String = CheckSumTabelaDALSQL._consultarSQLDelete

        Dim COMANDO As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)
        COMANDO.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return COMANDO
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = CheckSumTabelaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim COMANDO As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        COMANDO.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return COMANDO
    End Function

    ''' <summary>
    ''' Builds the table-level checksum update, which has no parameters, so the command is returned
    ''' as soon as it is created.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = CheckSumTabelaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlClient.SqlCommand(strSQL, conexao)
    End Function

#End Region

End Class
