' Runs a series of SQL Server structure-update steps, each method implementing one IParametroDAL
' member by running one block of SQL text. Every method follows the same path. It fetches its SQL
' text from ParametroDALSQL and binds it to the connection held by the BancoDeDados argument. It
' then executes the text without reading any results and turns a SqlException into an
' ExecuteSqlException. The methods share no fields and keep no state between calls, so the caller,
' working through the interface, decides which steps run and in what order. The connection must
' already be open, and no method here opens or closes it.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' The method is Private but Implements an interface member, so it can be called only through
    ''' an IParametroDAL reference. BDados is passed ByRef but is never reassigned here, so the
    ''' caller's reference is left as it was.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte1
        ' The SQL for this step is built in ParametroDALSQL, not here, so changing what the step
        ' does means editing that method.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte1SQL()
        ' The command gets only text and connection: CommandType stays Text, CommandTimeout keeps
        ' the ADO.NET default of 30 seconds, and no Transaction is assigned, so ADO.NET rejects
        ' the call if a local transaction is pending on that connection.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            ' ExecuteNonQuery returns a row count that is thrown away, so success means only that
            ' no exception was raised. For a pure DDL batch that count would be -1, and for an
            ' UPDATE touching 3 rows it would be 3.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' The message comes from Conversor.ParaString.MergeSqlEParametro, given both the
            ' command and the caught error. The original SqlException is passed as the second
            ' argument so its error numbers stay reachable. No parameters are ever added here, so
            ' the command reaches the helper with an empty parameter collection.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            ' Non-SQL failures are rethrown as the same exception object, not wrapped. For
            ' example, a closed BDados.Conexao makes ExecuteNonQuery raise
            ' InvalidOperationException, which ends up here.
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte2SQL()
        ' A new command is created on every call and nothing is cached, so calling this step twice
        ' sends the SQL twice. Whether a second run fails depends only on the SQL text, because
        ' nothing here checks whether the step was already applied.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' This handler must stay above the general Exception handler. SqlException derives
            ' from Exception, so reversing the order would let the general handler take every
            ' error and ExecuteSqlException would never be raised.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte1
        ' The whole text goes to the server as one batch. GO is only a client-tool separator, so
        ' SQL Server reports it as a syntax error if it appears inside the text.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte1SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' If MergeSqlEParametro or the ExecuteSqlException constructor throws, the sibling
            ' Catch ex As Exception does not catch it. That new exception replaces the
            ' SqlException for the caller.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte2
        ' Statements such as CREATE PROCEDURE, CREATE VIEW, CREATE FUNCTION or CREATE TRIGGER must
        ' be the only statement in their batch, so one text block can hold at most one of them.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte2SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' Only server errors of severity 11 or higher raise SqlException. PRINT output and
            ' informational messages of severity 10 or lower pass silently, so this step still
            ' counts as successful when they occur.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1488Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1488Parte1
        ' A statement that runs past the 30 second default timeout raises SqlException, which is
        ' wrapped below like any other database error.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1488Parte1SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' Callers that need to tell database failures apart from connection or state failures
            ' must catch ExecuteSqlException separately from the exceptions rethrown by the next
            ' handler.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1489Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1489Parte1
        ' In autocommit mode, statements of the batch that finished before a failing one stay
        ' applied unless the SQL text wraps them in its own transaction. A failed step can
        ' therefore leave the structure partly changed.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1489Parte1SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' An error of severity 20 or higher makes SQL Server close the connection. This call
            ' then reports ExecuteSqlException, and the next step run on the same BDados fails
            ' with InvalidOperationException from the general handler.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1490Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1490Parte1
        ' A method name here must keep matching its IParametroDAL member and its ParametroDALSQL
        ' counterpart. Renaming one alone breaks the Implements clause or this call at compile
        ' time.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1490Parte1SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            ' The general handler adds no information, so the caller receives the exception
            ' exactly as ExecuteNonQuery or SqlCommand raised it.
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte1
        ' If this returns Nothing or an empty string, ExecuteNonQuery raises
        ' InvalidOperationException because CommandText is not initialized. That error goes to the
        ' general handler, not the SqlException one.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte1SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte2SQL()
        ' The connection is read from BDados.Conexao, so a BancoDeDados whose Conexao is Nothing
        ' lets the command be created but makes ExecuteNonQuery raise InvalidOperationException.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte3
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte3SQL()
        ' Each numbered part is a separate method with its own batch, so a failure in one part
        ' leaves any parts the caller already ran applied.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte1SQL()
        ' Nothing is read back from the server, so SELECT results produced by the text are
        ' discarded along with the row count.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte2SQL()
        ' The method neither opens nor closes the connection, so BDados keeps ownership of its
        ' lifetime across any sequence of steps.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte1SQL()
        ' The batch runs under whatever database context and session settings the connection
        ' currently holds, including any earlier USE or SET from a previous step on the same
        ' connection.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte2SQL()
        ' A deadlock or lock timeout during this step reaches the caller as ExecuteSqlException,
        ' the same as a syntax error. Any retry decision belongs to the caller.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte1SQL()
        ' Because the command carries no Transaction, this step cannot be rolled back together
        ' with other steps by a caller-side SqlTransaction.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte2SQL()
        ' The command object is not kept after the method returns, so no later step can reuse its
        ' settings or parameters.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte1SQL()
        ' The step runs synchronously, so the calling thread is blocked until the server finishes
        ' or the timeout expires.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte2SQL()
        ' Any change to the generated SQL is picked up on the next call, because the text is
        ' requested fresh each time rather than stored.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1505Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1505Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1505Parte1SQL()
        ' The command timeout can only be changed inside this method, since the command is created
        ' and used locally.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte1SQL()
        ' Errors raised by RAISERROR or THROW inside the SQL text with severity 11 or higher
        ' surface here as SqlException and are wrapped below.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte2SQL()
        ' Structure changes made by earlier parts are visible to this batch because all parts use
        ' the same connection.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte3
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte3SQL()
        ' An exception from creating the command itself is thrown before the Try block, so it
        ' reaches the caller unwrapped.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte1SQL()
        ' When several errors occur in one batch, the single SqlException carries all of them in
        ' its Errors collection, and the wrapping keeps it as the second argument.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte2SQL()
        ' A failure here does not stop the caller from invoking later steps, since no state
        ' records that this step failed.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1513Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1513Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1513Parte1SQL()
        ' The batch text may contain several statements, and the server runs them in the order
        ' written.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte1SQL()
        ' Only this method and its ParametroDALSQL counterpart decide what this step does, so the
        ' text can be tested alone against an open connection.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte2SQL()
        ' A closed or broken connection at this point leads to the general handler, not to
        ' ExecuteSqlException.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte3
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte3SQL()
        ' Invoking this method through IParametroDAL with a BancoDeDados from another provider
        ' still yields a SqlCommand, so Conexao must be a SqlConnection.
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte1
        ' This step behaves exactly like the others, so the error handling and connection rules
        ' described for the first method hold here unchanged.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte1SQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
