' Runs database structure updates, one method per version number and part. Each method takes its
' SQL text from a matching shared function on ParametroDALSQL and executes it once, as a
' non-query, on the connection held by the BancoDeDados it receives. The methods are private, so
' outside the class they are reached through the IParametroDAL members they implement, and the
' caller decides which steps run and in what order. They share no state with each other; the only
' common object is the caller's connection, which must already be open. Every method turns a
' SqlException into an ExecuteSqlException built from the failed command and rethrows any other
' exception, and four steps raise the command timeout to 6000 seconds.
Imports BriviLio.Valor.Comum

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' Applies part 1 of the 1599 update. Nothing is returned, so success means only that the SQL
    ''' ran without error. BDados is passed ByRef but never reassigned here, so the caller's
    ''' reference is left as it was.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte1
        ' The whole statement text comes from ParametroDALSQL with no arguments, and no parameters
        ' are added to the command, so changing what this step does means changing that function.
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte1SQL()

        ' The command is bound to BDados.Conexao and keeps the default CommandTimeout of 30
        ' seconds, so a statement that runs longer fails with a timeout SqlException.
        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            ' ExecuteNonQuery needs the connection already open. On a closed connection it throws
            ' InvalidOperationException, which is not a SqlException and so falls to the general
            ' catch below. The affected-row count it returns is ignored.
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            ' Server-side errors are rewrapped: MergeSqlEParametro receives both the failed
            ' command and the exception to build the message, and the original SqlException is
            ' passed as the second constructor argument.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            ' Any other failure, such as the closed-connection case above, goes on to the caller
            ' with its type unchanged.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 2 of 1599 follows the same flow as part 1: it reads the text from its own
    ''' ParametroDALSQL function, runs it once on the shared connection and wraps any SqlException.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte2SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 3 of 1599. Like the other parts, it runs only its own text, so the order between parts
    ''' is set by whoever calls them through IParametroDAL, not here.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte3
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte3SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The only part for 1600. Its SQL comes from the Parte1SQL function and runs with the
    ''' 30-second default timeout.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1600Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1600Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1600Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            ' A failed statement here surfaces as ExecuteSqlException. Because SqlException cannot
            ' be inherited from, callers that catch only SqlException will not see it.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The single step for 1601, built the same way as the others, with no extra settings on the
    ''' command.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1601Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1601Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1601Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' First of three parts for 1602. Each part is a separate command, and nothing in these methods
    ''' groups the parts into one transaction. Work done by part 1 therefore stays in place if part
    ''' 2 later fails, unless the SQL text itself handles that.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 2 of 1602. It is identical in flow to part 1 except for the ParametroDALSQL function it
    ''' reads.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte2SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 3 of 1602, the last of that version's steps in this class.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte3
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte3SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            ' Because the returned row count is discarded, a statement that affects zero rows
            ' still counts as success.
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1603, run with the default timeout.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 2 of 1603. The command gets no parameters, so the text must be complete on its own.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte2SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The only part for 1606.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1606Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1606Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1606Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1607. From here through 1619 part 1, the text comes from ParametroDALSQL members
    ''' whose names lack the SQL suffix; they are still used only as the string to execute.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1607Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1607Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1607Parte1()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            ' The wrapping is the same as in the other steps, so error handling for every version
            ' is uniform.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1613, run with the default timeout and the common error wrapping.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1613Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1613Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1613Parte1()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 3 for 1614. Its text member carries the same name as this method, but on
    ''' ParametroDALSQL.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte1()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 2 of 1614. It shares the caller's connection with parts 1 and 3 and opens none of its
    ''' own.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte2()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 3 of 1614, the last of that version's steps.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte3
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte3()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1617 still uses the 30-second default; only parts 2 and 3 of this version raise
    ''' it.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte1()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 2 of 1617 is the first step here to run under a longer command timeout.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte2()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            ' CommandTimeout is in seconds, so 6000 allows 100 minutes instead of 30 seconds. It
            ' has to be set before ExecuteNonQuery, because the limit applies when the command
            ' starts.
            cmdParaExecutarNoBancoDeDados.CommandTimeout = 6000
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 3 of 1617 follows the same pattern as part 2, with the extended limit.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte3
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte3()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            ' This is the same 6000-second limit as part 2. A value of 0 would mean no limit at
            ' all, which none of these steps uses.
            cmdParaExecutarNoBancoDeDados.CommandTimeout = 6000
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1618 also runs under the extended timeout.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte1()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            ' Even at 6000 seconds a timeout can still occur. It arrives as a SqlException and is
            ' wrapped like any other server error.
            cmdParaExecutarNoBancoDeDados.CommandTimeout = 6000
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 2 of 1618 is the last step here that raises the timeout.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte2()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            ' At 6000 seconds, this step is allowed 200 times the default 30-second window.
            cmdParaExecutarNoBancoDeDados.CommandTimeout = 6000
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 1 of 1619 is the last step to read a ParametroDALSQL member without the SQL suffix, and
    ''' it returns to the default timeout.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parts 2 through 6 of 1619 read ParametroDALSQL functions ending in SQL and follow the common
    ''' flow.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 3 of 1619. Each part builds a new SqlCommand, so no command state carries over between
    ''' parts.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 4 of 1619, run on the caller's already-open connection.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 5 of 1619. Its errors reach the caller as ExecuteSqlException, like every other step.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Part 6 of 1619, the last of that version's six steps.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The only part for 1621.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The only part for 1622, and the last step in this class. Because each method is tied to an
    ''' IParametroDAL member through Implements, a further step needs a matching interface member
    ''' and ParametroDALSQL function alongside a new method here.
    ''' </summary>
    Private Overloads Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1
        Dim query As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1SQL()

        Dim cmdParaExecutarNoBancoDeDados As New SqlClient.SqlCommand(query, BDados.Conexao)

        Try
            cmdParaExecutarNoBancoDeDados.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdParaExecutarNoBancoDeDados, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
