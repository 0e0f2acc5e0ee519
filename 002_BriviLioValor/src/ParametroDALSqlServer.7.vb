' Applies numbered database-structure upgrade steps to a SQL Server database, one step per
' IParametroDAL member. Each method gets the full SQL text for its step from ParametroDALSQL,
' binds it to the SqlConnection held in BDados.Conexao, and runs it once with ExecuteNonQuery. A
' few steps first check whether a named database object exists and run one of two scripts
' depending on the answer. One step passes a value taken from the connection string into the
' script builder. Nothing here enforces an order among the steps, and no state is kept between
' calls beyond the caller's connection.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL


    ''' <summary>
    ''' Builds its script from a value read out of the live connection string rather than from a
    ''' parameter. BDados.Conexao must be a SqlConnection, because the DirectCast throws
    ''' InvalidCastException otherwise. That exception is raised before the Try block, so it is
    ''' never wrapped.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte2

        ' Splits the connection string on each ';' so that the segments can be picked by position.
        ' This relies on the segment the script needs always being the second one in the string.
        Dim dadosDaConexao As String() = DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection).ConnectionString.Split(CChar(";"))
        ' With "Data Source=srv;Initial Catalog=Base;..." the segment at index 1 is "Initial
        ' Catalog=Base" and the text after its first '=' is "Base". If that segment has no '=',
        ' IndexOf returns -1 and adding 1 gives 0, so the whole segment is passed. A string with
        ' only one segment throws IndexOutOfRangeException before any SQL runs.
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte2SQL(dadosDaConexao(1).Substring(dadosDaConexao(1).IndexOf("=") + 1))
        ' The command carries no SqlParameters: any value the script needs is already embedded in
        ' the SQL text. It runs on the caller's connection as is.
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            ' Runs every statement in the script as one batch. The affected-row count that
            ' ExecuteNonQuery returns is discarded, so the step reports nothing back to the
            ' caller.
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            ' Turns a SQL Server error into an ExecuteSqlException. The message is built by
            ' ParaString.MergeSqlEParametro from the failing command and the error, and the
            ' original SqlException is passed along as the second argument.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Any exception that is not a SqlException leaves the method unwrapped. Examples are
            ' InvalidOperationException from a closed connection, or a timeout raised outside
            ' SqlClient.
            Throw ex
        End Try
    End Sub



    ''' <summary>
    ''' Runs a script that takes no arguments. Whatever the script contains is fixed by
    ''' ParametroDALSQL, so the result does not depend on the target database's settings.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte1

        Dim dadosDaConexao As String() = DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection).ConnectionString.Split(CChar(";"))
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Takes its script directly from ParametroDALSQL with no arguments and no existence check, so
    ''' every call runs the same text.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte2SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The command is not given a SqlTransaction. If a later statement in the script fails, any
    ''' statements that already completed stay applied when the wrapped exception is thrown.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte3
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte3SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The cast of BDados.Conexao sits outside the Try. A connection of any other type therefore
    ''' fails with InvalidCastException instead of ExecuteSqlException.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte2SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' ExecuteNonQuery needs an already open connection. On a closed one SqlClient throws
    ''' InvalidOperationException, which passes through the general Catch unchanged.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte3
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte3SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The command keeps SqlCommand's default 30-second CommandTimeout. A script that runs longer
    ''' fails with a SqlException, which is then wrapped like any other SQL error.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte4
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte4SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' BDados is received ByRef but is never reassigned here, so the caller's reference is left
    ''' unchanged. Only the database behind its connection is modified.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte5
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte5SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Because no transaction is set on the command, it can run only when the connection has no
    ''' pending local SqlTransaction. SqlClient rejects such a command with
    ''' InvalidOperationException.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Produces no return value and no output. Success is signalled only by the method returning
    ''' without an exception.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte2SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Chooses between two scripts by asking _verificarSeObjetoExisteNoBanco whether an object
    ''' named "vCliente" exists. The Parte1 script runs when it exists, and the Parte11 script runs
    ''' when it does not.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte1
        Dim SQL As String = String.Empty
        ' This first command, with empty text, is replaced in both branches below. Only one of the
        ' two selected scripts ever reaches ExecuteNonQuery.
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' The existence check runs before anything is executed. If the check itself throws,
        ' neither script runs and that exception propagates unwrapped.
        If _verificarSeObjetoExisteNoBanco(BDados, "vCliente") Then

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte1SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Else

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte11SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        End If


        Try
            ' A SqlException carries the text of whichever branch script was chosen, so the
            ' wrapped message shows which of the two alternatives failed.
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same two-way pattern, keyed on an object named "vConsumoCombustivel". The Parte2 script runs
    ''' when it is present and the Parte22 script when it is absent.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2
        Dim SQL As String = String.Empty
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' Exactly one of the two scripts executes per call. When the object exists, the Parte22
        ' text is never sent to the server.
        If _verificarSeObjetoExisteNoBanco(BDados, "vConsumoCombustivel") Then

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Else

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte22SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        End If

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Keyed on an object named "vContaAReceber". The Parte3 script runs if it exists and the
    ''' Parte33 script otherwise.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3
        Dim SQL As String = String.Empty
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If _verificarSeObjetoExisteNoBanco(BDados, "vContaAReceber") Then

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Else

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte33SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        End If

        ' Each branch builds a new command, so the command executed here always holds the branch's
        ' script and not the empty placeholder.
        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Keyed on "vNotaSaida". The Parte4 script runs when that object is found and the Parte44
    ''' script when it is not.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4
        Dim SQL As String = String.Empty
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' The answer comes from the same connection the script then runs on. Both therefore see
        ' the same database at the moment of the call.
        If _verificarSeObjetoExisteNoBanco(BDados, "vNotaSaida") Then

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Else

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte44SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        End If

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Keyed on "vCartaFrete". Its presence selects the Parte5 script, and its absence selects the
    ''' Parte55 script.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte5
        Dim SQL As String = String.Empty
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If _verificarSeObjetoExisteNoBanco(BDados, "vCartaFrete") Then

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte5SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Else

            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte55SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        End If

        ' When the object exists, running the step again sends the same Parte5 text to the server
        ' once more. Whether a repeat succeeds depends entirely on that script.
        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unconditional step: no existence check is made. The Parte6 script is sent as is on every
    ''' call.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte6
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte6SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Another unconditional step. Any SQL Server error raised while the script runs reaches the
    ''' caller as ExecuteSqlException.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte7
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte7SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs a single fixed script. The only way it can vary is through whatever ParametroDALSQL
    ''' returns for this step.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1527Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1527Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1527Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fixed script with no arguments. A connection that is not a SqlConnection fails at the cast
    ''' before the Try block.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fixed script step. The returned row count is ignored, so a script that affects no rows still
    ''' counts as success.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte2
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte2SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the existence test on "vNotaSaida" that the 1523 step uses, and chooses between the
    ''' Parte3 and Parte33 scripts. The choice reflects the database state at the moment this step
    ''' runs.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte3
        Dim SQL As String = String.Empty
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If _verificarSeObjetoExisteNoBanco(BDados, "vNotaSaida") Then
            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte3SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Else
            SQL = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte33SQL()
            comando = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        End If

        ' Only the script selected above is executed. A failure is wrapped with that script's text
        ' through MergeSqlEParametro.
        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unconditional step. It needs an open connection with no pending local transaction, as every
    ''' command in this class does.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the script returned by the ParametroDALSQL call below, with no arguments and no
    ''' existence check.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1529Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1529Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fixed script step. Errors other than SqlException, such as a closed connection, propagate
    ''' unwrapped.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1532Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1532Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1532Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the script returned by the ParametroDALSQL call below. That text is fixed, with no
    ''' arguments and no branch.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1533Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1533Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fixed script step, following the same pattern as the others: fetch the SQL, bind it to the
    ''' SqlConnection, run it once, and wrap any SqlException.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1
        Dim SQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1SQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
