' Runs a series of SQL Server schema-update steps, one method per step, each named by a version
' and a part number. Every method follows the same path. It asks ParametroDALSQL for that step's
' SQL text, binds it to a new SqlCommand on the connection held by the given BancoDeDados, and
' executes it without reading rows. A SqlException is turned into an ExecuteSqlException. The
' methods share no state beyond the caller's connection, and nothing here enforces the order of
' the steps or checks which ones have already run; that is left to whoever calls them through
' IParametroDAL.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' Being Private while implementing an IParametroDAL member, this method can be reached only
    ''' through a reference typed as that interface. BDados is taken ByRef but never reassigned, so
    ''' the caller's reference is unchanged; only its Conexao is read. That connection must already
    ''' be open, because ExecuteNonQuery on a closed connection raises InvalidOperationException,
    ''' which ends up in the general Catch below.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2

        ' The SQL text comes from the ParametroDALSQL function with the same name plus the SQL
        ' suffix, so changing what a step does means changing that function, not this method. An
        ' empty or missing text makes ExecuteNonQuery raise InvalidOperationException.
        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2SQL()

        ' No parameters are ever added to this command and no Transaction is assigned to it; if
        ' the connection has a pending local transaction, ADO.NET refuses to run the command and
        ' raises InvalidOperationException.
        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            ' The returned count of affected rows is discarded, and the step counts as done once
            ' this call returns without an exception. The command keeps the default 30-second
            ' CommandTimeout, so a step that runs longer surfaces as a SqlException and is wrapped
            ' below.
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            ' The command itself and the caught SqlException go to ParaString.MergeSqlEParametro,
            ' and the resulting string is passed to ExecuteSqlException together with the original
            ' SqlException, so callers can catch one exception type for database errors.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            ' This branch has to stay after the SqlException one: SqlException derives from
            ' Exception, so a general branch placed first would take it before it could be
            ' wrapped. Other exceptions keep their type, but Throw ex restarts the stack trace at
            ' this line.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the previous step; the only difference is which ParametroDALSQL function
    ''' supplies the text. Nothing checks that part 2 has run, so calling part 3 first executes its
    ''' SQL against whatever schema is present.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte3

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte3SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The SQL runs outside any transaction of its own: if the batch fails partway, this method
    ''' does not undo statements that already completed, and the ExecuteSqlException tells the
    ''' caller only that this step failed.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' A new SqlCommand is created on each call, so no command state carries over from earlier
    ''' steps; the only thing shared with them is BDados.Conexao.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns nothing. Success is shown only by the absence of an exception, so any record of
    ''' progress can be made only after this call returns.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The SQL text is fetched before the Try block, so an exception raised by ParametroDALSQL
    ''' reaches the caller unwrapped, passing through neither Catch branch.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The command is also built outside the Try block, so an error in the constructor bypasses
    ''' both Catch branches; only ExecuteNonQuery is guarded.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The version numbers in these names are not contiguous. No version number is derived or
    ''' validated anywhere here; the method simply runs the text supplied for its name.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The whole SQL text goes to the server as a single command, so its statements arrive in one
    ''' round trip and run as one batch on the connection.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' A timeout during this step also surfaces as SqlException and is wrapped, so by type alone it
    ''' cannot be told apart from an error in the SQL itself; only the wrapped SqlException carries
    ''' that difference.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Running this step again executes the same SQL again. Whether that succeeds depends entirely
    ''' on the text from ParametroDALSQL, because this method has no guard against repetition.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' A new step needs three pieces that match by name: a member on IParametroDAL, a SQL function
    ''' on ParametroDALSQL, and a method here that implements the former by running the latter.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The error text for ExecuteSqlException is built from this command object, so it reflects the
    ''' SQL sent for this part only.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Opens no connection and closes none; the connection's lifetime belongs to whoever owns
    ''' BDados.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' CommandType is left at its default of Text, so the SQL string is sent as a plain batch
    ''' rather than treated as a stored procedure name.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte2

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte2SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Messages the server sends without raising an error, such as PRINT output, are not read here;
    ''' only errors severe enough to become a SqlException reach the Catch below.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the second 1635 part; its preconditions and failure handling are the same as the first
    ''' part's.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte2

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte2SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The three 1636 parts each run as a separate command, so a failure in one leaves the earlier
    ''' parts applied. A retry can resume from the failed part only if the caller tracks which parts
    ''' finished.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte2

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte2SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            ' The call blocks the current thread until the server finishes or the timeout expires;
            ' no step here uses an asynchronous variant.
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte3

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte3SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' A caller that catches the resulting ExecuteSqlException cannot tell from its type which step
    ''' failed; only the text built from this command identifies the SQL involved.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1637Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1637Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1637Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The 1639 update is split into four parts, each its own call and command, so an error stops
    ''' only the part that raised it.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte2

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte2SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte3

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte3SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Last of the four 1639 parts. Like the others, it reads no data back from parts 1 to 3 and
    ''' assumes nothing about their results.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte4

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte4SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Conexao is the only member of BancoDeDados this method reads.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1640Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1640Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1640Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The 1642 update is spread over three parts. The split shows only in the three
    ''' ParametroDALSQL functions they read; each part is executed the same way.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte1

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte1SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte2

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte2SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Final 1642 part. Apart from what its SQL changes on the server, running it alters neither
    ''' BDados nor the reference the caller holds.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte3

        Dim tSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte3SQL()

        Dim tCommand As SqlCommand

        'cria o comando
        tCommand = New SqlCommand(tSQL, BDados.Conexao)

        'executa a instrucao
        Try
            tCommand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(tCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
