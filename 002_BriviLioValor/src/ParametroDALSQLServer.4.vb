' Runs database structure updates for a series of versions. Each method takes a SQL text from the
' matching ParametroDALSQL function and executes it on the connection held by BDados. Most methods
' send that text as one batch through ExecuteNonQuery. The three table-removal methods instead run
' a lookup query, buffer the DsComando value of each row, close the reader, and pass each value to
' _executarComandoSQL with an 800 ms pause after it. Every method turns a SqlException into an
' ExecuteSqlException that keeps the original as inner exception, and rethrows anything else; the
' sequence in which the parts run is left to the caller.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' Works in two phases. It first reads every row of the lookup query and keeps each non-null
    ''' DsComando value, then it runs those values one at a time. If the result set is empty, or
    ''' DsComando is null in every row, the second loop never runs and the method changes nothing.
    ''' </summary>
    Private Sub _ObterComandoExcluirTabelaParaVersao1407Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._ObterComandoExcluirTabelaParaVersao1407Parte5
        Dim str As String = ParametroDALSQL._ObterComandoExcluirTabelaParaVersao1407Parte5Sql()
        Dim scmd As SqlCommand = New SqlCommand(str, BDados.Conexao)
        ' Values are buffered here rather than executed inside the read loop, because the
        ' connection stays busy with the open reader until it is closed.
        Dim comandos As ArrayList = New ArrayList()
        Dim reader As SqlDataReader
        Try
            ' ExecuteReader needs BDados.Conexao to be open already; this method never opens or
            ' closes the connection itself.
            reader = scmd.ExecuteReader()
            While reader.Read()
                ' A row whose DsComando is database null is skipped, so only real values reach
                ' _executarComandoSQL.
                If (reader.Item("DsComando") Is DBNull.Value) = False Then
                    comandos.Add(reader.Item("DsComando"))
                End If
            End While
            ' The reader must be closed before the loop. On a SqlConnection without multiple
            ' active result sets, running another command while this reader is open throws an
            ' InvalidOperationException.
            reader.Close()
            For Each item In comandos
                ' Commands run in the order the lookup query returned them. If one fails, the ones
                ' before it stay executed and the rest are not attempted.
                _executarComandoSQL(BDados, item)
                ' The pause follows every command, the last one included, so five collected
                ' commands add 5 × 800 = 4000 ms of waiting on top of their run time.
                System.Threading.Thread.Sleep(800)
            Next
        Catch ex As SqlClient.SqlException
            ' The error text is built from scmd, the lookup command, even when the SqlException
            ' was raised while a collected command was running.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(scmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sends the whole text as a single batch. The row count that ExecuteNonQuery returns is
    ''' discarded, so success means only that no exception came back.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte6
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte6Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            ' No CommandTimeout is set, so the SqlCommand default of 30 seconds applies to the
            ' whole batch.
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            ' ExecuteSqlException receives the merged command and error text as its message and
            ' the SqlException as its inner exception, so callers can still read the server error
            ' number.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            ' Failures that are not SQL errors, such as a closed connection, leave here with their
            ' original type.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same read-then-execute flow as the 1407 part 5 removal but uses the 1408 part 7
    ''' lookup text, so the reader again has to be closed before any collected command runs.
    ''' </summary>
    Private Sub _ObterComandoExcluirTabelaParaVersao1408Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._ObterComandoExcluirTabelaParaVersao1408Parte7
        Dim str As String = ParametroDALSQL._ObterComandoExcluirTabelaParaVersao1408Parte7Sql()
        Dim scmd As SqlCommand = New SqlCommand(str, BDados.Conexao)
        Dim comandos As ArrayList = New ArrayList()
        Dim reader As SqlDataReader
        Try
            reader = scmd.ExecuteReader()
            ' Each DsComando value is stored as the Object the reader returns, with no conversion
            ' at this point.
            While reader.Read()
                If (reader.Item("DsComando") Is DBNull.Value) = False Then
                    comandos.Add(reader.Item("DsComando"))
                End If
            End While
            reader.Close()
            For Each item In comandos
                ' Each collected value gets its own call, so the values are executed one after
                ' another rather than joined into one batch.
                _executarComandoSQL(BDados, item)
                ' With three collected commands this loop sleeps 3 × 800 = 2400 ms in total and
                ' holds the calling thread for all of it.
                System.Threading.Thread.Sleep(800)
            Next
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(scmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1407 part 8 text. No transaction is attached to the command here, so statements
    ''' that finished before a failing one stay applied unless the SQL text itself handles that.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte8(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte8
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte8SQL()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' No parameters are added to exe_sql, so the text returned by ParametroDALSQL must already be
    ''' complete.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1408(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1408
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1408Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' If ParametroDALSQL returns an empty or null text, ExecuteNonQuery throws
    ''' InvalidOperationException, which leaves through the general catch rather than being wrapped.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1411(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1411
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1411Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1419. Nothing in this method checks whether other parts have run, so any required
    ''' order is the caller's to keep.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte1
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte1Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same BDados connection as part 1, so both parts run in whatever session that
    ''' connection currently holds.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte2
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte2Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A single ExecuteNonQuery call for the 1426 text. Any error the server raises inside the
    ''' batch ends the call with a SqlException.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1426(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1426
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1426Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' First of two 1428 parts. Each part is its own command, so a failure in part 2 does not undo
    ''' part 1.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte1
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte1Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Identical in shape to part 1 except for the ParametroDALSQL function it calls; only the SQL
    ''' text differs between the two.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte2
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte2Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Single-batch part that comes before the table-removal step 1432 part 2 in this class.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte1
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte1Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The only removal step in the 1432 series. Like the 1407 and 1408 removals, it collects
    ''' DsComando values first and runs them only after the reader is closed.
    ''' </summary>
    Private Sub _ObterComandoExcluirTabelaParaVersao1432Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._ObterComandoExcluirTabelaParaVersao1432Parte2
        Dim str As String = ParametroDALSQL._ObterComandoExcluirTabelaParaVersao1432Parte2Sql()
        Dim scmd As SqlCommand = New SqlCommand(str, BDados.Conexao)
        Dim comandos As ArrayList = New ArrayList()
        Dim reader As SqlDataReader
        Try
            ' The lookup query runs on BDados.Conexao. That connection must not already have
            ' another open reader, or ExecuteReader fails.
            reader = scmd.ExecuteReader()
            While reader.Read()
                If (reader.Item("DsComando") Is DBNull.Value) = False Then
                    comandos.Add(reader.Item("DsComando"))
                End If
            End While
            ' Closing here frees the connection for the _executarComandoSQL calls in the loop
            ' below.
            reader.Close()
            For Each item In comandos
                _executarComandoSQL(BDados, item)
                ' Waits 800 ms after each executed value, even after the last one.
                System.Threading.Thread.Sleep(800)
            Next
        Catch ex As SqlClient.SqlException
            ' A SqlException from either the lookup or a collected command is reported with scmd
            ' as the command text.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(scmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1432 part 3 text as one batch on the shared connection.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte3
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte3Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            ' The wrapped message comes from MergeSqlEParametro applied to exe_sql and the caught
            ' error.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 4 of 1432. Its result is judged only by whether an exception is raised.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte4
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte4Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 5 of 1432. This method creates its own SqlCommand each time and leaves the connection
    ''' state as it found it.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte5
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte5Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Last 1432 part in this class. Like the others, it is one ExecuteNonQuery call.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte6
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte6Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' First 1436 part. It relies on BDados.Conexao being open before the call.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte1
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte1Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Second 1436 part. It is executed independently of part 1, with no shared command or
    ''' transaction between them.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte2
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte2Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' First 1437 part. A SqlException is rethrown as ExecuteSqlException with the server error as
    ''' inner exception.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte1
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte1Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Second 1437 part. The returned row count is ignored here as well.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte2
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte2Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' First of three 1442 parts. Each part is a separate round trip to the server.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte1
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte1Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Second 1442 part, with the same error wrapping as the first.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte2
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte2Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Third 1442 part. If it fails, parts 1 and 2 have already been applied by their own calls.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte3
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte3Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1444 text as one batch, subject to the default 30-second command timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1444(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1444
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1444Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1445 text. Exceptions that are not SqlException propagate with their original type.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1445(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1445
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1445Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1448 text as one batch on the caller's open connection.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1448(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1448
        Dim str_sql As String
        str_sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1448Sql()
        Dim exe_sql As New SqlClient.SqlCommand(str_sql, BDados.Conexao)
        Try
            exe_sql.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(exe_sql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
