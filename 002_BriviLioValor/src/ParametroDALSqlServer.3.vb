' Applies versioned SQL Server database-structure upgrades, one step per interface member. Each
' step takes a script from the matching ParametroDALSQL member and runs it on the open connection
' held by the BancoDeDados argument. Any SqlException becomes an ExecuteSqlException that carries
' the command text. The steps share only that connection and keep no state between calls, so the
' caller decides the order in which versions and their parts are applied. The 1407 removal step
' differs: it first reads a list of stored commands, then runs them one by one through
' _ExecutarComandoSQL.
Imports System
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Collections

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' Runs the whole prepared script for this version as a single command batch on the caller's
    ''' connection. Every other upgrade step in this class follows the same pattern except the
    ''' table-removal step. The connection must already be open, because this method neither opens
    ''' nor closes it. The command is also never disposed here.
    ''' </summary>
    Private Sub _AtualizarEstruturaDoBancoParaVersao1357(ByRef BDados As BancoDeDados) Implements IParametroDAL._AtualizarEstruturaDoBancoParaVersao1357
        Dim sql As String = ParametroDALSQL._ObterComandoAtualizarEstruturaDoBancoParaVersao1357Sql
        ' No Transaction is assigned to the command. If the caller has begun a local transaction
        ' on this connection, SqlClient refuses to execute the command rather than enlisting it.
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' CommandTimeout is left at the SqlCommand default of 30 seconds. A script that runs
            ' longer than that fails with a SqlException, which the handler below wraps.
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            ' The wrapped exception's message combines the command text and its parameters with
            ' the server error, through MergeSqlEParametro. The original SqlException is kept as
            ' InnerException, so error numbers stay reachable.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            ' Only SqlException is wrapped. Anything else reaches the caller as the same exception
            ' object, not as an ExecuteSqlException. An example is the InvalidOperationException
            ' that SqlClient raises when the connection is not open.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This is the same single-batch pattern as the 1357 step, using the 1360 script. BDados is
    ''' declared ByRef but never reassigned, so the caller's variable points to the same object
    ''' after the call.
    ''' </summary>
    Private Sub _AtualizarEstruturaDoBancoParaVersao1360(ByRef BDados As BancoDeDados) Implements IParametroDAL._AtualizarEstruturaDoBancoParaVersao1360
        ' The script text is used as it is and no parameters are added. The Parameters collection
        ' that MergeSqlEParametro reads on failure is therefore empty for this step.
        Dim sql As String = ParametroDALSQL._ObterComandoAtualizarEstruturaDoBancoParaVersao1360Sql
        ' Creating the command only ties it to Conexao. Nothing reaches the server until
        ' ExecuteNonQuery, so a closed connection fails there and lands in the generic handler.
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' The affected-row count that ExecuteNonQuery returns is discarded. A script that
            ' changes no rows still counts as success.
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Version 1370 is split into two members with separate scripts. Each is its own round trip and
    ''' its own batch. If Parte2 fails, whatever Parte1 already did stays in the database, because
    ''' nothing here rolls it back.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' SqlClient sends the whole text as one batch. A GO line inside the script reaches the
            ' server as ordinary text and causes a syntax error, because GO is a client-side
            ' separator and not T-SQL.
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Only the 1370 Parte2 script is run. The method checks no version or prior state before
    ''' executing, so calling it without Parte1 is not prevented here.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' An error of severity 10 or lower raised by the script arrives as an informational
            ' message rather than a SqlException. In that case the step completes normally.
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The SqlCommand default CommandType of Text applies. The script is sent as an ad hoc batch,
    ''' not as the name of a stored procedure.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            ' Because a new ExecuteSqlException is thrown here, callers that catch only
            ' SqlException will not see database errors from this step. They must catch
            ' ExecuteSqlException and read InnerException to get the server error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' PRINT output from the script is delivered only through the connection's InfoMessage
            ' event. This method never sees it.
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The 1372 step executes its script again on every call. Whether a repeat is harmless depends
    ''' entirely on the script text in ParametroDALSQL.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1372(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1372
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1372Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Version 1377 is split into three members, Parte1 to Parte3, each executing its own script. A
    ''' failure in one leaves the earlier parts applied and the later ones not run, so the database
    ''' can be left between parts.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' A SqlException appears once an error above severity 10 comes back. Whether earlier
            ' statements in the same batch already took effect depends on the error, because SQL
            ' Server ends some errors at the statement and others at the whole batch.
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This Parte3 is a plain batch like Parte1 and Parte2 of 1377. It does not use the
    ''' read-then-execute pattern of Parte3 of 1407.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte3
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte3Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1378(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1378
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1378Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1379(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1379
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1379Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1381(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1381
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1381Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1383(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1383
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1383Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            ' The first matching Catch wins, so SqlException must stay listed before Exception. If
            ' the order were swapped, every database error would skip the wrapping.
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1388(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1388
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1388Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Version 1400 exists as a single step and also as Parte1 and Parte2. The three members read
    ''' three different ParametroDALSQL scripts, and nothing in this class decides which of them a
    ''' given upgrade calls.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1400(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1400
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1400Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1402(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1402
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1402Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1403(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1403
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1403Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Version 1407 has four members. Parte1, Parte2 and Parte4 are plain batches, while Parte3
    ''' reads stored commands and executes them one at a time.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte1
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte1Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte2
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte2Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs in two phases. First it reads the stored removal commands from the DsComando column.
    ''' Then it runs each one separately through _ExecutarComandoSQL, in the order the rows came
    ''' back.
    ''' </summary>
    Private Sub _ObterComandoExcluirTabelaParaVersao1407Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._ObterComandoExcluirTabelaParaVersao1407Parte3
        ' The selecting query must return a column named DsComando. If that column is missing,
        ' reader.Item throws IndexOutOfRangeException, which goes to the generic handler without
        ' being wrapped.
        Dim sql As String = ParametroDALSQL._ObterComandoExcluirTabelaParaVersao1407Parte3Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Starting at Nothing lets the Finally block tell whether ExecuteReader ever returned a
        ' reader.
        Dim reader As SqlDataReader = Nothing
        ' ArrayList stores its items as Object, which is why each one is converted with CType
        ' before it is executed.
        Dim arr As New ArrayList

        Try
            ' The reader is opened on the same connection that later runs the collected commands.
            ' All rows must therefore be read before any command is executed.
            reader = cmd.ExecuteReader()
            While reader.Read
                ' Rows with a NULL DsComando are skipped instead of being passed on as commands.
                ' If the query returns no rows, or only NULLs, the loop below does nothing and no
                ' pause happens.
                If reader.Item("DsComando") IsNot DBNull.Value Then
                    ' The column is looked up by name twice per row, once for the NULL test and
                    ' once here. Both lookups read the same current row.
                    arr.Add(reader.Item("DsComando"))
                End If
            End While
            ' Closing the reader before the loop is required. Without Multiple Active Result Sets,
            ' a SqlConnection with an open reader rejects any further command.
            reader.Close()


            ' The loop stops at the first exception from _ExecutarComandoSQL. Commands that
            ' already ran before that point are not undone here.
            For Each item In arr
                ' CType converts the stored value to String. The value is passed to
                ' _ExecutarComandoSQL as it is, with no further checks.
                Me._ExecutarComandoSQL(BDados, CType(item, String))
                ' The thread is blocked for 800 ms after every command, including the last one.
                ' This adds n × 800 ms to the step; for example, 15 stored commands add 12
                ' seconds.
                Threading.Thread.Sleep(800)
            Next
        Catch ex1 As SqlClient.SqlException
            ' This handler wraps every SqlException that reaches it using cmd, which holds the
            ' text of the selecting query. That includes exceptions raised while the collected
            ' commands are running.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            ' Failures that are not SqlException are rethrown without wrapping. These include the
            ' IndexOutOfRangeException for a missing column and any non-SQL exception coming out
            ' of _ExecutarComandoSQL.
            Throw ex
        Finally
            ' On success the reader is already closed and this line does nothing. After a failure
            ' inside the read loop, it closes the reader so the connection can accept new commands
            ' once the exception reaches the caller.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' This is the last 1407 step and a plain single-batch step again. It runs only what its own
    ''' script contains, whether or not Parte3 found any stored commands to execute.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte4
        Dim sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte4Sql
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            ' The ExecuteSqlException built here carries the Parte4 script text. That text
            ' identifies which step failed, since all steps throw the same exception type.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
