' Runs database schema-update steps for a series of version numbers against SQL Server, with one
' method per step. Each method gets its statement text from the matching function on
' ParametroDALSQL, builds a SqlCommand on the connection held by the passed BancoDeDados, and
' executes it without reading any results. The methods keep no state of their own and share only
' that connection, so opening it and ordering the steps are up to the caller. Any SqlException is
' wrapped in ExecuteSqlException, and other exceptions are thrown again. Steps from 1662 onward
' raise the command timeout to one hour.
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' This method is Private but implements the interface member, so callers can reach it only
    ''' through an IParametroDAL reference, never by name on ParametroDALSqlServer. BDados is passed
    ''' ByRef but is never reassigned, so the caller's variable still refers to the same
    ''' BancoDeDados afterwards.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte13(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte13

        Dim sql As String
        ' The same-named SQL function on ParametroDALSQL supplies the whole statement. To change
        ' what this step does to the schema, edit that function rather than this method.
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte13SQL()

        Dim cmd As SqlCommand
        ' The command runs on whatever connection BDados.Conexao holds, and that connection must
        ' already be open. Because the command's Transaction is never set, the connection must not
        ' have a pending local SqlTransaction, or SqlClient throws InvalidOperationException
        ' before any SQL runs.
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            ' No CommandTimeout is set, so the SqlCommand default of 30 seconds applies. The
            ' affected-row count returned here is discarded, so success means only that no
            ' exception was raised.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' Server-side failures, including a command timeout, arrive as SqlException and are
            ' converted here. The helper receives the command, which still carries the SQL text,
            ' together with the error, and the original SqlException is passed on as the second
            ' constructor argument.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Exceptions that are not SqlException, such as the InvalidOperationException from a
            ' closed connection, leave with their type unchanged.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This step has the same flow as Parte13 but reads the Parte14 text. It depends on nothing
    ''' Parte13 leaves in memory, so any dependency between the two lies only in the database state
    ''' the earlier step produced.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte14(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte14

        Dim sql As String
        ' Keep the SQL function name in step with the Parte number in the method name. The
        ' compiler checks the Implements binding, but it cannot notice a call to a neighbouring
        ' step's SQL.
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte14SQL()

        Dim cmd As SqlCommand
        ' A fresh SqlCommand is created for every step, so no timeout or parameter setting carries
        ' over from an earlier call.
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Like its neighbours up to 1661, this step runs under the 30-second default. A long-running
    ''' Parte15 statement would fail with a timeout SqlException, which the catch below turns into
    ''' ExecuteSqlException.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte15(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte15

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte15SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Callers bind through IParametroDAL, so renaming this private method has no effect on them.
    ''' The name after Implements, however, must match the interface member exactly.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte16(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte16

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte16SQL()

        Dim cmd As SqlCommand
        ' If the same BancoDeDados was used for earlier steps, this command simply reuses its
        ' connection. Nothing here opens or closes it.
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' If this step fails, the method leaves with whatever the statement had already changed still
    ''' in place, because nothing here rolls back. Whether the step can be rerun depends on how its
    ''' SQL text is written.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte17(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte17

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte17SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte18 follows the same pattern: fetch the text, bind it to the caller's connection,
    ''' execute, and translate a SqlException.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte18(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte18

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte18SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' For Parte19, an error raised inside the batch, for example a failing ALTER, reaches the
    ''' catch below as a SqlException, not as a return value.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte19(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte19

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte19SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte20 sets no parameters, so the statement text from ParametroDALSQL must be complete and
    ''' self-contained.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte20(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte20

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte20SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte21 also keeps the 30-second default. Only the methods from 1662 onward extend the
    ''' timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte21(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte21

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte21SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte22 has the same contract as the other steps: it returns nothing, and a failure is
    ''' visible to the caller only as an exception.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte22(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte22

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte22SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte23 is the highest 1658 step in this class. Its pattern is identical to the ones before
    ''' it.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte23(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte23

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte23SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This method begins the 1659 steps. Its version number affects only which ParametroDALSQL
    ''' function and interface member it uses, not how it executes.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte2 of 1659 runs the same way. Its own SQL function determines what it assumes about the
    ''' schema.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte2

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte2SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte3 of 1659 likewise uses the default timeout and the shared connection.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte3

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte3SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte4 is the highest 1659 step in this class.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte4

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte4SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This method begins the 1660 steps, which all keep the 30-second default timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte2 of 1660 behaves exactly like Parte1; only the text it fetches differs.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte2

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte2SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' In Parte3 of 1660, a SqlException is wrapped and any other exception passes through
    ''' unchanged, just as in every other step.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte3

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte3SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parte4 is the highest 1660 step in this class.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte4

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte4SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This is the single 1661 step in this class. It is the last method that runs under the
    ''' default command timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1661Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1661Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1661Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This method begins the 1662 steps, which are the first in this class to override the command
    ''' timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            ' CommandTimeout is in seconds, so 3600 allows one hour, 120 times the 30-second
            ' default. For example, a statement taking 10 minutes would fail with a timeout
            ' SqlException without this line but completes here. It must be set before
            ' ExecuteNonQuery, because the value is read when execution starts.
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1662 uses the same one-hour timeout, applied independently to its own command.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte2

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte2SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            ' The timeout applies only to this command object. Each step sets it again because
            ' every method creates a new command.
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte3 is the highest 1662 step in this class.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte3

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte3SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This method begins the 1663 steps, which keep the one-hour limit.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            ' If this statement takes longer than 3600 seconds, SqlClient cancels it and raises a
            ' SqlException, which the catch below wraps.
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1663 has the same timeout and error handling as Parte1.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte2

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte2SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This method begins the 1664 steps, with the same one-hour limit.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            ' The timeout limits only how long this call may run. The connection's own settings
            ' stay unchanged.
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1664 keeps the same pattern. Only its ParametroDALSQL source differs.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte2

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte2SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This method begins the 1666 steps, which again use the extended timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte1

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte1SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            ' A value of 0 here would remove the limit entirely, but 3600 keeps a one-hour ceiling
            ' on this step.
            cmd.CommandTimeout = 3600
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parte2 of 1666 is the final method in the class. Any new step added after it follows the
    ''' same three moves: fetch the text, bind it to BDados.Conexao, and execute it with
    ''' SqlException translation.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte2

        Dim sql As String
        sql = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte2SQL()

        Dim cmd As SqlCommand
        cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.CommandTimeout = 3600
            ' As in the other long-running steps, the longer timeout is set inside the Try block.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
