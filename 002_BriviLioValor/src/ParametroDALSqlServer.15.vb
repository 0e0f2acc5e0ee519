' Runs schema-upgrade scripts against SQL Server and builds the unexecuted commands used to
' insert, update and delete parameter rows and to read or refresh checksums. Each upgrade method
' gets its script text from ParametroDALSQL, runs it once on the connection held by BDados, and
' wraps any SqlException in an ExecuteSqlException whose message merges the command text with the
' error. Nothing in these methods checks the current database version, so the caller decides which
' parts run and in what order. The command builders also pull their SQL from ParametroDALSQL and
' bind each parameter to a source column of the same name, which is how a data adapter fills them
' from DataRow values.
Imports System.Data.SqlTypes
Imports System.Runtime.InteropServices.Marshal
Imports BriviLio.Valor.Comum
Imports System.Windows.Forms

Partial Public Class ParametroDALSqlServer : Implements IParametroDAL


    ''' <summary>
    ''' Runs the script for version 1666, part 3, as one batch on the caller's open connection.
    ''' Every upgrade method below follows this exact shape, with only the ParametroDALSQL script
    ''' getter changing. No transaction is set here, so whatever the script commits stays committed
    ''' even if a later part fails.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte3
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte3SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            ' 3600 seconds is one hour, far above the 30-second SqlCommand default, so
            ' long-running structure changes on large tables are not cut off midway.
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            ' The merged text from MergeSqlEParametro becomes the message, and the original
            ' SqlException is kept as the inner exception, so server error numbers stay reachable
            ' through InnerException.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            ' Non-SQL failures, such as a closed or null connection, are rethrown with their type
            ' unchanged rather than wrapped.
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1666, part 4; same timeout and error wrapping as part 3.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte4
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte4SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1666, part 5; differs from its neighbours only in the script it fetches.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte5
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte5SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1666, part 6; same one-hour timeout and wrapping.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte6
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte6SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1666, part 7.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte7
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte7SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1666, part 8.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte8(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte8
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte8SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1666, part 9, the last 1666 part in this class.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte9(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte9
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte9SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1667 has a single part here, run with the same one-hour timeout.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1667Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1667Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1667Parte1SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1668, single part.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1668Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1668Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1668Parte1SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1669, part 1; part 2 follows and needs its own call.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte1SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Version 1669, part 2.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte2SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1670, part 1.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte1SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub


    ''' <summary>
    ''' Version 1670, part 2.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte2SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1671, single part.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1671Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1671Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1671Parte1SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1674, part 1 of three; each part is a separate ExecuteNonQuery, so a failure in part
    ''' 2 leaves part 1's changes in place.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte1
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte1SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1674, part 2.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte2
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte2SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub
    ''' <summary>
    ''' Version 1674, part 3.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte3
        Dim Sql As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte3SQL()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            Cmd.CommandTimeout = 3600
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Runs caller-supplied SQL text exactly as given. Unlike the upgrade methods it does not set
    ''' CommandTimeout, so the 30-second default applies and a long statement fails with a timeout
    ''' SqlException, which is then wrapped.
    ''' </summary>
    Private Sub _executarComandoSQL(ByRef BDados As BancoDeDados, DsComando As String)
        Dim Sql As String = DsComando
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            ' The affected-row count that ExecuteNonQuery returns is discarded, so callers cannot
            ' tell whether anything changed.
            Cmd.ExecuteNonQuery()

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Sub

    ''' <summary>
    ''' Answers whether a named database object exists by running the check query from
    ''' ParametroDALSQL and converting its single scalar result to Boolean.
    ''' </summary>
    Private Function _verificarSeObjetoExisteNoBanco(ByRef BDados As BancoDeDados, NmObjeto As String) As Boolean

        Dim Sql As String = ParametroDALSQL._verificarSeObjetoExisteNoBancoSQL(NmObjeto)
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            ' ExecuteScalar returns the first column of the first row. If there are no rows it
            ' returns Nothing, and CBool(Nothing) yields False.
            Dim O As Object = Cmd.ExecuteScalar()
            ' The conversion follows VB rules: a result of 1 gives True and 0 gives False. A
            ' DBNull result makes CBool throw InvalidCastException, which the general Catch
            ' rethrows.
            Return CBool(O)

        Catch x As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, x), x)
        Catch x As Exception
            Throw x
        End Try
    End Function

    ''' <summary>
    ''' Builds, but does not run, the INSERT command for a parameter row. Each parameter's fourth
    ''' argument is its source column, so an adapter copies values from the DataRow column of that
    ''' name. The CType cast throws InvalidCastException if the connection is not a SqlConnection.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroDALSQL._consultarSQLInsert()
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(Sql, CType(conexao, SqlClient.SqlConnection))
        ' Twenty parameters are added, and every name must match a placeholder in the text from
        ' _consultarSQLInsert. A placeholder without a matching parameter, or a parameter the SQL
        ' never uses, is reported by SQL Server only when the command executes.
        Cmd.Parameters.Add("@Ic_UtilizaSinconizacaoDoBancoDeDados", SqlDbType.Bit, 6, "Ic_UtilizaSinconizacaoDoBancoDeDados")
        ' For fixed-length types such as Int, BigInt and Bit, the size argument (10, 15, 6) does
        ' not change what is sent; the type alone sets the storage.
        Cmd.Parameters.Add("@No_BD", SqlDbType.Int, 10, "No_BD")
        Cmd.Parameters.Add("@No_UltimaAtualizacao", SqlDbType.Int, 10, "No_UltimaAtualizacao")
        ' The last-update-sent and last-update-received counters are BigInt, while
        ' No_UltimaAtualizacao is Int, so their DataRow columns must hold values that fit these
        ' ranges.
        Cmd.Parameters.Add("@No_UltimaAtualizacaoEnviada", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoEnviada")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoRecebida", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoRecebida")
        Cmd.Parameters.Add("@No_UltimaCorrecaoAplicada", SqlDbType.Int, 10, "No_UltimaCorrecaoAplicada")
        ' The two exclusion counters are also BigInt; a DataRow value outside the Int64 range
        ' fails when the parameter is sent.
        Cmd.Parameters.Add("@No_UltimaExclusaoLidaLocalProcessadaServidor", SqlDbType.BigInt, 15, "No_UltimaExclusaoLidaLocalProcessadaServidor")
        Cmd.Parameters.Add("@No_UltimaExclusaoLidaServidorProcessadaLocal", SqlDbType.BigInt, 15, "No_UltimaExclusaoLidaServidorProcessadaLocal")
        Cmd.Parameters.Add("@No_VersaoBD", SqlDbType.Int, 10, "No_VersaoBD")
        Cmd.Parameters.Add("@No_VersaoMinimaNfe", SqlDbType.Int, 10, "No_VersaoMinimaNfe")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaPDV", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaPDV")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaRetFiscal", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaRetFiscal")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaRetGerencial", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaRetGerencial")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaSincronizador", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaSincronizador")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaPDV5", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaPDV5")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaRetGerencial5", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaRetGerencial5")
        Cmd.Parameters.Add("@Ic_PermitirSomenteCaixaSequencial1", SqlDbType.Bit, 6, "Ic_PermitirSomenteCaixaSequencial1")
        Cmd.Parameters.Add("@Ic_UtilizaGatecash", SqlDbType.Bit, 6, "Ic_UtilizaGatecash")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaGAB", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaGAB")
        Cmd.Parameters.Add("@Ic_UtilizaSincronizacaoAdministradoraFidelidade", SqlDbType.Bit, 6, "Ic_UtilizaSincronizacaoAdministradoraFidelidade")

        ' The command is returned unexecuted and undisposed, so ownership passes to the caller,
        ' typically as an adapter's InsertCommand.
        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same twenty parameters as the insert. Any change to the
    ''' column list has to be made in both builders and in both SQL texts.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroDALSQL._consultarSQLUpdate()
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(Sql, CType(conexao, SqlClient.SqlConnection))

        ' No parameter sets SourceVersion, so each one takes the row's Current value. Any WHERE
        ' condition in _consultarSQLUpdate therefore compares against current values, not original
        ' ones.
        Cmd.Parameters.Add("@Ic_UtilizaSinconizacaoDoBancoDeDados", SqlDbType.Bit, 6, "Ic_UtilizaSinconizacaoDoBancoDeDados")
        Cmd.Parameters.Add("@No_BD", SqlDbType.Int, 10, "No_BD")
        Cmd.Parameters.Add("@No_UltimaAtualizacao", SqlDbType.Int, 10, "No_UltimaAtualizacao")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoEnviada", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoEnviada")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoRecebida", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoRecebida")
        Cmd.Parameters.Add("@No_UltimaCorrecaoAplicada", SqlDbType.Int, 10, "No_UltimaCorrecaoAplicada")
        Cmd.Parameters.Add("@No_UltimaExclusaoLidaLocalProcessadaServidor", SqlDbType.BigInt, 15, "No_UltimaExclusaoLidaLocalProcessadaServidor")
        Cmd.Parameters.Add("@No_UltimaExclusaoLidaServidorProcessadaLocal", SqlDbType.BigInt, 15, "No_UltimaExclusaoLidaServidorProcessadaLocal")
        Cmd.Parameters.Add("@No_VersaoBD", SqlDbType.Int, 10, "No_VersaoBD")
        Cmd.Parameters.Add("@No_VersaoMinimaNfe", SqlDbType.Int, 10, "No_VersaoMinimaNfe")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaPDV", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaPDV")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaRetFiscal", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaRetFiscal")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaRetGerencial", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaRetGerencial")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaSincronizador", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaSincronizador")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaPDV5", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaPDV5")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaRetGerencial5", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaRetGerencial5")
        Cmd.Parameters.Add("@Ic_PermitirSomenteCaixaSequencial1", SqlDbType.Bit, 6, "Ic_PermitirSomenteCaixaSequencial1")
        Cmd.Parameters.Add("@Ic_UtilizaGatecash", SqlDbType.Bit, 6, "Ic_UtilizaGatecash")
        Cmd.Parameters.Add("@No_VersaoMinimaPermitidaGAB", SqlDbType.Int, 10, "No_VersaoMinimaPermitidaGAB")
        Cmd.Parameters.Add("@Ic_UtilizaSincronizacaoAdministradoraFidelidade", SqlDbType.Bit, 6, "Ic_UtilizaSincronizacaoAdministradoraFidelidade")

        ' Returned unexecuted; the caller supplies any transaction and disposes the command.
        Return Cmd
    End Function

    ''' <summary>
    ''' The DELETE command has no parameters, so _consultarSQLDelete cannot take values from the row
    ''' being deleted.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroDALSQL._consultarSQLDelete()

        ' Shares the connection passed in, with no timeout or transaction set here.
        Return New SqlClient.SqlCommand(Sql, CType(conexao, SqlClient.SqlConnection))
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(Sql, CType(conexao, SqlClient.SqlConnection))
        ' The Int size of 10 is ignored, as with the other fixed-length parameters.
        Cmd.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")

        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the table-level checksum command with no parameters, so its SQL text must be complete
    ''' on its own.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlClient.SqlCommand(Sql, CType(conexao, SqlClient.SqlConnection))
    End Function

End Class
