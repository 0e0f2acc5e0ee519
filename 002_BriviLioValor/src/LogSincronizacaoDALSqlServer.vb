' Sync-log data access for SQL Server: each interface method gets its SQL text from
' LogSincronizacaoDALSQL, builds a SqlCommand on the caller's BancoDeDados.Conexao, binds
' parameters and runs it. The class holds no state of its own, and the caller owns the connection,
' which must be open before any call. The read methods return a live data reader or a scalar. The
' write methods fill commands whose parameters are declared in advance by the private builders at
' the end of the class. Each method wraps a SqlException in ExecuteSqlException, whose message
' comes from MergeSqlEParametro using the command, and keeps the original as the inner exception.
Imports System.Data.SqlClient


Public Class LogSincronizacaoDALSqlServer
    Implements ILogSincronizacaoDAL
#Region "Métodos Públicos"

#Region "_consultar"
    ''' <summary>
    ''' Filtered query on the log. The same filter values go to the SQL builder and decide which
    ''' placeholders get bound here, so a filter only takes effect when it passes the matching test
    ''' below. The returned reader stays open on the caller's connection, and the caller must close
    ''' it.
    ''' </summary>
    Private Function consultar(ByRef BDados As BancoDeDados, _
                                     Optional ByVal DsChave As String = "", _
                                     Optional ByVal DsEvento As String = "", _
                                     Optional ByVal HrSincronizacaoInicial As Date = #12:00:00 AM#, _
                                     Optional ByVal HrSincronizacaoFinal As Date = #12:00:00 AM#, _
                                     Optional ByVal IdSincronizacao As Integer = 0, _
                                     Optional ByVal NmTabela As String = "") As System.Data.Common.DbDataReader Implements ILogSincronizacaoDAL._consultar
        Dim drLogSincronizacao As SqlDataReader
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._consultarSQLSelect(DsChave, _
                                       DsEvento, _
                                       HrSincronizacaoInicial, _
                                       HrSincronizacaoFinal, _
                                       IdSincronizacao, _
                                       NmTabela)

        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)


        ' Trim makes a blank or whitespace-only key count as "no filter". Passing Nothing instead
        ' of the default "" raises a NullReferenceException at this call.
        If DsChave.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsChave", SqlDbType.VarChar)
                .Parameters("@DsChave").Value = DsChave
            End With
        End If


        If DsEvento.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsEvento", SqlDbType.VarChar)
                .Parameters("@DsEvento").Value = DsEvento
            End With
        End If


        ' The midnight literal is the default Date value, so it means "not given". Both bounds
        ' must be set to bind the range: with only HrSincronizacaoInicial set, the test is False
        ' and neither date parameter is added.
        If HrSincronizacaoInicial <> #12:00:00 AM# And HrSincronizacaoFinal <> #12:00:00 AM# Then
            With Cmd
                .Parameters.Add("@HrSincronizacaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrSincronizacaoFinal", SqlDbType.DateTime)
                .Parameters("@HrSincronizacaoInicial").Value = HrSincronizacaoInicial
                .Parameters("@HrSincronizacaoFinal").Value = HrSincronizacaoFinal
            End With
        End If


        ' An id of 0 is treated as "no filter" and is never bound.
        If IdSincronizacao <> 0 Then
            With Cmd
                .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                .Parameters("@IdSincronizacao").Value = IdSincronizacao
            End With
        End If


        If NmTabela.Trim <> "" Then
            With Cmd
                .Parameters.Add("@NmTabela", SqlDbType.VarChar)
                .Parameters("@NmTabela").Value = NmTabela
            End With
        End If
        Try

            ' Errors from ExecuteReader surface here. Errors raised while reading rows later
            ' happen in the caller, outside this handler.
            drLogSincronizacao = Cmd.ExecuteReader()
            Return drLogSincronizacao

        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "_obter"
    Private Function obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As System.Data.Common.DbDataReader Implements ILogSincronizacaoDAL._obter
        Dim drLogSincronizacao As SqlDataReader
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._obterSQLSelect(IdSincronizacao)


        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)


        If IdSincronizacao <> 0 Then
            With Cmd
                .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                .Parameters("@IdSincronizacao").Value = IdSincronizacao
            End With
        End If

        Try

            drLogSincronizacao = Cmd.ExecuteReader()
            Return drLogSincronizacao

        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "_incluir"

    Private Sub incluir(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO) Implements ILogSincronizacaoDAL._incluir
        Dim Cmd As System.Data.Common.DbCommand
        Cmd = _consultarComandoIncluir(BDados.Conexao)

        With LogSincronizacaoBO


            ' String properties that are Nothing go to the database as NULL. An empty string is
            ' still sent as an empty string.
            If Not .DsChave Is Nothing Then
                Cmd.Parameters("@Ds_Chave").Value = .DsChave
            Else
                Cmd.Parameters("@Ds_Chave").Value = Convert.DBNull
            End If


            If Not .DsEvento Is Nothing Then
                Cmd.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                Cmd.Parameters("@Ds_Evento").Value = Convert.DBNull
            End If


            ' Non-string properties are compared with Nothing using =, so a value equal to its
            ' type's default is written as NULL. For example, an IdSincronizacao or
            ' NoBinaryChecksum of 0 is stored as NULL, not 0.
            If Not .HrSincronizacao = Nothing Then
                Cmd.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                Cmd.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
            End If


            If Not .IdSincronizacao = Nothing Then
                Cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
            Else
                Cmd.Parameters("@Id_Sincronizacao").Value = Convert.DBNull
            End If


            If Not .NmTabela Is Nothing Then
                Cmd.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                Cmd.Parameters("@Nm_Tabela").Value = Convert.DBNull
            End If


            If Not .NmUsuarioDB Is Nothing Then
                Cmd.Parameters("@Nm_UsuarioDB").Value = .NmUsuarioDB
            Else
                Cmd.Parameters("@Nm_UsuarioDB").Value = Convert.DBNull
            End If


            If Not .NoBinaryChecksum = Nothing Then
                Cmd.Parameters("@No_BinaryChecksum").Value = .NoBinaryChecksum
            Else
                Cmd.Parameters("@No_BinaryChecksum").Value = Convert.DBNull
            End If


            If Not .HrSincronizou = Nothing Then
                Cmd.Parameters("@Hr_Sincronizou").Value = .HrSincronizou
            Else
                Cmd.Parameters("@Hr_Sincronizou").Value = Convert.DBNull
            End If


            Try

                ' The insert runs on the caller's connection. The row count returned by
                ' ExecuteNonQuery is ignored, so a statement that affects no rows is not reported.
                Cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub


#End Region


#Region "_alterar"
    ''' <summary>
    ''' Updates a log entry using the same value-or-NULL mapping as incluir. The command from
    ''' _consultarComandoAtualizar declares the same eight parameters, so both methods must change
    ''' together if a column is added.
    ''' </summary>
    Private Sub alterar(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO) Implements ILogSincronizacaoDAL._alterar
        Dim Cmd As System.Data.Common.DbCommand
        Cmd = _consultarComandoAtualizar(BDados.Conexao)

        With LogSincronizacaoBO


            If Not .DsChave Is Nothing Then
                Cmd.Parameters("@Ds_Chave").Value = .DsChave
            Else
                Cmd.Parameters("@Ds_Chave").Value = Convert.DBNull
            End If


            If Not .DsEvento Is Nothing Then
                Cmd.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                Cmd.Parameters("@Ds_Evento").Value = Convert.DBNull
            End If


            If Not .HrSincronizacao = Nothing Then
                Cmd.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                Cmd.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
            End If


            ' If IdSincronizacao is 0, the id parameter becomes NULL, whatever role it plays in
            ' the update text.
            If Not .IdSincronizacao = Nothing Then
                Cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
            Else
                Cmd.Parameters("@Id_Sincronizacao").Value = Convert.DBNull
            End If


            If Not .NmTabela Is Nothing Then
                Cmd.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                Cmd.Parameters("@Nm_Tabela").Value = Convert.DBNull
            End If


            If Not .NmUsuarioDB Is Nothing Then
                Cmd.Parameters("@Nm_UsuarioDB").Value = .NmUsuarioDB
            Else
                Cmd.Parameters("@Nm_UsuarioDB").Value = Convert.DBNull
            End If


            If Not .NoBinaryChecksum = Nothing Then
                Cmd.Parameters("@No_BinaryChecksum").Value = .NoBinaryChecksum
            Else
                Cmd.Parameters("@No_BinaryChecksum").Value = Convert.DBNull
            End If


            If Not .HrSincronizou = Nothing Then
                Cmd.Parameters("@Hr_Sincronizou").Value = .HrSincronizou
            Else
                Cmd.Parameters("@Hr_Sincronizou").Value = Convert.DBNull
            End If


            Try

                ' As with the insert, the affected row count is discarded, so updating an id that
                ' does not exist passes silently.
                Cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub
#End Region


#Region "_excluir"
    ''' <summary>
    ''' Deletes by id. The parameter is declared by _consultarComandoExcluir and its value is
    ''' assigned here before execution.
    ''' </summary>
    Private Sub excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) Implements ILogSincronizacaoDAL._excluir
        Dim Cmd As System.Data.Common.DbCommand
        Cmd = _consultarComandoExcluir(BDados.Conexao, IdSincronizacao)

        Cmd.Parameters("@Id_Sincronizacao").Value = IdSincronizacao
        Try

            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region


#Region "_existe"

    ''' <summary>
    ''' Existence check. ExecuteScalar's result is converted implicitly to String. When no row comes
    ''' back, the result is Nothing, which VB compares as equal to String.Empty, so the method
    ''' returns False. A first column such as 5 becomes "5" and gives True.
    ''' </summary>
    Private Function existe(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Boolean Implements ILogSincronizacaoDAL._existe
        Dim drLogSincronizacao As String
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._existeSQLSelect(IdSincronizacao)
        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)


        ' With an id of 0 no parameter is bound, the same as in obter.
        If IdSincronizacao <> 0 Then
            With Cmd
                .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                .Parameters("@IdSincronizacao").Value = IdSincronizacao
            End With
        End If

        Try
            drLogSincronizacao = Cmd.ExecuteScalar()
            If drLogSincronizacao <> String.Empty Then
                Return True

            End If
            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "_consultarIdentificador"
    ''' <summary>
    ''' Returns an identifier from the query built by _consultarSQLSelectIdentificador. The scalar
    ''' is converted implicitly to Integer, so an empty result (Nothing) comes back as 0.
    ''' </summary>
    Private Function consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogSincronizacaoDAL._consultarIdentificador
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._consultarSQLSelectIdentificador()


        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)


        Try
            Return Cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "_obterNoCheckSumde"
    ''' <summary>
    ''' Returns the stored checksum for an id. The return type is Integer, so Return Nothing yields
    ''' 0, and both a NULL column and a missing row end as 0.
    ''' </summary>
    Private Function obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Integer Implements ILogSincronizacaoDAL._obterNoCheckSum
        Dim drLogSincronizacao As String
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._obterNoCheckSumSQLSelect(IdSincronizacao)


        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)


        If IdSincronizacao <> 0 Then
            With Cmd
                .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                .Parameters("@IdSincronizacao").Value = IdSincronizacao
            End With
        End If

        Try
            ' The query runs once to test for DBNull and again to get the value, so it reaches the
            ' server twice per call. The value returned comes from the second execution.
            If IsDBNull(Cmd.ExecuteScalar()) Then
                Return Nothing

            End If
            Return Cmd.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "_excluirLogSincronizacaoAntigos"
    ''' <summary>
    ''' Removes old log rows. The command has no parameters, so which rows count as old is decided
    ''' entirely by the SQL text from ObterExcluirLogSincronizacaoAntigoSQL.
    ''' </summary>
    Private Sub excluirLogSincronizacaoAntigos(ByRef BDados As BancoDeDados) Implements ILogSincronizacaoDAL._excluirLogSincronizacaoAntigos
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL.ObterExcluirLogSincronizacaoAntigoSQL()


        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)


        Try

            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "_atualizarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Recomputes the checksum for one record. Only IdSincronizacao from the business object is
    ''' used, and an id of 0 is sent as NULL.
    ''' </summary>
    Private Sub atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO) Implements ILogSincronizacaoDAL._atualizarCheckSumDeRegistroPAF
        Dim Cmd As System.Data.Common.DbCommand
        Cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With LogSincronizacaoBO


            If Not .IdSincronizacao = Nothing Then
                Cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
            Else
                Cmd.Parameters("@Id_Sincronizacao").Value = Convert.DBNull
            End If

            Try

                Cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Table-wide checksum update with no parameters. The command comes from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF and runs once.
    ''' </summary>
    Private Sub atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILogSincronizacaoDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As System.Data.Common.DbCommand
        Cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "_validarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Função que valida o total de Não Conformidades na tabela, 
    ''' 0 = Sem Erros, Erros > 0 Quantidade de registros com NoChecksum difente de Log.No_BinaryChecksum
    ''' </summary>
    ''' <returns>retorna True se OK, Caso contrario Returna Falso</returns>
    Private Function validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILogSincronizacaoDAL._validarCheckSumDeTabelaPAF
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()


        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)

        Dim result As Boolean = False

        Try
            ' The scalar is compared with 0 by late binding. Only an exact count of 0 sets result
            ' to True, so any positive count, such as 3 mismatched rows, returns False.
            If Cmd.ExecuteScalar() = 0 Then result = True
            Return result
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region
#Region "_validarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Função que valida se o registro confere com o No_BinaryChecksum. Retorna Verdadeiro caso não tenha
    ''' havido alteração no Registro, Retorna Falso caso seja Alterado.
    ''' </summary>
    ''' <returns>True se OK, false caso algum valor esteja alterado com Valor.EXE</returns>
    Private Function validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO) As Boolean Implements ILogSincronizacaoDAL._validarCheckSumDeRegistroPAF
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()


        Dim Cmd As SqlCommand = New SqlCommand(cSQL, BDados.Conexao)

        ' result starts as False by default, so any scalar other than 0 leaves the method
        ' returning False.
        Dim result As Boolean
        With LogSincronizacaoBO
            ' Here the placeholder is @Id_Sincronizacao with an underscore, unlike the
            ' @IdSincronizacao used by the other selects. An id of 0 adds no parameter at all.
            If .IdSincronizacao <> 0 Then
                Cmd.Parameters.Add("@Id_Sincronizacao", SqlDbType.Int)
                Cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
            End If
        End With
        Try
            If Cmd.ExecuteScalar() = 0 Then result = True
            Return result
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region


#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Declares the eight insert parameters with types and sizes but no values. incluir assigns
    ''' every one of them, so a parameter added here must also be filled there. The fourth argument
    ''' is only a source-column mapping used by data adapters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._consultarSQLInsert

        Dim Cmd As SqlCommand = New SqlCommand(cSQL, conexao)

        ' Sizes bound the string parameters: Ds_Chave 50, Ds_Evento 1, Nm_Tabela 100, Nm_UsuarioDB
        ' 20. For DateTime and Int the size argument has no effect on the value sent.
        Cmd.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        Cmd.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 1, "Ds_Evento")
        Cmd.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        ' Id_Sincronizacao is declared BigInt here, while the read and checksum commands bind it
        ' as Int.
        Cmd.Parameters.Add("@Id_Sincronizacao", SqlDbType.BigInt, 15, "Id_Sincronizacao")
        Cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        Cmd.Parameters.Add("@Nm_UsuarioDB", SqlDbType.VarChar, 20, "Nm_UsuarioDB")
        Cmd.Parameters.Add("@No_BinaryChecksum", SqlDbType.Int, 10, "No_BinaryChecksum")
        Cmd.Parameters.Add("@Hr_Sincronizou", SqlDbType.DateTime, 15, "Hr_Sincronizou")
        Return Cmd
    End Function


    ''' <summary>
    ''' Same parameter set as _consultarComandoIncluir, but built on the update SQL. alterar relies
    ''' on every name here existing, and a missing one would fail at the Parameters lookup.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._consultarSQLUpdate

        Dim Cmd As SqlCommand = New SqlCommand(cSQL, conexao)

        Cmd.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        Cmd.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 1, "Ds_Evento")
        Cmd.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        Cmd.Parameters.Add("@Id_Sincronizacao", SqlDbType.BigInt, 15, "Id_Sincronizacao")
        Cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        Cmd.Parameters.Add("@Nm_UsuarioDB", SqlDbType.VarChar, 20, "Nm_UsuarioDB")
        Cmd.Parameters.Add("@No_BinaryChecksum", SqlDbType.Int, 10, "No_BinaryChecksum")
        Cmd.Parameters.Add("@Hr_Sincronizou", SqlDbType.DateTime, 15, "Hr_Sincronizou")
        Return Cmd
    End Function

    ''' <summary>
    ''' Declares only the id parameter for the delete. excluir sets its value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdSincronizacao As Integer) As System.Data.Common.DbCommand
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._consultarSQLDelete

        Dim Cmd As SqlCommand = New SqlCommand(cSQL, conexao)

        Cmd.Parameters.Add("@Id_Sincronizacao", SqlDbType.BigInt, 15, "Id_Sincronizacao")

        Return Cmd
    End Function
    ''' <summary>
    ''' Builds the per-record checksum command with a single Int id parameter, which
    ''' atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim Cmd As SqlCommand = New SqlCommand(cSQL, conexao)
        Cmd.Parameters.Add("@Id_Sincronizacao", SqlDbType.Int, 10, "Id_Sincronizacao")
        Return Cmd
    End Function
    ''' <summary>
    ''' Table-wide checksum command. Nothing is bound, so the SQL text must be complete on its own.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cSQL As String
        cSQL = LogSincronizacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL


        Return New SqlCommand(cSQL, conexao)
    End Function
#End Region

End Class
