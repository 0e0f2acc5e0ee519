' Applies database structure upgrades, with one SQL Server script per method, each tied to a
' version and part of the IParametroDAL upgrade contract. Nearly every method takes a fixed text
' from ParametroDALSQL, runs it with ExecuteNonQuery on the connection held by BDados, and turns a
' SqlException into an ExecuteSqlException built from the command and the error. The 1647 Parte1
' step first checks that a named database object exists. The 1649 Parte4 step reads a list of
' statements from the database and then runs them one by one. These methods build their commands
' on the caller's connection without opening it, so it must already be open before any of them is
' called.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL


    ''' <summary>
    ''' Executes the 1642 Parte4 script and returns nothing. The private Implements clause means it
    ''' is reachable only through an IParametroDAL reference, not by name on ParametroDALSqlServer.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte4

        ' The text is sent to SQL Server unchanged and no parameters are added, so the script must
        ' be complete on its own.
        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte4SQL

        ' The cast needs Conexao to be a SqlConnection. Any other type throws InvalidCastException
        ' here, before the Try, so that failure is not converted into ExecuteSqlException.
        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            ' The affected-row count that ExecuteNonQuery returns is discarded. The default
            ' 30-second command timeout applies because none is set here.
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            ' The SqlException is kept as the inner exception, so a caller catching
            ' ExecuteSqlException can still read the SQL Server error number. The message is
            ' whatever MergeSqlEParametro builds from the command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            ' Non-SQL failures reach the caller with their own type rather than as
            ' ExecuteSqlException. An example is the InvalidOperationException raised when the
            ' connection is closed.
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1644 Parte1 script with the same cast, the 30-second default timeout and the
    ''' SqlException translation used by the 1642 Parte4 step.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1644 Parte2 script. Nothing here checks whether Parte1 ran, so any dependency
    ''' between the parts rests on the SQL text and on the order the caller uses.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1645 Parte1 script every time the method is called, with no guard. Repeating it is
    ''' harmless only if the script itself tolerates objects that already exist.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1645 Parte2 script with no timeout or parameter changes and the same error
    ''' translation as the other plain parts.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte3

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1647 Parte1 script only when _verificarSeObjetoExisteNoBanco reports that
    ''' TriggerItemNotaSaida_E exists. When it does not exist, the method returns without creating a
    ''' command, so on such a database the call has no further effect.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1647Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1647Parte1


        ' The existence check runs outside the Try, so any exception it raises reaches the caller
        ' without conversion into ExecuteSqlException.
        If (_verificarSeObjetoExisteNoBanco(BDados, "TriggerItemNotaSaida_E")) Then


            ' The text and command are built only inside the If, so nothing is prepared when the
            ' object is absent.
            Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1647Parte1SQL

            Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

            Try
                spCommand.ExecuteNonQuery()
            Catch Ez As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
            Catch ex As Exception
                Throw ex
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Runs the 1648 Parte1 script. Unlike the 1647 step it has no existence check and runs
    ''' whatever the database currently holds.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the 1648 Parte2 script under the default timeout, with SqlException wrapped as in the
    ''' other parts.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1649 Parte1 script. Together with Parte2, Parte3 and Parte5 to Parte7 it follows
    ''' the plain execute-and-wrap pattern; only Parte4 differs.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1649 Parte2 script, unconditionally and with no parameters.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1649 Parte3 script, with the same handling as Parte2.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte3

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte3SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte4


        Dim StrSQL As String = ParametroDALSQL._ObterComandoParaExcluirContraintDaTabelaSql

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        With spCommand
            ' The parameter name must match the placeholder in the lookup text. A VarChar
            ' parameter added without a size takes its length from the assigned value.
            .Parameters.Add("@NomeTabela", SqlDbType.VarChar)
            .Parameters("@NomeTabela").Value = "ExtratoOFX"
        End With


        Dim registros As SqlDataReader

        Try
            ' The reader stays open on the shared connection until it is closed below.
            registros = spCommand.ExecuteReader()

            ' The statements are buffered first because a SqlConnection without multiple active
            ' result sets cannot run another command while this reader is open.
            Dim listaDeComandos As New List(Of String)

            Do While registros.Read
                ' Each row needs a non-null DsComando. CStr on DBNull throws InvalidCastException,
                ' which leaves through the general Catch below.
                listaDeComandos.Add(CStr(registros("DsComando")))
            Loop

            ' Closing the reader before the loop frees the connection. If the lookup returns three
            ' rows, all three strings are in the list before the first one runs.
            registros.Close()

            ' Statements run in the order their rows were read. With zero rows the loop body never
            ' runs and the method does nothing more. A failure stops the loop, and the statements
            ' that already ran stay executed.
            For i As Integer = 0 To listaDeComandos.Count - 1
                _executarComandoSQL(BDados, listaDeComandos(i))
            Next

        Catch Ez As SqlClient.SqlException
            ' This Catch also wraps a SqlException that escapes _executarComandoSQL. In that case
            ' the message is built from spCommand, the lookup query, not from the statement that
            ' was running.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1649 Parte5 script and expects no rows back.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte5

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte5SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1649 Parte6 script, with the same handling as Parte5.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte6

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte6SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1649 Parte7 script, which is the last of the 1649 parts.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte7

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte7SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Raises the command timeout for the 1651 Parte1 script to 600 seconds, ten minutes, instead
    ''' of the 30-second default. This keeps a long-running script from being cancelled early by the
    ''' client.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            ' The timeout must be assigned before ExecuteNonQuery to take effect. A value of zero
            ' would remove the limit entirely.
            spCommand.CommandTimeout = 600
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1651 Parte2 script with the same ten-minute limit as Parte1.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.CommandTimeout = 600
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1651 Parte3 script, again allowing up to 600 seconds.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte3

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte3SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.CommandTimeout = 600
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1651 Parte4 script with the 600-second limit shared by all four 1651 parts.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte4

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte4SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.CommandTimeout = 600
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1652 Parte1 script and returns to the default 30-second timeout.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1652Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1652Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1652Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1653 Parte1 script in the plain pattern, with no guard and no parameters.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1653Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1653Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1653Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1654 Parte1 script. A timeout on any 1654 part surfaces as a SqlException and is
    ''' wrapped like any other SQL error.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1654 Parte2 script in the same way as Parte1.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1654 Parte3 script in the same way as Parte1.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte3

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte3SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the 1655 Parte1 script on the caller's open connection.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte1

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte1SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Runs the 1655 Parte2 script, the last step here. It uses the same cast, the default timeout
    ''' and the same exception handling as the other plain parts.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte2

        Dim StrSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte2SQL

        Dim spCommand As New SqlCommand(StrSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            spCommand.ExecuteNonQuery()
        Catch Ez As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(spCommand, Ez), Ez)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

End Class
