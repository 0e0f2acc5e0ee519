' Runs a fixed set of SQL Server scripts that update the database structure, with one Private
' method per script, each reached only through its IParametroDAL member. Every method takes the
' same path. It reads a ready-made SQL text from ParametroDALSQL, binds it to the SqlConnection
' held by the BancoDeDados passed in, executes it with ExecuteNonQuery and returns nothing. The
' only state the methods share is that caller-owned connection, which none of them opens, closes
' or binds to a transaction. A SqlException becomes an ExecuteSqlException whose message
' Conversor.ParaString.MergeSqlEParametro builds from the command and the original error. Any
' other exception is thrown on to the caller.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

#Region "Atualização Estrutura BD"

    '#1457
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte1
        ' The script text comes fully built from ParametroDALSQL and no parameters are added to
        ' the command, so any value the script needs must be written literally inside that text.
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte1Sql
        ' ExecuteNonQuery reports affected rows. A script whose UPDATE touches 5 rows yields 5,
        ' while a script made only of statements such as ALTER TABLE, or one run under SET NOCOUNT
        ' ON, yields -1. The value stays local because the Sub has no return value.
        Dim resultado As Integer
        ' The CType cast is outside the Try, so if Conexao holds some other connection type, the
        ' InvalidCastException reaches the caller directly and is not wrapped in an
        ' ExecuteSqlException.
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' ExecuteNonQuery needs an open connection. A closed connection, or a Conexao of
            ' Nothing, raises InvalidOperationException, which is not a SqlException and so leaves
            ' through the general Catch. No CommandTimeout is set, so the SqlCommand default of 30
            ' seconds applies, and a script that runs longer fails with a SqlException.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' VB uses the first Catch whose type matches, so this clause has to stay above the one
            ' for Exception; if the two were swapped, SQL errors would never be wrapped. The
            ' original SqlException is passed as the second argument, next to the merged message.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Any non-SQL failure, such as the InvalidOperationException from an unopened
            ' connection, is rethrown as the same exception object.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Each part runs as its own command and its own round trip to the server. If this part fails,
    ''' parts that already ran are not undone here, because nothing in this class wraps the parts in
    ''' a transaction.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte2
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte2Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' No Transaction is assigned to the command. SqlClient therefore refuses to run it
            ' while the connection has a pending local transaction, and throws
            ' InvalidOperationException instead of executing the script.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Nothing here records or checks which parts have already run. The caller decides which parts
    ''' run and in what order, and calling a part twice sends its script to the server a second
    ''' time.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte3
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte3Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The whole text goes to the server as a single batch. A script therefore cannot use
            ' client-side batch separators such as GO, which query tools understand but SqlClient
            ' does not.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This method differs from its neighbours only in the ParametroDALSQL member it reads. Because
    ''' each method carries its own copy of the execute-and-wrap logic, any change to error handling
    ''' must be made in every method of the region.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte4
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte4Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' BDados is passed ByRef, but no method here assigns to it, so the caller's reference comes
    ''' back exactly as it was passed in.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte5
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte5Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' Only server errors above severity 10 raise SqlException. PRINT output and
            ' lower-severity messages go to the connection's InfoMessage event and let the method
            ' return normally.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte6
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte6Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' If a SqlDataReader is still open on this connection and multiple active result sets
            ' are not enabled, ExecuteNonQuery throws InvalidOperationException. That exception
            ' takes the general Catch path, not the wrapping path.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte7
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte7Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1460_01
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte2
        ' Like the rest of the region, this method is Private yet implements an interface member,
        ' so it can only be reached through a variable typed as IParametroDAL.
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte2Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' Because a new ExecuteSqlException is always thrown here, code further up that
            ' catches only SqlException will not see failures from this script; it has to catch
            ' ExecuteSqlException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '1460_02
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte3
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte3Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The command is sent with the default CommandType of Text, so the string is executed
            ' as written and not looked up as a stored procedure name.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '1460_04
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte5
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte5Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1465
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1465(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1465
        ' If the server reports an error partway through the script, the whole call still fails
        ' with one SqlException. Statements that ran before the failing one may already have taken
        ' effect, since nothing here rolls them back.
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1465Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' ExecuteNonQuery blocks the calling thread until the server finishes the script or
            ' the 30-second default timeout expires.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1467
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte1Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The connection belongs to the caller's BancoDeDados. Calls that share it must not
            ' overlap, because SqlConnection is not meant to serve two threads at once.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte2
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte2Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte3
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte3Sql
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1470
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1470(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1470
        ' Visual Basic resolves member names without regard to case, so this member name ending in
        ' SQL binds the same way as the ones above that end in Sql.
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1470SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1472
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' A constraint or schema conflict raised by the script arrives here as a SqlException,
            ' so it is reported through ExecuteSqlException together with the merged command text.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte2
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte2SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte3
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte3SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The script shares the connection's session state, such as SET options and the
            ' current database. Whatever a previous script left set on this connection is still in
            ' effect when this one runs.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte4
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte4SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1473
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1473Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1473Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1473Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The method succeeds whenever ExecuteNonQuery returns without throwing, whatever
            ' count it reports, so a script that affects no rows is treated the same as one that
            ' affects many.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1474
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1474Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1474Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1474Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1477
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' Each call builds a new SqlCommand, so nothing from the previous part, such as
            ' parameters or timeout settings, carries over to this one.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte2
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte2SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1478
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1478Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1478Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1478Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The caller learns the outcome only by whether this Sub throws: a normal return means
            ' the server accepted the whole batch.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '1480
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1480Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1480Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1480Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '#1483
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1483Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1483Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1483Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The merged message is built from cmd while the command still holds this script's
            ' text, so the reported text matches the script that failed.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '#1484
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte1
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte1SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' The result count from this part is not compared against any expected value, so a
            ' script that quietly changes nothing still returns normally.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte2
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte2SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte3
        Dim comando As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte3SQL
        Dim resultado As Integer
        Dim cmd As New SqlCommand(comando, CType(BDados.Conexao, SqlConnection))
        Try
            ' Like every other part, this one does not check its position in the sequence. Running
            ' it before the parts it depends on only fails if the server rejects the script.
            resultado = cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


End Class
