' Each method runs one schema-update step, identified by a version number and a part. It takes the
' script text from the matching ParametroDALSQL function, wraps it in a SqlCommand on the
' connection held by the given BancoDeDados, and runs it with ExecuteNonQuery without reading any
' result. A SqlException is rethrown as ExecuteSqlException, whose message
' ParaString.MergeSqlEParametro builds from the command and the error; other exceptions pass
' through unwrapped. Only the 1573 and 1575 steps bind a parameter, and they take it from the
' shared Contexto state. No method here calls another, so whoever calls through IParametroDAL
' decides which steps run and in what order.
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Modelo

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL


    ''' <summary>
    ''' Despite the "obter" prefix, this runs the 1555 Parte2 script instead of returning it, and it
    ''' returns nothing. The caller learns of success only because no exception is raised.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte2
        ' The script text is fetched on every call and nothing is cached, so calling the step
        ' twice runs the script twice. Whether a rerun is harmless depends only on the script.
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte2SQL()
        ' The command gets the default Text command type and the SqlClient default 30-second
        ' timeout. A long DDL script that runs past the timeout fails with a SqlException and is
        ' wrapped below.
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        ' ExecuteNonQuery needs BDados.Conexao to be open already. On a closed connection it
        ' throws InvalidOperationException, which is not a SqlException and so reaches the generic
        ' Catch.
        Try
            ' The affected-row count that ExecuteNonQuery returns is discarded, so a script that
            ' changes zero rows still counts as success.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' MergeSqlEParametro receives both Cmd and ex to build the message. Passing ex as the
            ' inner exception keeps SQL Server's error number and line reachable for whoever
            ' catches ExecuteSqlException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            ' Failures that are not SQL Server errors, such as the closed-connection case, reach
            ' the caller as their original type and are not converted to ExecuteSqlException.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1558 Parte1 script with the same flow and error wrapping as the 1555 step above.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' Only errors reported by SQL Server take this path; a failure before execution falls
            ' through to the generic handler.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1559 Parte1 script. Like the others, it changes only the database and leaves BDados
    ''' and its connection reference as they were, even though BDados is passed ByRef.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte1 of 1562. Parte1 and Parte2 are separate ExecuteNonQuery calls and so separate
    ''' batches, so a T-SQL variable declared in one part is not visible in the other.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            ' Nothing in these methods undoes an earlier part when a later one fails. If Parte2
            ' throws, whatever Parte1 committed stays in the database.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte2 of 1562. It runs its own text without checking whether Parte1 ran; that ordering
    ''' rests with the caller.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1566 Parte1 script, which is the only part for 1566 among these methods.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1566Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1566Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1566Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte1 of 1569. It has the same independence from Parte2 as the 1562 pair.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte2 of 1569. An error raised inside this batch is reported from this command's text, so
    ''' the wrapped message describes Parte2 and not the version as a whole.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1570Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1570Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1570Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1572 Parte1 script.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1572Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1572Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1572Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1573Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1573Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1573Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        ' A zero code is treated as "no user", and the parameter is then left out entirely instead
        ' of being sent as 0 or NULL. If the script still refers to @CdPessoaUsuaria, SQL Server
        ' reports an undeclared scalar variable, which comes back wrapped as ExecuteSqlException.
        If Contexto.CdPessoaUsuaria <> 0 Then
            With Cmd
                ' The parameter is declared as SqlDbType.Int before its value is set, so SqlClient
                ' does not infer the type from the value. For example, a Contexto.CdPessoaUsuaria
                ' of 42 is sent as int 42.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = Contexto.CdPessoaUsuaria
            End With
        End If
        ' Because the parameter is bound before execution, it is already in Cmd.Parameters when
        ' MergeSqlEParametro builds the error message for a failure.
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1575Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1575Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1575Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        ' Contexto is read again here and not carried over from the 1573 step, so a change to the
        ' user code between the two calls is picked up.
        If Contexto.CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = Contexto.CdPessoaUsuaria
            End With
        End If
        ' With no user bound, the command runs with an empty parameter collection.
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte1 of 1576, the first of three parts. Each part runs as its own batch, in the order the
    ''' caller chooses.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte2 of 1576. It can depend only on what Parte1 left in the database, not on any session
    ''' variables from it.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte3 of 1576, the last part of that version.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte3
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte3SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            ' The three 1576 parts share the same connection, so session settings changed by SET
            ' inside a script stay in effect for later commands on that connection.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1581 Parte1 script.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1581Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1581Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1581Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the 1582 Parte1 script.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1582Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1582Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1582Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte1 of 1588, which runs independently of the 1588 Parte2 step below.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte2 of 1588.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte1 of 1590.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1590. A SqlException here still carries Parte2's command into the wrapped message,
    ''' which helps tell which part of the version failed.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte1 of 1593.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1593.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1594 Parte1 script.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1594Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1594Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1594Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1595 Parte1 script.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1595Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1595Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1595Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte1 of 1596.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1596.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte2SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1597 Parte1 script.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1597Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1597Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1597Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the 1598 Parte1 script, which has the highest version number among these steps.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1598Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1598Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1598Parte1SQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' Like every step here, this one reports failure only by throwing. The caller has to
            ' stop running later steps itself if an earlier one fails.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
