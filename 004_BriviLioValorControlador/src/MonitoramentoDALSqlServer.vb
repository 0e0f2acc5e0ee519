' Reads and writes one client's monitoring record in SQL Server through IMonitoramentoDAL. Each
' method gets its statement text from MonitoramentoDALSQL and builds a SqlCommand on the
' connection held by the BancoDeDados it is given. It binds @IdCliente and any other parameters,
' then runs the command as a reader, a scalar or a non-query. Insert and update use private helper
' functions that build the same eight-parameter command, then fill it from a MonitoramentoBO. Each
' SqlException raised while a command runs is rethrown as ExecuteSqlException, with text that
' ParaString.MergeSqlEParametro builds from the command and the error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The members are Private but implement interface members, so callers can reach them only through
''' an IMonitoramentoDAL reference, under the interface's member names.
''' </summary>
Public Class MonitoramentoDALSqlServer
    Implements IMonitoramentoDAL

#Region " consultar "

    ''' <summary>
    ''' Returns an open reader on the caller's connection, so the caller must read and close it
    ''' before running another command on that connection. IdCliente is passed to the SQL builder
    ''' and is also bound as a parameter.
    ''' </summary>
    Private Function consultar(ByRef BDados As BancoDeDados, _
                                ByVal IdCliente As Integer) _
                                As System.Data.Common.DbDataReader Implements IMonitoramentoDAL._consultar

        Dim Sql As String = _
            MonitoramentoDALSQL._consultarSQLSelect(IdCliente)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        ' For an Integer, Nothing is 0, so a client id of 0 adds no @IdCliente parameter. The text
        ' built for that id must then not reference @IdCliente, or execution fails.
        If (IdCliente <> Nothing) Then
            With Cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch Exc As SqlException
            ' Wrapping keeps the original SqlException as the inner exception, while the message
            ' also carries the command text and parameters.
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

    ''' <summary>
    ''' Works like the single-id overload, returning an open reader the caller must close. NoServico
    ''' reaches only the SQL builder and is never bound as a parameter.
    ''' </summary>
    Private Function consultar(ByRef BDados As BancoDeDados, _
                                ByVal IdCliente As Integer, ByVal NoServico As Integer) _
                                As System.Data.Common.DbDataReader Implements IMonitoramentoDAL._consultar

        Dim Sql As String = _
            MonitoramentoDALSQL._consultarSQLSelect(IdCliente, NoServico)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        If (IdCliente <> Nothing) Then
            With Cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region " obter "

    ''' <summary>
    ''' Returns an open reader for the caller to consume and close. IdCliente is declared ByRef but
    ''' is only read here.
    ''' </summary>
    Private Function obter(ByRef BDados As BancoDeDados, _
                            ByRef IdCliente As Integer) _
                            As System.Data.Common.DbDataReader Implements IMonitoramentoDAL._obter

        Dim Sql As String = _
            MonitoramentoDALSQL._obterSQLSelect(IdCliente)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        ' As in consultar, an id of 0 leaves the command without @IdCliente.
        If (IdCliente <> Nothing) Then
            With Cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region " incluir "

    ''' <summary>
    ''' Inserts the record described by MonitoramentoBO, using the command that
    ''' _consultarComandoIncluir prepares with all eight parameters already declared.
    ''' </summary>
    Private Sub incluir(ByRef BDados As BancoDeDados, _
                        ByRef MonitoramentoBO As MonitoramentoBO) Implements IMonitoramentoDAL._incluir

        ' The helper only declares the parameters, so every one of them must receive a value below
        ' before execution.
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With MonitoramentoBO
            ' A property equal to Nothing (its type's default value) is sent as DBNull, so an
            ' unset date is stored as NULL rather than as a default date.
            If (Not .DtUltimaExecucaoGAB = Nothing) Then
                Cmd.Parameters("@DtUltimaExecucaoGAB").Value = .DtUltimaExecucaoGAB
            Else
                Cmd.Parameters("@DtUltimaExecucaoGAB").Value = DBNull.Value
            End If

            If (Not .DtUltimaSincronizacao = Nothing) Then
                Cmd.Parameters("@DtUltimaSincronizacao").Value = .DtUltimaSincronizacao
            Else
                Cmd.Parameters("@DtUltimaSincronizacao").Value = DBNull.Value
            End If

            If (Not .DtUltimBackupLocal = Nothing) Then
                Cmd.Parameters("@DtUltimBackupLocal").Value = .DtUltimBackupLocal
            Else
                Cmd.Parameters("@DtUltimBackupLocal").Value = DBNull.Value
            End If

            If (Not .DtUltimoBackupEspelho1 = Nothing) Then
                Cmd.Parameters("@DtUltimoBackupEspelho1").Value = .DtUltimoBackupEspelho1
            Else
                Cmd.Parameters("@DtUltimoBackupEspelho1").Value = DBNull.Value
            End If

            If (Not .DtUltimoBackupEspelho2 = Nothing) Then
                Cmd.Parameters("@DtUltimoBackupEspelho2").Value = .DtUltimoBackupEspelho2
            Else
                Cmd.Parameters("@DtUltimoBackupEspelho2").Value = DBNull.Value
            End If

            If (Not .DtUltimoBackupNuvemNaoConfirmado = Nothing) Then
                Cmd.Parameters("@DtUltimoBackupNuvemNaoConfirmado").Value = .DtUltimoBackupNuvemNaoConfirmado
            Else
                Cmd.Parameters("@DtUltimoBackupNuvemNaoConfirmado").Value = DBNull.Value
            End If

            If (Not .DtUltimoExecucaoAgente = Nothing) Then
                Cmd.Parameters("@DtUltimoExecucaoAgente").Value = .DtUltimoExecucaoAgente
            Else
                Cmd.Parameters("@DtUltimoExecucaoAgente").Value = DBNull.Value
            End If

            ' The same rule applies to the id: an IdCliente of 0 is written as NULL.
            If (Not .IdCliente = Nothing) Then
                Cmd.Parameters("@IdCliente").Value = .IdCliente
            Else
                Cmd.Parameters("@IdCliente").Value = DBNull.Value
            End If

        End With

        Try
            ' Runs as a non-query, so the number of affected rows is discarded and an insert that
            ' changes no row goes unnoticed here.
            Cmd.ExecuteNonQuery()
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Sub

#End Region

#Region " alterar "

    Private Sub alterar(ByRef BDados As BancoDeDados, _
                        ByRef MonitoramentoBO As MonitoramentoBO) Implements IMonitoramentoDAL._alterar

        ' The command comes from _consultarComandoAtualizar, which declares the same eight
        ' parameters as the insert helper, so both methods fill them identically.
        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With MonitoramentoBO
            If (Not .DtUltimaExecucaoGAB = Nothing) Then
                Cmd.Parameters("@DtUltimaExecucaoGAB").Value = .DtUltimaExecucaoGAB
            Else
                Cmd.Parameters("@DtUltimaExecucaoGAB").Value = DBNull.Value
            End If

            If (Not .DtUltimaSincronizacao = Nothing) Then
                Cmd.Parameters("@DtUltimaSincronizacao").Value = .DtUltimaSincronizacao
            Else
                Cmd.Parameters("@DtUltimaSincronizacao").Value = DBNull.Value
            End If

            If (Not .DtUltimBackupLocal = Nothing) Then
                Cmd.Parameters("@DtUltimBackupLocal").Value = .DtUltimBackupLocal
            Else
                Cmd.Parameters("@DtUltimBackupLocal").Value = DBNull.Value
            End If

            If (Not .DtUltimoBackupEspelho1 = Nothing) Then
                Cmd.Parameters("@DtUltimoBackupEspelho1").Value = .DtUltimoBackupEspelho1
            Else
                Cmd.Parameters("@DtUltimoBackupEspelho1").Value = DBNull.Value
            End If

            If (Not .DtUltimoBackupEspelho2 = Nothing) Then
                Cmd.Parameters("@DtUltimoBackupEspelho2").Value = .DtUltimoBackupEspelho2
            Else
                Cmd.Parameters("@DtUltimoBackupEspelho2").Value = DBNull.Value
            End If

            If (Not .DtUltimoBackupNuvemNaoConfirmado = Nothing) Then
                Cmd.Parameters("@DtUltimoBackupNuvemNaoConfirmado").Value = .DtUltimoBackupNuvemNaoConfirmado
            Else
                Cmd.Parameters("@DtUltimoBackupNuvemNaoConfirmado").Value = DBNull.Value
            End If

            If (Not .DtUltimoExecucaoAgente = Nothing) Then
                Cmd.Parameters("@DtUltimoExecucaoAgente").Value = .DtUltimoExecucaoAgente
            Else
                Cmd.Parameters("@DtUltimoExecucaoAgente").Value = DBNull.Value
            End If

            If (Not .IdCliente = Nothing) Then
                Cmd.Parameters("@IdCliente").Value = .IdCliente
            Else
                Cmd.Parameters("@IdCliente").Value = DBNull.Value
            End If

        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Sub

#End Region

#Region " excluir "

    ''' <summary>
    ''' Deletes by client id through the command from _consultarComandoExcluir.
    ''' </summary>
    Private Sub excluir(ByRef BDados As BancoDeDados, _
                        ByRef IdCliente As Integer) Implements IMonitoramentoDAL._excluir
        ' The helper declares @IdCliente without a value, and the next line assigns it.
        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdCliente)

        ' Unlike the query methods, this binds the id even when it is 0, so a delete for id 0
        ' still runs with @IdCliente = 0.
        Cmd.Parameters("@IdCliente").Value = IdCliente

        Try
            Cmd.ExecuteNonQuery()
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Sub

#End Region

#Region " existe "

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value.
    ''' </summary>
    Private Function existe(ByRef BDados As BancoDeDados, _
                            ByRef IdCliente As Integer) _
                            As Boolean Implements IMonitoramentoDAL._existe

        Dim Sql As String = _
            MonitoramentoDALSQL._existeSQLSelect(IdCliente)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        ' An id of 0 adds no parameter, matching the other query methods.
        If (Not IdCliente = Nothing) Then
            With Cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Dim Achei As String

        Try
            ' ExecuteScalar yields the first column of the first row, or Nothing when there are no
            ' rows. CType turns a numeric 1 into "1" and leaves Nothing as Nothing.
            Achei = CType(Cmd.ExecuteScalar, String)
            ' In Visual Basic a Nothing string compares equal to String.Empty. So "no rows" gives
            ' False, and any non-empty value, such as "1", gives True.
            If (Achei <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region " consultar_identificador "

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its scalar result to Integer.
    ''' </summary>
    Private Function consultarIdentificador(ByRef BDados As BancoDeDados) _
                                            As Integer Implements IMonitoramentoDAL._consultarIdentificador

        Dim Sql As String = _
            MonitoramentoDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        Try
            ' If the query returns no rows, ExecuteScalar gives Nothing, which CType converts to
            ' 0. A value such as 42 is returned unchanged.
            Return CType(Cmd.ExecuteScalar, Integer)
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region " obter_no_checksum "

    ''' <summary>
    ''' Returns the checksum number for a client, or 0 when none is stored.
    ''' </summary>
    Private Function obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                       ByRef IdCliente As Integer) _
                                       As Integer _
                                       Implements IMonitoramentoDAL._obterNoCheckSum

        Dim Sql As String = _
            MonitoramentoDALSQL._obterNoCheckSumSQLSelect(IdCliente)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        If (IdCliente <> Nothing) Then
            With Cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Try
            ' The command runs twice, once to test for DBNull and once to read the value, so the
            ' result can differ if data changes between the two calls.
            If (IsDBNull(Cmd.ExecuteScalar)) Then
                ' In a function returning Integer, Nothing becomes 0, so a NULL column gives 0.
                ' With no rows, ExecuteScalar returns Nothing, IsDBNull is False, and the
                ' conversion below also gives 0.
                Return Nothing
            Else
                Return CType(Cmd.ExecuteScalar, Integer)
            End If
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region " alterar_dt_backup_nuvem_nao_confirmado "

    ''' <summary>
    ''' Updates the unconfirmed cloud-backup date for one client. Both values are passed to the SQL
    ''' builder and are also bound as parameters.
    ''' </summary>
    Private Sub alterarDtBackupNuvemNaoConfirmado(ByRef BDados As BancoDeDados, ByVal IdCliente As Integer, ByVal DtBackupCliente As Date) _
         Implements IMonitoramentoDAL._alterarDtBackupNuvemNaoConfirmado

        Dim Sql As String = _
            CType(MonitoramentoDALSQL._alterarDtBackupNuvemNaoConfirmadoSQL(IdCliente, DtBackupCliente), String)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        ' Here @IdCliente is added unconditionally, so an id of 0 is sent as 0 rather than left
        ' out.
        With Cmd
            .Parameters.Add("@IdCliente", SqlDbType.Int)
            .Parameters("@IdCliente").Value = IdCliente
        End With

        ' The date is bound as DateTime exactly as given, with no conversion of a default value to
        ' DBNull as incluir does.
        With Cmd
            .Parameters.Add("@DtBackupCliente", SqlDbType.DateTime)
            .Parameters("@DtBackupCliente").Value = DtBackupCliente
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Sub

#End Region

#Region " monitoramento_sincronizacao "

    ''' <summary>
    ''' Returns an open reader for the synchronization query, which the caller must close.
    ''' </summary>
    Private Function monitoramentoSincronizacao(ByRef BDados As BancoDeDados, _
                                                ByVal IdCliente As Integer) _
                                                As System.Data.Common.DbDataReader Implements IMonitoramentoDAL._monitoramentoSincronizacao

        ' The SQL builder takes no id here, so the statement text is the same for every call and
        ' only the parameter list varies.
        Dim Sql As String = _
            CType(MonitoramentoDALSQL._monitoramentoSincronizacaoSQL(), String)

        Dim Cmd As New SqlCommand(Sql, _
                                    BDados.Conexao)
        ' With an id of 0 the command runs without @IdCliente, so the fixed text must not depend
        ' on it in that case.
        If (IdCliente <> Nothing) Then
            With Cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch Exc As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region " consultar_comando_incluir "

    ''' <summary>
    ''' Builds the insert command on the given connection, which must be a SqlConnection because of
    ''' the cast. Parameters are declared without values, and incluir assigns them.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String = MonitoramentoDALSQL._consultarSQLInsert
        Dim Cmd As New SqlCommand(Sql, _
                                    CType(conexao, SqlClient.SqlConnection))

        With Cmd
            ' The size and source-column arguments do not supply values. Every value is assigned
            ' explicitly by the caller of this helper.
            .Parameters.Add("@DtUltimaExecucaoGAB", SqlDbType.DateTime, 10, "DtUltimaExecucaoGAB")
            .Parameters.Add("@DtUltimaSincronizacao", SqlDbType.DateTime, 10, "DtUltimaSincronizacao")
            .Parameters.Add("@DtUltimBackupLocal", SqlDbType.DateTime, 10, "DtUltimBackupLocal")
            .Parameters.Add("@DtUltimoBackupEspelho1", SqlDbType.DateTime, 10, "DtUltimoBackupEspelho1")
            .Parameters.Add("@DtUltimoBackupEspelho2", SqlDbType.DateTime, 10, "DtUltimoBackupEspelho2")
            .Parameters.Add("@DtUltimoBackupNuvemNaoConfirmado", SqlDbType.DateTime, 10, "DtUltimoBackupNuvemNaoConfirmado")
            .Parameters.Add("@DtUltimoExecucaoAgente", SqlDbType.DateTime, 10, "DtUltimoExecucaoAgente")
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        End With

        Return Cmd

    End Function

#End Region

#Region " consultar_comando_atualizar "

    ''' <summary>
    ''' Builds the update command with the same eight parameter names and types as the insert
    ''' helper. alterar relies on these exact names when assigning values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String = MonitoramentoDALSQL._consultarSQLUpdate
        Dim Cmd As New SqlCommand(Sql, _
                                    CType(conexao, SqlClient.SqlConnection))

        With Cmd
            .Parameters.Add("@DtUltimaExecucaoGAB", SqlDbType.DateTime, 10, "DtUltimaExecucaoGAB")
            .Parameters.Add("@DtUltimaSincronizacao", SqlDbType.DateTime, 10, "DtUltimaSincronizacao")
            .Parameters.Add("@DtUltimBackupLocal", SqlDbType.DateTime, 10, "DtUltimBackupLocal")
            .Parameters.Add("@DtUltimoBackupEspelho1", SqlDbType.DateTime, 10, "DtUltimoBackupEspelho1")
            .Parameters.Add("@DtUltimoBackupEspelho2", SqlDbType.DateTime, 10, "DtUltimoBackupEspelho2")
            .Parameters.Add("@DtUltimoBackupNuvemNaoConfirmado", SqlDbType.DateTime, 10, "DtUltimoBackupNuvemNaoConfirmado")
            .Parameters.Add("@DtUltimoExecucaoAgente", SqlDbType.DateTime, 10, "DtUltimoExecucaoAgente")
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        End With

        Return Cmd

    End Function

#End Region

#Region " consultar_comando_excluir "

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdCliente As Integer) As DbCommand

        Dim Sql As String = MonitoramentoDALSQL._consultarSQLDelete
        Dim Cmd As New SqlCommand(Sql, _
                                    CType(conexao, SqlClient.SqlConnection))

        With Cmd
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        End With

        Return Cmd

    End Function

#End Region

End Class
