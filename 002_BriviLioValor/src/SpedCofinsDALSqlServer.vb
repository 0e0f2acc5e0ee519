' Runs the SQL Server queries behind the PIS/COFINS SPED export and its tax calculation, one
' private method per record or step, reached only through the ISpedCofinsDAL interface they
' implement. Each method takes its SQL text from SpedCofinsDALSQL, sometimes shaped by flags,
' modes or dates, and builds a SqlCommand on BDados.Conexao. It binds its keys by name, with
' CdPessoaUsuaria in all but the lookup by CdCgcCpfMatriz, and returns the reader from
' ExecuteReader with an 1800-second timeout. A SqlException raised while the command starts is
' rethrown as ExecuteSqlException, with the command and its parameters merged into the message. No
' state is kept between calls; the connection inside BDados is the only thing the methods share.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Enumerador
''' <summary>
''' Every method in this class returns an open SqlDataReader on BDados.Conexao, and the caller owns
''' it and must close it. Unless MARS is enabled on the connection, the connection runs no other
''' command while a reader is open. So readers from two of these methods cannot be held at the same
''' time on one connection.
''' </summary>
Public Class SpedCofinsDALSqlServer
    Implements ISpedCofinsDAL
    ''' <summary>
    ''' Fetches the rows for the PIS/COFINS base calculation over the date range.
    ''' NaoCumulativoLucroReal is an Integer here and only chooses the SQL text; it is not sent as a
    ''' parameter.
    ''' </summary>
    Private Function _prepararBaseCalculoPisECofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date, NaoCumulativoLucroReal As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._prepararBaseCalculoPisECofins
        ' The text is chosen by NaoCumulativoLucroReal before the command exists. Whatever text
        ' comes back has to name only @CdPessoaUsuaria, @DtInicial and @DtFinal. A variant that
        ' uses another placeholder fails at execution. A parameter bound here but never named by
        ' the text is simply unused by SQL Server.
        Dim SQL As String = SpedCofinsDALSQL._prepararBaseCalculoPisECofins(NaoCumulativoLucroReal)
        ' No CommandBehavior is passed to ExecuteReader below, so closing the returned reader
        ' leaves the connection open, and BDados keeps ownership of it. BDados is ByRef but only
        ' its Conexao is read; it is never reassigned here.
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            ' SqlClient binds parameters by name, so the order of these Add calls does not matter.
            ' Each name must match a placeholder in the SQL text exactly. A placeholder with no
            ' matching parameter fails at execution with a SqlException.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            ' CdPessoaUsuaria is an Integer, so it can never reach the query as NULL; a default of
            ' 0 is sent as the value 0.
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' SqlDbType.Date keeps only the calendar day, so any time of day on DtFinal or
            ' DtInicial is dropped before the query sees it.
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        ' Only the timeout and ExecuteReader sit inside the Try. Building the command and its
        ' parameters happens above it. So a failure there reaches the caller unwrapped, such as
        ' the NullReferenceException from a BDados of Nothing on the line that reads
        ' BDados.Conexao.
        Try
            ' 1800 seconds is 30 minutes. It must be set before ExecuteReader to apply to this
            ' run. When it expires, SqlClient raises a SqlException, which is wrapped below like
            ' any other server error.
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            ' Throws InvalidOperationException, not SqlException, if the connection is closed. It
            ' does the same if a local transaction is pending on the connection, because cmd has
            ' no Transaction assigned. Either case goes to the general handler and leaves as it
            ' came, not as an ExecuteSqlException.
            reader = cmd.ExecuteReader
            ' Returning from inside the Try ends this method's error handling. The server can
            ' still raise an error later, while the caller calls Read or NextResult. That error
            ' comes straight from the reader as a SqlException and is never turned into an
            ' ExecuteSqlException.
            Return reader
        Catch ex As SqlClient.SqlException
            ' Only SQL Server errors are wrapped. The original exception stays as the inner
            ' exception, and the message is built from cmd and ex. This clause must stay ahead of
            ' the general Exception clause, or the general clause would take every SqlException
            ' and nothing would be wrapped.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Rethrowing ex passes the same exception object on. Unlike the clause above, no
            ' command text or parameter values are attached to it.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Binds the same three values as _prepararBaseCalculoPisECofins: the user code and both ends
    ''' of the range. Its builder takes no argument, though, so one fixed SQL text serves every
    ''' call. If that text only changes rows, the returned reader has no rows, and its
    ''' RecordsAffected gives the change count once it has been read through or closed. The caller
    ''' still has to close it before the connection can run anything else.
    ''' </summary>
    Private Function _atualizarCstENaturezaPisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._atualizarCstENaturezaPisCofins
        Dim SQL As String = SpedCofinsDALSQL._atualizarCstENaturezaPisCofins()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            ' The names here, including the @DtInicial spelling, are the same set as in
            ' _prepararBaseCalculoPisECofins, so both texts are written against one placeholder
            ' set.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Takes year and month directly rather than from dates. NoMes is sent as given, with no check
    ''' here that it lies in 1 to 12.
    ''' </summary>
    Private Function _ObterCreditoPeriodoAnteriorApuracaoPis(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoAno As Integer, NoMes As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ObterCreditoPeriodoAnteriorApuracaoPis
        ' The builder takes no argument, so the same PIS text runs on every call, and only the
        ' year and month below select the period. Unlike _ConsultaCreditoPIS, nothing here steps
        ' back a month, so the month the caller passes is the one sent.
        Dim SQL As String = SpedCofinsDALSQL._ObterCreditoPeriodoAnteriorApuracaoPis
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            ' If the query finds nothing for the month, ExecuteReader still returns an open
            ' reader, with HasRows False. The caller's first Read returns False; no exception is
            ' raised for an empty result.
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same three parameters as the PIS variant; only the SQL text differs. NoMes is not
    ''' range-checked here.
    ''' </summary>
    Private Function _ObterCreditoPeriodoAnteriorApuracaoCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoAno As Integer, NoMes As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ObterCreditoPeriodoAnteriorApuracaoCofins
        ' Mirror of the PIS version: fixed text and no month arithmetic. A caller that wants the
        ' month before month 1 of year Y has to pass year Y-1 and month 12 itself. Passing month 0
        ' sends 0 unchanged.
        Dim SQL As String = SpedCofinsDALSQL._ObterCreditoPeriodoAnteriorApuracaoCofins
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the PIS calculation for the range. IcExportarNotaConsumo only chooses the SQL text and
    ''' is not sent as a parameter.
    ''' </summary>
    Private Function _ObterApuracaoPIS(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date, IcExportarNotaConsumo As Boolean) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ObterApuracaoPIS
        ' IcExportarNotaConsumo is handed to the builder. Whichever text it returns runs with the
        ' same five parameters added below, so each variant may name only placeholders from that
        ' set.
        Dim SQL As String = SpedCofinsDALSQL._ObterApuracaoPis(IcExportarNotaConsumo)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' @NoAno and @NoMes are derived here, while @DtInicial and @DtFinal are sent as given.
            ' The query therefore receives the period in two forms, and for a range inside one
            ' month the two agree.
            .Parameters.Add("@NoAno", SqlDbType.Int)
            ' Year and month come from DtFinal, not DtInicial, so a range that crosses a month
            ' boundary is keyed to its last month. For example, a range ending in March sends
            ' NoMes 3 whatever month it starts in.
            .Parameters("@NoAno").Value = DtFinal.Year
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = DtFinal.Month
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' COFINS counterpart of _ObterApuracaoPIS, with the same parameters and the same DtFinal-based
    ''' year and month. Only the SQL text differs.
    ''' </summary>
    Private Function _ObterApuracaoCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date, IcExportarNotaConsumo As Boolean) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ObterApuracaoCofins
        ' The flag goes to the COFINS builder just as in the PIS method. Any text it returns must
        ' still fit the five names bound below, since the binding does not depend on the flag.
        Dim SQL As String = SpedCofinsDALSQL._ObterApuracaoCofins(IcExportarNotaConsumo)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            ' As in the PIS version, NoAno and NoMes follow DtFinal, so a multi-month range is
            ' keyed to its last month.
            .Parameters("@NoAno").Value = DtFinal.Year
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = DtFinal.Month
            ' The date pair is sent alongside the derived year and month. For a range from day 1
            ' to day 30 of month 6, @NoMes is 6 and both dates fall in month 6. For a range from
            ' month 5 to month 6, @NoMes is 6 but @DtInicial lies in month 5.
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the month of DtInicial, the month before it, and the full date range. The query can
    ''' therefore compare the current period with the preceding one.
    ''' </summary>
    Private Function _ConsultaCreditoPIS(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ConsultaCreditoPIS
        ' The builder takes no argument, so the text is fixed; the six parameters below carry
        ' everything that varies from call to call.
        Dim SQL As String = SpedCofinsDALSQL._ConsultaCreditoPIS
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' AddMonths rolls the year back as needed: a January DtInicial gives NoMesAnterior 12 and
        ' NoAnoAnterior one less than NoAno. If DtInicial is the minimum Date value, AddMonths
        ' throws ArgumentOutOfRangeException. That happens here, before the Try, so it is never
        ' wrapped.
        Dim NoAnoAnterior = DtInicial.AddMonths(-1).Year
        Dim NoMesAnterior = DtInicial.AddMonths(-1).Month
        ' NoAno and NoMes follow DtInicial here, while _ObterApuracaoPIS takes them from DtFinal.
        ' For a range inside a single month both give the same pair; for a range spanning months
        ' they differ.
        Dim NoAno = DtInicial.Year
        Dim NoMes = DtInicial.Month

        ' Six values are bound: the user code, two year/month pairs and the range. For example, a
        ' DtInicial on day 15 of month 3 in year Y gives NoAno Y, NoMes 3, NoAnoAnterior Y and
        ' NoMesAnterior 2. Only a start in month 1 makes the previous year differ from NoAno.
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAnoAnterior", SqlDbType.Int)
            .Parameters("@NoAnoAnterior").Value = NoAnoAnterior
            .Parameters.Add("@NoMesAnterior", SqlDbType.Int)
            .Parameters("@NoMesAnterior").Value = NoMesAnterior
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' COFINS counterpart of _ConsultaCreditoPIS, with the same parameter set and the same
    ''' previous-month arithmetic.
    ''' </summary>
    Private Function _ConsultaCreditoCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ConsultaCreditoCofins
        ' Fixed COFINS text that expects the same six placeholders as _ConsultaCreditoPIS. A
        ' placeholder added to one of the two texts has to be bound in that text's own method,
        ' since the two methods build their parameter lists separately.
        Dim SQL As String = SpedCofinsDALSQL._ConsultaCreditoCofins
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' The same rollover applies as in the PIS version: a January DtInicial gives NoMesAnterior
        ' 12 and the previous year. The minimum Date value throws here, outside the Try.
        Dim NoAnoAnterior = DtInicial.AddMonths(-1).Year
        Dim NoMesAnterior = DtInicial.AddMonths(-1).Month
        ' The current pair follows DtInicial here, not DtFinal as in _ObterApuracaoCofins. A range
        ' running from month 5 to month 7 sends NoMes 5 from this method but NoMes 7 from that
        ' one.
        Dim NoAno = DtInicial.Year
        Dim NoMes = DtInicial.Month
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAnoAnterior", SqlDbType.Int)
            .Parameters("@NoAnoAnterior").Value = NoAnoAnterior
            .Parameters.Add("@NoMesAnterior", SqlDbType.Int)
            .Parameters("@NoMesAnterior").Value = NoMesAnterior
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Records the credit used in this period and the amount carried forward. Two separate
    ''' year/month pairs are sent, the Apuracao pair and the Credito pair. Nothing here derives one
    ''' pair from the other, and nothing checks that either month lies in 1 to 12.
    ''' </summary>
    Private Function _atualizarCreditoPis(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, VlCreditoUtilizadoNessePeriodo As Decimal, VlCreditoPeriodoFuturo As Decimal, NoAnoApuracao As Integer, NoMesApuracao As Integer, NoAnoCredito As Integer, NoMesCredito As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._atualizarCreditoPis
        ' The text is fixed, and both amounts are sent exactly as the caller computed them. No
        ' rounding happens here, so any extra fractional digits stay until SQL Server converts the
        ' value to the target type.
        Dim SQL As String = SpedCofinsDALSQL._AtualizarCreditoPIS
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' No Precision or Scale is set on the Decimal parameters, so SqlClient takes them from
            ' each value as it is sent.
            .Parameters.Add("@VlCreditoUtilizadoNessePeriodo", SqlDbType.Decimal)
            .Parameters("@VlCreditoUtilizadoNessePeriodo").Value = VlCreditoUtilizadoNessePeriodo
            .Parameters.Add("@VlCreditoPeriodoFuturo", SqlDbType.Decimal)
            .Parameters("@VlCreditoPeriodoFuturo").Value = VlCreditoPeriodoFuturo
            ' The Apuracao pair and the Credito pair are plain Integers bound under different
            ' names. Swapping the two pairs at the call site therefore raises no error; the values
            ' simply land on the other placeholders.
            .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
            .Parameters("@NoAnoApuracao").Value = NoAnoApuracao
            .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
            .Parameters("@NoMesApuracao").Value = NoMesApuracao
            .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
            .Parameters("@NoAnoCredito").Value = NoAnoCredito
            .Parameters.Add("@NoMesCredito", SqlDbType.Int)
            .Parameters("@NoMesCredito").Value = NoMesCredito
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            ' ExecuteReader is used even though values are written, so the caller always gets a
            ' reader back. The write's outcome, and any server error from a later statement in the
            ' text, surfaces only as the reader is read through or closed, outside the handler
            ' below.
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' COFINS counterpart of _atualizarCreditoPis. It takes the same two year/month pairs, which
    ''' are not checked or derived from each other here.
    ''' </summary>
    Private Function _atualizarCreditoCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, VlCreditoUtilizadoNessePeriodo As Decimal, VlCreditoPeriodoFuturo As Decimal, NoAnoApuracao As Integer, NoMesApuracao As Integer, NoAnoCredito As Integer, NoMesCredito As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._atualizarCreditoCofins
        ' Uses the same eight parameter names as _atualizarCreditoPis, so the COFINS text has to
        ' name the same placeholders; only the builder property differs.
        Dim SQL As String = SpedCofinsDALSQL._AtualizarCreditoCofins
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' A zero or negative amount is sent unchanged. Nothing here checks the sign, or that
            ' the used and carried-forward amounts relate to any total.
            .Parameters.Add("@VlCreditoUtilizadoNessePeriodo", SqlDbType.Decimal)
            .Parameters("@VlCreditoUtilizadoNessePeriodo").Value = VlCreditoUtilizadoNessePeriodo
            .Parameters.Add("@VlCreditoPeriodoFuturo", SqlDbType.Decimal)
            .Parameters("@VlCreditoPeriodoFuturo").Value = VlCreditoPeriodoFuturo
            .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
            .Parameters("@NoAnoApuracao").Value = NoAnoApuracao
            .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
            .Parameters("@NoMesApuracao").Value = NoMesApuracao
            .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
            .Parameters("@NoAnoCredito").Value = NoAnoCredito
            .Parameters.Add("@NoMesCredito", SqlDbType.Int)
            .Parameters("@NoMesCredito").Value = NoMesCredito
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Year and month come from DtInicial only, and no end date is taken. So a call covers just the
    ''' month in which the range starts, whatever the caller's DtFinal is.
    ''' </summary>
    Private Function _atualizarApuracaoPis(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._atualizarApuracaoPis
        Dim SQL As String = SpedCofinsDALSQL._AtualizarApuracaoPIS
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' The text is fixed; only the user code, year and month vary. For a range from day 20 of
        ' month 2 to day 10 of month 3, this sends NoMes 2, while _ObterApuracaoPIS sends NoMes 3
        ' for the same range.
        Dim NoAno = DtInicial.Year
        Dim NoMes = DtInicial.Month
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' COFINS counterpart of _atualizarApuracaoPis. Year and month come from DtInicial only, and
    ''' there is no end date.
    ''' </summary>
    Private Function _atualizarApuracaoCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._atualizarApuracaoCofins
        ' COFINS twin with the same three placeholders. The caller picks the month only through
        ' DtInicial, so any day in the month to be recorded selects it, and the time of day plays
        ' no part.
        Dim SQL As String = SpedCofinsDALSQL._AtualizarApuracaoCofins
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        Dim NoAno = DtInicial.Year
        Dim NoMes = DtInicial.Month
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The only method here that does not bind CdPessoaUsuaria: the lookup is driven by
    ''' CdCgcCpfMatriz alone, and the builder property takes no argument. The string is sent as
    ''' given, with no trimming or formatting in this method. The caller has to pass it in the form
    ''' the query compares against.
    ''' </summary>
    Private Function _ObterPessoaUsuariaMesmaEmpresa(ByRef BDados As BancoDeDados, CdCgcCpfMatriz As String) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ObterPessoaUsuariaMesmaEmpresa
        Dim SQL As String = SpedCofinsDALSQL._ObterPessoaUsuariaMesmaEmpresaSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            ' No Size is given, so the Char length is taken from the string sent. A Nothing value
            ' sends no value at all. SQL Server then reports a missing parameter, which arrives as
            ' an ExecuteSqlException.
            .Parameters.Add("@CdCgcCpfMatriz", SqlDbType.Char)
            .Parameters("@CdCgcCpfMatriz").Value = CdCgcCpfMatriz
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            ' A CdCgcCpfMatriz that matches nothing yields an open reader with no rows, not
            ' Nothing. When this line completes, the value returned is a reader the caller has to
            ' close.
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sends the user and the date range only.
    ''' </summary>
    Private Function _registroSped0111(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0111
        ' Unlike most record methods, which bind the range start as @DtInicio, this one binds it
        ' as @DtInicial. The text from _registroSped0111SQL must use that spelling, because the
        ' two names are not interchangeable.
        Dim SQL As String = SpedCofinsDALSQL._registroSped0111SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Scoped by CdPessoaUsuaria alone, with no date range.
    ''' </summary>
    Private Function _registroSped0140(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0140
        ' No dates are bound, so the period being exported cannot reach this query; calls for
        ' different periods send identical parameters.
        Dim SQL As String = SpedCofinsDALSQL._registroSped0140SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' DtInicio and DtFinal are used twice: to build the SQL text and as parameters. NoTipoSped and
    ''' NoModoControleVendaCartao only shape the text and are not sent.
    ''' </summary>
    Private Function _registroSped0150(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, ByRef NoTipoSped As Integer, NoModoControleVendaCartao As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0150
        ' The builder gets DtInicio and DtFinal as well as the two mode values, so the SQL text
        ' can differ from range to range. The same two dates are then bound as @DtInicio and
        ' @DtFinal. Using one pair for both keeps the text and the filter on the same range.
        Dim SQL As String = SpedCofinsDALSQL._registroSped0150SQL(NoTipoSped, NoModoControleVendaCartao, DtInicio, DtFinal)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            ' NoTipoSped is declared ByRef, but nothing in this method assigns it; only its value
            ' reaches the builder above.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSped0190(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, NoTipoSped As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0190
        Dim SQL As String = SpedCofinsDALSQL._registroSped0190SQL(NoTipoSped, Nothing)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@NoTipoSped", SqlDbType.Int)
            .Parameters("@NoTipoSped").Value = NoTipoSped
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' NotipoSped only chooses the SQL text here; unlike _registroSped0190, it is not sent as a
    ''' parameter.
    ''' </summary>
    Private Function _registroSped0200SpedPisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NotipoSped As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0200SpedPisCofins
        ' The builder gets Nothing as its second argument, as in _registroSped0190, and the dates
        ' are bound but do not shape the text. A text variant that named @NoTipoSped would fail
        ' here, since this method does not bind it.
        Dim SQL As String = SpedCofinsDALSQL._registroSped0200SpedPisCofinsSQL(NotipoSped, Nothing)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Takes one CdProduto per call together with the date range, so each product leaves its own
    ''' reader to close.
    ''' </summary>
    Private Function _registroSped0205(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0205
        Dim SQL As String = SpedCofinsDALSQL._registroSped0205SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            ' CdProduto is an Integer, so a product code of 0 reaches the query as 0, never as
            ' NULL.
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' NoTipoSped, NoOpcaoTributacaoReceitaFederal and the three Boolean flags only shape the SQL
    ''' text. Only the user and the date range are sent as parameters. NaoCumulativoLucroReal is a
    ''' Boolean here but an Integer in _prepararBaseCalculoPisECofins.
    ''' </summary>
    Private Function _registroSped0450(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, ByRef NoTipoSped As Integer, NoOpcaoTributacaoReceitaFederal As NoOpcaoTributacaoReceitaFederal, NaoCumulativoLucroReal As Boolean, IcExportaNotaConsumoPisCofins As Boolean, IcExportarNotaDeEntradaSemCredito As Boolean) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0450
        ' NoTipoSped is ByRef, but this method never assigns it. Each distinct combination of the
        ' five builder arguments can yield a different text, yet every one of them runs with just
        ' the three parameters below.
        Dim SQL As String = SpedCofinsDALSQL._registroSped0450SQL(NoTipoSped, NoOpcaoTributacaoReceitaFederal, NaoCumulativoLucroReal, IcExportaNotaConsumoPisCofins, IcExportarNotaDeEntradaSemCredito)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Scoped by CdPessoaUsuaria alone, with no date range.
    ''' </summary>
    Private Function _registroSped0500(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped0500
        ' The text is fixed and names only @CdPessoaUsuaria. A date placeholder added to it would
        ' fail at execution, since no dates are bound here.
        Dim SQL As String = SpedCofinsDALSQL._registro0500SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedA100(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedA100
        Dim SQL As String = SpedCofinsDALSQL._registroSpedA100SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedC100(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, NoTipoSped As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC100
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC100SQL(NoTipoSped)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@NoTipoSped", SqlDbType.Int)
            .Parameters("@NoTipoSped").Value = NoTipoSped
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' One note per call, named by CdSequencialNota under a given NoOperacao, with no date range.
    ''' NoOperacao is passed to the builder and also bound, so it both selects the text and is
    ''' available as a value inside it.
    ''' </summary>
    Private Function _registroSpedA170(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoOperacao As Integer, CdSequencialNota As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedA170
        Dim SQL As String = SpedCofinsDALSQL._registroSpedA170SQL(NoOperacao)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
            .Parameters.Add("@NoOperacao", SqlDbType.Int)
            .Parameters("@NoOperacao").Value = NoOperacao
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Two values, NoOperacao and NoTipoSped, go to the builder and are also bound, together with
    ''' the user code and CdSequencialNota. One call covers one note. A caller working through
    ''' several notes gets one reader per note, each to be closed before the next call on the same
    ''' connection.
    ''' </summary>
    Private Function _registroSpedC170(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoOperacao As Integer, CdSequencialNota As Integer, NoTipoSped As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC170
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC170SQL(NoOperacao, NoTipoSped)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoTipoSped", SqlDbType.Int)
            .Parameters("@NoTipoSped").Value = NoTipoSped
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
            .Parameters.Add("@NoOperacao", SqlDbType.Int)
            .Parameters("@NoOperacao").Value = NoOperacao
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The text is fixed, and besides the user code the only note key the query receives is
    ''' CdSequencialNota. Unlike C170, no NoOperacao is passed.
    ''' </summary>
    Private Function _registroSpedC175(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSequencialNota As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC175
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC175SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the user and the range with no product key, whereas C181 and C185 below each
    ''' take one CdProduto.
    ''' </summary>
    Private Function _registroSpedC180(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC180
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC180SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedC181(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC181
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC181SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedC185(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC185
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC185SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the user and the range, with no product key. C191 and C195 below take the
    ''' same range plus one CdProduto each.
    ''' </summary>
    Private Function _registroSpedC190PisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC190PisCofins
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC190PisCofinsSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' One CdProduto per call within the date range.
    ''' </summary>
    Private Function _registroSpedC191PisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC191PisCofins
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC191PisCofinsSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' One CdProduto per call within the date range, the same parameters as C191.
    ''' </summary>
    Private Function _registroSpedC195PisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC195PisCofins
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC195PisCofinsSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedC380(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC380
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC380SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedC381(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC381
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC381SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedC385(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC385
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC385SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the range with no printer filter; _registroSpedC405 below narrows the same
    ''' range to one NoImpressora.
    ''' </summary>
    Private Function _registroSpedC400(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC400
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC400SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Filtered by one NoImpressora plus the date range, so each printer is a separate call.
    ''' </summary>
    Private Function _registroSpedC405(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoImpressora As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC405
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC405SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' NoImpressora is an Integer sent unchanged. A value of 0 goes as 0, and nothing in
            ' this method reads it as a request for every printer.
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Keyed by one NoImpressora, one QtContReducoes value and a single day in DtMovimento, not a
    ''' range. The Date type drops any time on DtMovimento.
    ''' </summary>
    Private Function _registroSpedC481(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoImpressora As Integer, QtContReducoes As Integer, DtMovimento As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC481
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC481SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
            ' QtContReducoes and NoImpressora are plain Integers passed through unchanged. The
            ' method does not loop over reductions; one count gives one call.
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same key as C481: printer, reduction count and a single movement day.
    ''' </summary>
    Private Function _registroSpedC485(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoImpressora As Integer, QtContReducoes As Integer, DtMovimento As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC485
        ' Binds the same four names as C481, so the same printer, count and day can be passed to
        ' both. The C481 reader has to be closed before this runs on the same connection.
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC485SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' One query feeds both C491 and C495 over the same date range.
    ''' </summary>
    Private Function _registroSpedC491e495SpedPisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC491e495SpedPisCofins
        ' Fixed text over the user and the range. Although the name covers two records, the call
        ' yields one SqlCommand and one reader.
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC491e495SpedPisCofinsSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The builder is called with empty parentheses, so the text is the same on every call and only
    ''' the user code and range vary. C501 and C505 below take a NoEntrada key instead of a range.
    ''' </summary>
    Private Function _registroSpedC500(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC500
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC500SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Keyed by NoEntrada alone, with no date range.
    ''' </summary>
    Private Function _registroSpedC501(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC501
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC501SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' With no range bound, the period being exported cannot reach this query; only the
            ' user code and NoEntrada do.
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same NoEntrada key as C501.
    ''' </summary>
    Private Function _registroSpedC505(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedC505
        Dim SQL As String = SpedCofinsDALSQL._registroSpedC505SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the user and the range. D101 and D105 below take no range; they take the
    ''' three-part key CdTipoCtrc, CdFornecedor and NoCtrc.
    ''' </summary>
    Private Function _registroSpedD100(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedD100
        Dim SQL As String = SpedCofinsDALSQL._registroSpedD100SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Rows are keyed by the three values CdTipoCtrc, CdFornecedor and NoCtrc together, with no
    ''' date range.
    ''' </summary>
    Private Function _registroSpedD101(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoCtrc As Integer, CdFornecedor As Integer, NoCtrc As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedD101
        Dim SQL As String = SpedCofinsDALSQL._registroSpedD101SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' All three key values are Integers bound under separate names. Swapping CdFornecedor
            ' and NoCtrc at the call site sends both without any error; only the filter in the
            ' query changes.
            .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
            .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
            .Parameters.Add("@CdFornecedor", SqlDbType.Int)
            .Parameters("@CdFornecedor").Value = CdFornecedor
            .Parameters.Add("@NoCtrc", SqlDbType.Int)
            .Parameters("@NoCtrc").Value = NoCtrc
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same three-part key as D101: CdTipoCtrc, CdFornecedor and NoCtrc.
    ''' </summary>
    Private Function _registroSpedD105(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoCtrc As Integer, CdFornecedor As Integer, NoCtrc As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedD105
        Dim SQL As String = SpedCofinsDALSQL._registroSpedD105SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
            .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
            .Parameters.Add("@CdFornecedor", SqlDbType.Int)
            .Parameters("@CdFornecedor").Value = CdFornecedor
            .Parameters.Add("@NoCtrc", SqlDbType.Int)
            .Parameters("@NoCtrc").Value = NoCtrc
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the user and the range. D501 and D505 below narrow by NoEntrada instead, as
    ''' C501 and C505 do for C500.
    ''' </summary>
    Private Function _registroSpedD500(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedD500
        Dim SQL As String = SpedCofinsDALSQL._registroSpedD500SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Keyed by NoEntrada alone, as in C501.
    ''' </summary>
    Private Function _registroSpedD501(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedD501
        Dim SQL As String = SpedCofinsDALSQL._registroSpedD501SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same NoEntrada key as D501.
    ''' </summary>
    Private Function _registroSpedD505(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedD505
        Dim SQL As String = SpedCofinsDALSQL._registroSpedD505SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedF550(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedF550
        Dim SQL As String = SpedCofinsDALSQL._registroSpedF550SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sends the date range plus a year and month taken from DtFinal. A range that spans months is
    ''' keyed to its last month for the month-based part.
    ''' </summary>
    Private Function _registroSpedM100(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM100
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM100SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' Read from DtFinal before binding. A range from day 25 of month 11 to day 5 of month 12
        ' in year Y sends NoAno Y and NoMes 12. A range ending on day 1 of month 1 in year Y+1
        ' sends NoAno Y+1 and NoMes 1.
        Dim NoAno = DtFinal.Year
        Dim NoMes = DtFinal.Month
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' M100 binds the range start as @DtInicial, while M210 and most record methods use
            ' @DtInicio. The text from _registroSpedM100SQL must use the spelling bound here.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedM105(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM105
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM105SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Takes NoAno and NoMes from the caller instead of deriving them from a date, so the month
    ''' used is whatever the caller passes, unchecked.
    ''' </summary>
    Private Function _registroSpedM200(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoAno As Integer, NoMes As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM200
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM200SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' Because the pair is passed in rather than derived, this method sends exactly what
            ' the caller gives. To line up with M100, which takes its pair from DtFinal, the
            ' caller would pass DtFinal's year and month.
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' DtInicio and DtFinal both shape the SQL text and are sent as parameters. A text built for
    ''' one range must be run with the same dates.
    ''' </summary>
    Private Function _registroSpedM210(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM210
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM210SQL(DtInicio, DtFinal)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        ' Because the SQL text depends on the dates, each distinct range produces a different SQL
        ' string. Calls with the same range send identical text.
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the user and the range. M410 adds one NoCstSaida to the same range, so a
    ''' caller makes one M410 call for each value it needs.
    ''' </summary>
    Private Function _registroSpedM400(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM400
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM400SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' NoCstSaida is bound as Int next to the range. A code written with a leading zero, such as
    ''' 04, arrives as the integer 4; the zero is lost before the query sees it.
    ''' </summary>
    Private Function _registroSpedM410(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, NoCstSaida As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM410
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM410SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@NoCstSaida", SqlDbType.Int)
            .Parameters("@NoCstSaida").Value = NoCstSaida
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Like M100, the year and month come from DtFinal, and both the range and the year/month pair
    ''' are sent.
    ''' </summary>
    Private Function _registroSpedM500(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM500
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM500SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' For a range within month 8 of year Y, this gives NoAno Y and NoMes 8. That is the same
        ' pair _ObterApuracaoCofins sends for that range, since both read it from DtFinal.
        Dim NoAno = DtFinal.Year
        Dim NoMes = DtFinal.Month
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' As in M210, the dates both build the SQL text and are sent as parameters, so the two must
    ''' come from the same call.
    ''' </summary>
    Private Function _registroSpedM505(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM505
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM505SQL(DtInicio, DtFinal)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Takes year and month directly like M200; no date range is sent and NoMes is not
    ''' range-checked.
    ''' </summary>
    Private Function _registroSpedM600(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoAno As Integer, NoMes As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM600
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM600SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' M600 and M200 bind the same three names, so the same year and month values can be
            ' passed to both.
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSpedM610(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM610
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM610SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed text over the range. M810 below adds NoCstSaida in the same way M410 does for M400.
    ''' </summary>
    Private Function _registroSpedM800(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM800
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM800SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same four parameters as M410: the user code, the range and an Int NoCstSaida. A leading zero
    ''' in a code is lost here too.
    ''' </summary>
    Private Function _registroSpedM810(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, NoCstSaida As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedM810
        Dim SQL As String = SpedCofinsDALSQL._registroSpedM810SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
            .Parameters.Add("@NoCstSaida", SqlDbType.Int)
            .Parameters("@NoCstSaida").Value = NoCstSaida
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Keyed by year and month only; no date range is sent.
    ''' </summary>
    Private Function _registroSpedPisCofins1100(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoAno As Integer, NoMes As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedPisCofins1100
        ' The builder is called with empty parentheses, so the text is fixed. The year and month
        ' are the caller's own values: passing NoAno Y and NoMes 13 sends both unchanged, and only
        ' the query decides what they match.
        Dim SQL As String = SpedCofinsDALSQL._registroSpedPisCofins1100SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same parameters as _registroSpedPisCofins1100: user, year and month, with no date range.
    ''' </summary>
    Private Function _registroSpedPisCofins1500(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoAno As Integer, NoMes As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSpedPisCofins1500
        ' Same fixed-text pattern as 1100. The builder call has empty parentheses, and none of the
        ' arguments shapes the SQL.
        Dim SQL As String = SpedCofinsDALSQL._registroSpedPisCofins1500SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _registroSped1900(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ISpedCofinsDAL._registroSped1900
        Dim SQL As String = SpedCofinsDALSQL._registroSped1900SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Built and bound like _registroSpedA170: NoOperacao selects the text through _ICMSNormalSQL
    ''' and is also bound, with CdSequencialNota naming one note. Each note needs its own call and
    ''' leaves its own reader to close.
    ''' </summary>
    Private Function _ICMSNormal(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoOperacao As Integer, CdSequencialNota As Integer) As Data.Common.DbDataReader Implements ISpedCofinsDAL._ICMSNormal
        Dim SQL As String = SpedCofinsDALSQL._ICMSNormalSQL(NoOperacao)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
            .Parameters.Add("@NoOperacao", SqlDbType.Int)
            .Parameters("@NoOperacao").Value = NoOperacao
        End With
        Try
            cmd.CommandTimeout = 1800
            Dim reader As SqlDataReader
            reader = cmd.ExecuteReader
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
