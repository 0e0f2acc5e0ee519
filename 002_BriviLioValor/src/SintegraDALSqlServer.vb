' Runs a set of SQL Server queries, one per method, and returns each result to the caller as an
' open data reader. Every method takes the same path: it gets its SQL text from SintegraDALSQL,
' binds the text to the connection held by the BancoDeDados argument, adds typed parameters whose
' names must match the placeholders in that text, raises the timeout and calls ExecuteReader. Two
' methods pass flags or an optional date to SintegraDALSQL, so their SQL text changes from call to
' call. The caller owns the returned reader and must read and close it. SQL Server errors come
' back wrapped in ExecuteSqlException.
#Region "Imports"

Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Controlador

#End Region 'Imports

''' <summary>
''' The class has no fields, so calls share nothing except the connection that is passed in. Its
''' methods are Private but implement ISintegraDAL, so other code reaches them only through an
''' interface reference.
''' </summary>
Public Class SintegraDALSqlServer
    Implements ISintegraDAL

#Region "Métodos Sintegra Dal"

    ''' <summary>
    ''' Returns a reader over the rows of the query, filtered by the user code and the entry number.
    ''' Both are sent as Int, so the query's columns and row order depend entirely on the text kept
    ''' in SintegraDALSQL.
    ''' </summary>
    Private Function _ObterValorProdutosST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Common.DbDataReader Implements ISintegraDAL._ObterValorProdutosST

        ' The text here is fixed. If a placeholder is renamed in SintegraDALSQL, the parameter
        ' names below must be renamed to match, or SQL Server reports a parameter that was not
        ' supplied.
        Dim comandoSql As String = SintegraDALSQL._ObterValorProdutosSTSQL

        ' The command uses BDados.Conexao as it is and does not open it. The connection must
        ' already be open, because ExecuteReader raises InvalidOperationException on a closed one.
        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            ' Parameters.Add with only a name and a type creates a parameter that has no value
            ' yet. The next line finds it again by the same name, so the two strings must match
            ' exactly, or the lookup throws IndexOutOfRangeException.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            ' The entry number is bound after the user code. The order does not matter to SQL
            ' Server, because parameters are matched by name, not position.
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With

        Try
            ' CommandTimeout is counted in seconds, so 1800 / 60 gives 30 minutes before the
            ' client gives up, against the default of 30 seconds. Every method here sets the same
            ' value.
            CmdSql.CommandTimeout = 1800
            ' The reader comes back positioned before the first row. An empty result still returns
            ' a reader, whose first Read gives False, so callers should test Read rather than test
            ' for Nothing.
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            ' The new exception's message is built by MergeSqlEParametro from the command and the
            ' error, and the original SqlException is kept as the inner exception. A caller that
            ' catches ExecuteSqlException can still reach the server's error number through it.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            ' Failures that are not SqlException, such as InvalidOperationException from a closed
            ' connection, are thrown again as the same object and are not wrapped.
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the rows for one reference date and one user, using the query text for issued notes.
    ''' </summary>
    Private Function _registroSintegra50NFEmitido(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra50NFEmitido

        Dim comandoSql As String = SintegraDALSQL._registroSintegra50NFEmitidoSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            ' SqlDbType.Date sends only the calendar day, so any time of day in DtReferencia is
            ' dropped. A value at 23:59 and one at 00:00 of the same day produce the same query.
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Takes the same arguments as the issued-note version and differs only in the SQL text it
    ''' reads. A caller can therefore switch between the two without changing the arguments.
    ''' </summary>
    Private Function _registroSintegra50NFRecebida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra50NFRecebida

        Dim comandoSql As String = SintegraDALSQL._registroSintegra50NFRecebidaSQL
        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    Private Function _registroSintegra53NFRecebida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date, ByVal IcSomenteCombustivel As Boolean, ByVal IcConsiderarDataEntregaNoFiltro As Boolean) As Common.DbDataReader Implements ISintegraDAL._registroSintegra53NFRecebida

        ' Because the text changes with the flags, the same user and date can return different
        ' rows depending on IcSomenteCombustivel and IcConsiderarDataEntregaNoFiltro.
        Dim comandoSql As String = SintegraDALSQL._registroSintegra53NFRecebidaSQL(IcSomenteCombustivel, IcConsiderarDataEntregaNoFiltro)

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Has the same shape as the received-note method of the same number, but takes no flags, so
    ''' its SQL text is the same on every call.
    ''' </summary>
    Private Function _registroSintegra53NFEmitida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra53NFEmitida

        Dim comandoSql As String = SintegraDALSQL._registroSintegra53NfEmitidaSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Filters by one user and one reference date, like the other single-date methods. It reads the
    ''' fixed text for received notes.
    ''' </summary>
    Private Function _registroSintegra54NFRecebida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra54NFRecebida

        Dim comandoSql As String = SintegraDALSQL._registroSintegra54NfRecebidaSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Is the issued-note counterpart of the method above, with identical parameters and a
    ''' different fixed query.
    ''' </summary>
    Private Function _registroSintegra54NFEmitida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra54NFEmitida

        Dim comandoSql As String = SintegraDALSQL._registroSintegra54NfEmitidaSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Takes a range of dates instead of a single reference date. Whether DtInicio and DtFinal are
    ''' inclusive, and what happens when DtInicio is after DtFinal, is decided by the SQL text, not
    ''' here.
    ''' </summary>
    Private Function _registroSintegra60CF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra60CF

        Dim comandoSql As String = SintegraDALSQL._registroSintegra60CFSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            ' Both range bounds are sent as Date, so a DtFinal carrying a time of day still covers
            ' the whole of that day only if the query compares by day.
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With
        With CmdSql
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Filters by user, movement day, printer number and reduction counter. The three methods that
    ''' follow take exactly these four arguments and differ only in the SQL text they read.
    ''' </summary>
    Private Function _registroSintegra60CFM(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As String, ByVal QtContReducoes As Integer) As Common.DbDataReader Implements ISintegraDAL._registroSintegra60CFM

        Dim comandoSql As String = SintegraDALSQL._registroSintegra60CFMSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With
        With CmdSql
            ' The Char parameter is given no size, so its length is taken from the string passed
            ' in. If NoImpressora is Nothing, the parameter goes without a value rather than as
            ' SQL NULL, SQL Server reports it as not supplied, and the error arrives as
            ' ExecuteSqlException.
            .Parameters.Add("@NoImpressora", SqlDbType.Char)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With
        With CmdSql
            ' QtContReducoes is sent as an Int, so the counter is compared as a number and not as
            ' the text of the printer field.
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Has the same four parameters as the method above, bound in the same order, with a different
    ''' fixed query.
    ''' </summary>
    Private Function _registroSintegra60CFA(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As String, ByVal QtContReducoes As Integer) As Common.DbDataReader Implements ISintegraDAL._registroSintegra60CFA

        Dim comandoSql As String = SintegraDALSQL._registroSintegra60CFASQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With CmdSql
            ' Like the other printer parameters, this one relies on the value's own length, so
            ' padding or trimming NoImpressora changes what the query compares.
            .Parameters.Add("@NoImpressora", SqlDbType.Char)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With CmdSql
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Repeats the four-parameter pattern with its own query text. Only the text from
    ''' SintegraDALSQL tells these methods apart.
    ''' </summary>
    Private Function _registroSintegra60CFD(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As String, ByVal QtContReducoes As Integer) As Common.DbDataReader Implements ISintegraDAL._registroSintegra60CFD

        Dim comandoSql As String = SintegraDALSQL._registroSintegra60CFDSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With CmdSql
            .Parameters.Add("@NoImpressora", SqlDbType.Char)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With CmdSql
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' This is the last of the four printer-based methods. It uses the same binding, so a change to
    ''' the parameter set must be made in all four.
    ''' </summary>
    Private Function _registroSintegra60CFI(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As String, ByVal QtContReducoes As Integer) As Common.DbDataReader Implements ISintegraDAL._registroSintegra60CFI

        Dim comandoSql As String = SintegraDALSQL._registroSintegra60CFISQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With CmdSql
            .Parameters.Add("@NoImpressora", SqlDbType.Char)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With CmdSql
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Takes a date range like the CF method, with user, DtInicio and DtFinal, and reads its own
    ''' fixed text.
    ''' </summary>
    Private Function _registroSintegra60CFR(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra60CFR

        Dim comandoSql As String = SintegraDALSQL._registroSintegra60CFRSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With
        With CmdSql
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Takes a single reference date, so it follows the single-date pattern rather than the range
    ''' pattern used by its R counterpart.
    ''' </summary>
    Private Function _registroSintegra61N(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra61N

        Dim comandoSql As String = SintegraDALSQL._registroSintegra61NSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Takes a date range for the same user. The meaning of the bounds is set by the query text.
    ''' </summary>
    Private Function _registroSintegra61R(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra61R

        Dim comandoSql As String = SintegraDALSQL._registroSintegra61RSQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With
        With CmdSql
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try


    End Function
    ''' <summary>
    ''' Filters by user and a DtInicio to DtFinal range. Its parameter set is identical to the range
    ''' methods above.
    ''' </summary>
    Private Function _registroSintegra70(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra70

        Dim comandoSql As String = SintegraDALSQL._registroSintegra70SQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With CmdSql
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Has the same range parameters as the method above, with a different fixed query.
    ''' </summary>
    Private Function _registroSintegra71(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra71

        Dim comandoSql As String = SintegraDALSQL._registroSintegra71SQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With CmdSql
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With CmdSql
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Takes only the inventory date besides the user, so the rows are tied to one day rather than
    ''' to a period.
    ''' </summary>
    Private Function _registroSintegra74(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInventarioEstoque As Date) As Common.DbDataReader Implements ISintegraDAL._registroSintegra74

        Dim comandoSql As String = SintegraDALSQL._registroSintegra74SQL

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtInventarioEstoque", SqlDbType.Date)
            .Parameters("@DtInventarioEstoque").Value = DtInventarioEstoque
        End With

        Try
            CmdSql.CommandTimeout = 1800
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Combines a date range with an optional inventory date and a flag, and is the only method
    ''' whose parameter list varies between calls.
    ''' </summary>
    Private Function _registroSintegra75(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtInventarioEstoque As Date?, ByVal IcSomenteCombustivel As Boolean) As Common.DbDataReader Implements ISintegraDAL._registroSintegra75

        ' The SQL text depends on whether DtInventarioEstoque has a value and on
        ' IcSomenteCombustivel. The parameters added below must therefore stay in step with each
        ' text variant.
        Dim comandoSql As String = SintegraDALSQL._registroSintegra75SQL(DtInventarioEstoque, IcSomenteCombustivel)

        Dim CmdSql As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With CmdSql
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With CmdSql
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With
        With CmdSql
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        ' @DtInventarioEstoque is added only when a date is present. The text built for Nothing
        ' must not reference it, or SQL Server reports a missing parameter. When present, the
        ' nullable is boxed as the plain Date it holds.
        If DtInventarioEstoque.HasValue Then
            With CmdSql
                .Parameters.Add("@DtInventarioEstoque", SqlDbType.Date)
                .Parameters("@DtInventarioEstoque").Value = DtInventarioEstoque
            End With
        End If

        Try
            CmdSql.CommandTimeout = 1800
            ' The reader is returned with whichever text variant was built. Callers reading
            ' columns by position should expect the layout to follow that variant.
            Return CmdSql.ExecuteReader

        Catch SQLException As SqlClient.SqlException

            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CmdSql, SQLException), SQLException)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

#End Region 'Métodos Sintegra Dal

End Class 'SintegraDALSqlServer
