' Reads SPED fiscal report data from SQL Server for one user entity and one period or key. Each
' function asks SpedFiscalDALSQL for the query text, which for some functions is picked by flags,
' codes or optional dates. It then builds a SqlCommand on the caller's BancoDeDados connection,
' binds typed parameters and runs it. Most functions return the open DbDataReader for the caller
' to consume and close, and two run ExecuteScalar instead. No state is kept between calls, so the
' caller sets the order; while a returned reader is open, a SqlConnection without multiple active
' result sets refuses further commands.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Implements ISpedFiscalDAL against SQL Server. Every method is Private and reached only through
''' the interface, and the regions group them by SPED block (0, C, D, E, H and 1). The methods share
''' one set of steps, so the notes on _registroSped0150 about connection state, parameter binding,
''' date truncation, timeout, reader ownership and error wrapping hold for the rest unless a
''' method's own comment says otherwise.
''' </summary>
Public Class SpedFiscalDALSqlServer
    Implements ISpedFiscalDAL

#Region "Registro 0 - Abertura, identificação e referências"

    ''' <summary>
    ''' Returns the register 0150 rows for CdPessoaUsuaria between DtInicio and DtFinal. NoTipoSped
    ''' and NoModoControleVendaCartao only select the query text inside _registroSped0150SQL and are
    ''' never sent to the server. A new value for either must therefore be handled in that builder,
    ''' not here. NoTipoSped is ByRef but this method never writes it, so the caller's variable is
    ''' unchanged after the call.
    ''' </summary>
    Private Function _registroSped0150(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoModoControleVendaCartao As Integer) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped0150
        Dim SQL As String = SpedFiscalDALSQL._registroSped0150SQL(NoTipoSped, NoModoControleVendaCartao)
        ' The command runs on BDados.Conexao exactly as the caller holds it. That connection must
        ' already be open, because ExecuteReader throws InvalidOperationException on a closed
        ' connection, and that exception leaves through the generic Catch below.
        Dim cmd As New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        With cmd
            ' Each With block adds one typed parameter and then sets its value by name. SqlClient
            ' matches parameters to placeholders by name, so the order of these blocks does not
            ' matter. The names must match the @-placeholders in the SQL text exactly; if the text
            ' uses a placeholder with no value, the server rejects the query and the SqlException
            ' branch wraps the error.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            ' SqlDbType.Date carries only the calendar day, so any time part of DtInicio or
            ' DtFinal is dropped before it reaches the server. For example, a DtFinal of 18:30 on
            ' the last day of the period arrives as that day with no time. Whether that day is
            ' included then depends only on the comparison written in the SQL text.
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            ' 1800 seconds is 30 minutes, replacing SqlCommand's 30-second default. If the limit
            ' passes, the query is abandoned and the timeout error arrives as a SqlException,
            ' which is wrapped below like any other SQL error.
            cmd.CommandTimeout = 1800
            ' The reader is handed back still open, and from here on the caller owns it. The
            ' caller must read it to the end or close it; until then the same connection cannot
            ' run another command unless it allows multiple active result sets.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            ' A SqlException is turned into an ExecuteSqlException. Its message comes from
            ' MergeSqlEParametro, which receives the command (holding the SQL text and the bound
            ' parameters) together with the error. The original exception is kept as the inner
            ' exception, so its error number and server details stay reachable.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            ' Any exception that is not a SqlException, such as the InvalidOperationException from
            ' a closed connection, is passed to the caller without wrapping.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the register 0190 rows for the period. NoTipoSped and both optional dates go to
    ''' _registroSped0190SQL to choose the text. The two nullable dates are also bound as
    ''' parameters, but only when they hold a value.
    ''' </summary>
    Private Function _registroSped0190(ByRef BDados As BancoDeDados,
                               ByVal CdPessoaUsuaria As Integer,
                               ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtEstoque As Date?, ByVal DtInventarioApuracaoST As Date?, ByVal NoTipoSped As Integer) As DbDataReader Implements ISpedFiscalDal._registroSped0190
        Dim SQL As String = SpedFiscalDALSQL._registroSped0190SQL(NoTipoSped, DtEstoque, DtInventarioApuracaoST)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        ' @DtEstoque is added only when DtEstoque has a value. The SQL builder received the same
        ' nullable, so the text and the parameter list are decided by one input. Keep the
        ' builder's test and this HasValue test in step: if the text used @DtEstoque while no
        ' value was bound, the server would reject the query.
        If DtEstoque.HasValue Then
            With cmd
                .Parameters.Add("@DtEstoque", SqlDbType.Date)
                ' HasValue was checked just above, so the parameter receives a real date here,
                ' never Nothing.
                .Parameters("@DtEstoque").Value = DtEstoque
            End With
        End If

        ' This follows the same rule as @DtEstoque: the inventory date for the ST calculation is
        ' bound only when present, matching what _registroSped0190SQL was given.
        If DtInventarioApuracaoST.HasValue Then
            With cmd
                .Parameters.Add("@DtInventarioApuracaoST", SqlDbType.Date)
                .Parameters("@DtInventarioApuracaoST").Value = DtInventarioApuracaoST
            End With
        End If

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the register 0200 rows. It binds the same parameters as _registroSped0190, but here
    ''' the text depends only on the two optional dates, with no SPED type argument. As a result,
    ''' every SPED type gets the same 0200 query for a given pair of optional dates.
    ''' </summary>
    Private Function _registroSped0200(ByRef BDados As BancoDeDados,
                               ByVal CdPessoaUsuaria As Integer,
                               ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtEstoque As Date?, ByVal DtInventarioApuracaoST As Date?) As DbDataReader Implements ISpedFiscalDal._registroSped0200
        Dim SQL As String = SpedFiscalDALSQL._registroSped0200SQL(DtEstoque, DtInventarioApuracaoST)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        ' The optional stock date is bound only when it has a value, matching the DtEstoque that
        ' _registroSped0200SQL used to choose its text.
        If DtEstoque.HasValue Then
            With cmd
                .Parameters.Add("@DtEstoque", SqlDbType.Date)
                .Parameters("@DtEstoque").Value = DtEstoque
            End With
        End If

        ' The optional inventory date for the ST calculation is handled the same way: it is bound
        ' only when present, in step with the builder.
        If DtInventarioApuracaoST.HasValue Then
            With cmd
                .Parameters.Add("@DtInventarioApuracaoST", SqlDbType.Date)
                .Parameters("@DtInventarioApuracaoST").Value = DtInventarioApuracaoST
            End With
        End If

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the register 0205 rows for one product, CdProduto, of the user within the period.
    ''' The query text is fixed, so each call covers exactly one product, and a caller covering many
    ''' products runs one query per product.
    ''' </summary>
    Private Function _registroSped0205(ByRef BDados As BancoDeDados,
                               ByVal CdPessoaUsuaria As Integer,
                               ByVal CdProduto As Integer,
                               ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader Implements ISpedFiscalDal._registroSped0205
        Dim SQL As String = SpedFiscalDALSQL._registroSped0205SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        ' @CdProduto is added after the dates. Because SqlClient binds by name, its position in
        ' the parameter collection has no effect on the query.
        With cmd
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the register 0450 rows for the period. Five inputs only shape the text through
    ''' _registroSped0450SQL and are not sent to the server: NoTipoSped, the tax regime enum and
    ''' three Boolean options. The server receives only the user and the two dates. NoTipoSped is
    ''' ByRef and is left untouched.
    ''' </summary>
    Private Function _registroSped0450(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Long, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoOpcaoTributacaoReceitaFederal As NoOpcaoTributacaoReceitaFederal,
                               ByVal NaoCumulativoLucroReal As Boolean, ByVal IcExportaNotaConsumoPisCofins As Boolean, ByVal IcExportarNotaDeEntradaSemCredito As Boolean) As DbDataReader Implements ISpedFiscalDal._registroSped0450
        Dim SQL As String = SpedFiscalDALSQL._registroSped0450SQL(NoTipoSped, NoOpcaoTributacaoReceitaFederal, NaoCumulativoLucroReal, IcExportaNotaConsumoPisCofins, IcExportarNotaDeEntradaSemCredito)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        ' CdPessoaUsuaria is declared Long in this signature but is bound as SqlDbType.Int, so the
        ' value must fit in the Int32 range, at most 2,147,483,647.
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns True when the single value produced by _existeDiferencaDeAliquotaSQL for the user
    ''' and period is greater than zero. ExecuteScalar reads only the first column of the first row,
    ''' and that one cell decides the answer: a cell of 3 gives True, and 0 or any negative number
    ''' gives False.
    ''' </summary>
    Private Function _existeDiferencaDeAliquota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Boolean Implements ISpedFiscalDal._existeDiferencaDeAliquota
        Dim SQL As String = SpedFiscalDALSQL._existeDiferencaDeAliquotaSQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            ' ExecuteScalar returns Object, so the comparison with 0 is resolved at run time
            ' through late binding, which needs a numeric cell. No CommandTimeout is set in this
            ' method, so SqlCommand's default of 30 seconds applies instead of the 1800 seconds
            ' used by the reader methods.
            If cmd.ExecuteScalar > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader rather than a Boolean, so the caller must decide whether entry notes
    ''' exist for the ST calculation in the period, for example from Read or HasRows. The caller
    ''' must also close the reader before using the connection again.
    ''' </summary>
    Private Function _existeNotaEntradaApuracaoST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._existeNotaEntradaApuracaoST
        Dim SQL As String = SpedFiscalDALSQL._existeNotaEntradaApuracaoSTSQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _existeNotaEntradaApuracaoST, with the same user and period parameters and the
    ''' same reader ownership, but uses the exit-note query text from _existeNotaSaidaApuracaoSTSQL.
    ''' </summary>
    Private Function _existeNotaSaidaApuracaoST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._existeNotaSaidaApuracaoST
        Dim SQL As String = SpedFiscalDALSQL._existeNotaSaidaApuracaoSTSQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Registro C - Documentos Fiscais (ICMS / IPI)"

    ''' <summary>
    ''' Returns the register C100 document rows for the period, and only NoTipoSped varies the text.
    ''' The per-note methods below take a CdSequencialNota and no period, so a caller walking these
    ''' rows issues extra queries per note for each child register it needs.
    ''' </summary>
    Private Function _registroSpedC100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Long, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer) As Common.DbDataReader Implements ISpedFiscalDAL._registroSpedC100
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC100SQL(NoTipoSped)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            ' CdPessoaUsuaria arrives as a Long but is bound as SqlDbType.Int, so it must stay
            ' within the Int32 range.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns ICMS rows for one note, CdSequencialNota, of the user. NoOperacao selects the
    ''' variant of the text in _ICMSNormalSQL and is not bound. The caller must therefore pass the
    ''' operation value that belongs to the same note, or the wrong variant is run against it.
    ''' </summary>
    Private Function _ICMSNormal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._ICMSNormal
        Dim SQL As String = SpedFiscalDALSQL._ICMSNormalSQL(NoOperacao)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSpedC113(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC113
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC113SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C114 rows for one note, narrowed further by the period. Among the methods keyed by
    ''' CdSequencialNota, only this one and _registroSpedC197 also bind DtInicio and DtFinal, and
    ''' those dates are truncated to whole days as in _registroSped0150.
    ''' </summary>
    Private Function _registroSpedC114(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal CdSequencialNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC114
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC114SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C140 rows for one note, identified by CdSequencialNota and the user, with fixed
    ''' query text.
    ''' </summary>
    Private Function _registroSpedC140(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC140
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC140SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C170 item rows for one note. NoOperacao and NoTipoSped both pick the text in
    ''' _registroSpedC170SQL, and neither is bound, so only the user and the note sequence reach the
    ''' server. NoTipoSped is ByRef and unchanged.
    ''' </summary>
    Private Function _registroSpedC170(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer, ByRef NoTipoSped As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC170
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC170SQL(NoOperacao, NoTipoSped)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C171 rows for one product and one entry number of the user. It is keyed by CdProduto
    ''' and NoEntrada rather than by note sequence, so all three parameters are needed to select the
    ''' rows.
    ''' </summary>
    Private Function _registroSpedC171(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal NoEntrada As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC171
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC171SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        With cmd
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSped0175(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPessoa As Integer, ByVal DtInicio As Date, ByVal DTFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSped0175
        Dim SQL As String = SpedFiscalDALSQL._registroSped0175SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdPessoa", SqlDbType.Int)
            .Parameters("@CdPessoa").Value = CdPessoa
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DTFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C180 rows for one item, NoItem, of one note, so the caller passes both the note
    ''' sequence and the item number for each item it processes.
    ''' </summary>
    Private Function _registroSpedC180(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer, ByVal NoItem As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC180
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC180SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        With cmd
            .Parameters.Add("@NoItem", SqlDbType.Int)
            .Parameters("@NoItem").Value = NoItem
        End With


        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds exactly the same two parameters as _registroSpedC185, and only the query text from
    ''' _registroSpedC185Ate2020SQL differs. The caller chooses which of the two to call, since
    ''' nothing in this class picks between them.
    ''' </summary>
    Private Function _registroSpedC185Ate2020(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC185Ate2020
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC185Ate2020SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C185 rows for one note with the same user and note sequence parameters as
    ''' _registroSpedC185Ate2020, using the text from _registroSpedC185SQL.
    ''' </summary>
    Private Function _registroSpedC185(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC185
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC185SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C190 rows for one note. NoOperacao chooses the text in _registroSpedC190SQL and is
    ''' not sent as a parameter, so it must match the note's own operation just as in _ICMSNormal.
    ''' </summary>
    Private Function _registroSpedC190(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer, ByVal NoOperacao As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC190
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC190SQL(NoOperacao)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C197 rows for one note within the period. CdOperacao only shapes the text built by
    ''' _registroSpedC197SQL, while the user, both dates and the note sequence are all bound as
    ''' parameters.
    ''' </summary>
    Private Function _registroSpedC197(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdOperacao As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal CdSequencialNota As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC197
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC197SQL(CdOperacao)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        With cmd
            .Parameters.Add("@CdSequencialNota", SqlDbType.Int)
            .Parameters("@CdSequencialNota").Value = CdSequencialNota
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C300 rows for the user and period, using the usual three parameters and fixed text.
    ''' </summary>
    Private Function _registroSpedC300(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC300
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC300SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSpedC310(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissão As Integer, ByVal CdTipoNF As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC310
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC310SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtEmissão", SqlDbType.Date)
            .Parameters("@DtEmissão").Value = DtEmissão
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C320 rows for one emission day and CdTipoNF of the user. Since the parameter is
    ''' SqlDbType.Date, only the day of DtEmissão is sent.
    ''' </summary>
    Private Function _registroSpedC320(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissão As Date, ByVal CdTipoNF As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC320
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC320SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtEmissão", SqlDbType.Date)
            .Parameters("@DtEmissão").Value = DtEmissão
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C321 rows filtered by CdTipoNF, emission day, tax situation, item CFOP and ICMS
    ''' rate. The query text is fixed, so all five values are bound as parameters.
    ''' </summary>
    Private Function _registroSpedC321(ByRef BDados As BancoDeDados, ByVal CdTipoNF As Integer, ByVal DtEmissao As Date, ByVal NoSitTributaria As Integer, ByVal CdCfopItem As Integer, ByVal TxIcms As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC321
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC321SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@NoSitTributaria", SqlDbType.Int)
            .Parameters("@NoSitTributaria").Value = NoSitTributaria

        End With

        With cmd
            .Parameters.Add("@DtEmissao", SqlDbType.Date)
            .Parameters("@DtEmissao").Value = DtEmissao
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@CdCfopItem", SqlDbType.Int)
            .Parameters("@CdCfopItem").Value = CdCfopItem
        End With

        ' TxIcms travels as a whole number under SqlDbType.Int, so a rate such as 18 reaches the
        ' server as 18 and is compared with the stored rate in that form.
        With cmd
            .Parameters.Add("@TxIcms", SqlDbType.Int)
            .Parameters("@TxIcms").Value = TxIcms
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns C400 rows for the user and period with fixed text. The printer and reduction values
    ''' that _registroSpedC405 and the later C4xx methods need are not inputs to this query.
    ''' </summary>
    Private Function _registroSpedC400(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC400
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC400SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns C405 rows for one printer, NoImpressora, within the period. The printer is an
    ''' integer key bound alongside the user and the two dates.
    ''' </summary>
    Private Function _registroSpedC405(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC405
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC405SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C410 rows for one combination of user, reduction counter QtContReducoes, movement
    ''' day and printer. C420, C460 and C490 take this same set of keys, and C425 and
    ''' _ObterValorVendaNoItem add further values to it.
    ''' </summary>
    Private Function _registroSpedC410(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader Implements ISpedFiscalDal._registroSpedC410
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC410SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            ' DtMovimento is bound as SqlDbType.Date, so the whole movement day is matched and any
            ' time part is dropped.
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C420 rows for the same key of user, counter, day and printer used by
    ''' _registroSpedC410. The parameters are added in a different order, which has no effect
    ''' because SqlClient binds by name.
    ''' </summary>
    Private Function _registroSpedC420(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC420
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC420SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSpedC425(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoSitTributaria As Integer, ByVal NoImpressora As Integer, ByVal TxIcms As Integer) As DbDataReader Implements ISpedFiscalDal._registroSpedC425
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC425SQL(NoSitTributaria)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        With cmd
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@NoSitTributaria", SqlDbType.Int)
            .Parameters("@NoSitTributaria").Value = NoSitTributaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@TxIcms", SqlDbType.Int)
            .Parameters("@TxIcms").Value = TxIcms
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C460 rows for the same user, counter, day and printer key as _registroSpedC410,
    ''' using fixed text from _registroSpedC460SQL.
    ''' </summary>
    Private Function _registroSpedC460(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader Implements ISpedFiscalDal._registroSpedC460
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC460SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C470 rows for one coupon, NoCupomFiscal, printed on one printer on one emission day.
    ''' Only the day of DtEmissao is sent.
    ''' </summary>
    Private Function _registroSpedC470(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoCupomFiscal As Integer, ByVal DtEmissao As Date, ByVal NoImpressora As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC470
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC470SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
            .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
        End With

        With cmd
            .Parameters.Add("@DtEmissao", SqlDbType.Date)
            .Parameters("@DtEmissao").Value = DtEmissao
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C490 rows for the same user, counter, day and printer key as _registroSpedC410.
    ''' </summary>
    Private Function _registroSpedC490(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC490
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC490SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a single Decimal for the counter, day and printer key at one ICMS rate.
    ''' ExecuteScalar yields an Object that is converted to Decimal on return: an empty result
    ''' (Nothing) becomes 0, while a SQL NULL arrives as DBNull, cannot be converted, and raises
    ''' InvalidCastException, which leaves through the generic Catch. No CommandTimeout is set, so
    ''' the 30-second default applies.
    ''' </summary>
    Private Function _ObterValorVendaNoItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer, ByVal TxIcms As Integer) As Decimal Implements ISpedFiscalDal._ObterValorVendaNoItem
        Dim SQL As String = SpedFiscalDALSQL._ObterValorVendaNoItemSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        With cmd
            .Parameters.Add("@TxIcms", SqlDbType.Int)
            .Parameters("@TxIcms").Value = TxIcms
        End With

        Try
            Return cmd.ExecuteScalar
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader, not a number, for the counter, day and printer key without a rate.
    ''' The caller reads the value or values itself and must close the reader before using the
    ''' connection again.
    ''' </summary>
    Private Function _ObterValorVendaNaReducaoZ(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As Common.DbDataReader Implements ISpedFiscalDal._ObterValorVendaNaReducaoZ
        Dim SQL As String = SpedFiscalDALSQL._ObterValorVendaNaReducaoZSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora
        End With

        With cmd
            .Parameters.Add("@DtMovimento", SqlDbType.Date)
            .Parameters("@DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@QtContReducoes", SqlDbType.Int)
            .Parameters("@QtContReducoes").Value = QtContReducoes
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C495 rows for the user and period, using the usual three parameters and fixed text.
    ''' </summary>
    Private Function _registroSpedC495(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC495
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC495SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C500 rows for the user and period. The child C590 rows are fetched afterwards per
    ''' entry through _registroSpedC590.
    ''' </summary>
    Private Function _registroSpedC500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC500
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC500SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns C590 rows for one entry, NoEntrada, of the user. _registroSpedD590 builds its
    ''' command from this same SQL text, so any change to _registroSpedC590SQL affects both methods.
    ''' </summary>
    Private Function _registroSpedC590(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedC590
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC590SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Registro D - Documentos Fiscais (ICMS)"

    ''' <summary>
    ''' Returns D100 rows for the user and period, using the usual three parameters and fixed text.
    ''' </summary>
    Private Function _registroSpedD100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedD100
        Dim SQL As String = SpedFiscalDALSQL._registroSpedD100SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns D190 rows for one transport document, identified by its type, supplier and number
    ''' together with the user. All four keys are bound as Int.
    ''' </summary>
    Private Function _registroSpedD190(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCtrc As Integer, ByVal CdFornecedor As Integer, ByVal NoCtrc As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedD190
        Dim SQL As String = SpedFiscalDALSQL._registroSpedD190SQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
            .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
        End With

        With cmd
            .Parameters.Add("@CdFornecedor", SqlDbType.Int)
            .Parameters("@CdFornecedor").Value = CdFornecedor
        End With

        With cmd
            .Parameters.Add("@NoCtrc", SqlDbType.Int)
            .Parameters("@NoCtrc").Value = NoCtrc
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns D500 rows for the user and period, using the usual three parameters and fixed text.
    ''' </summary>
    Private Function _registroSpedD500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedD500
        Dim SQL As String = SpedFiscalDALSQL._registroSpedD500SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSpedD590(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedD590
        Dim SQL As String = SpedFiscalDALSQL._registroSpedC590SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Registro E - Apuração do ICMS e do IPI"

    ''' <summary>
    ''' Returns E110 rows for a month given as two integers, NoAno and NoMes, rather than as a date
    ''' range. For a March period the caller passes that year's number and NoMes 3, and no day
    ''' truncation is involved.
    ''' </summary>
    Private Function _registroSpedE110(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedE110
        Dim SQL As String = SpedFiscalDALSQL._registroSpedE110SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
        End With

        With cmd
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns E116 rows for the same year and month key as _registroSpedE110, both sent as Int.
    ''' </summary>
    Private Function _registroSpedE116(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedE116
        Dim SQL As String = SpedFiscalDALSQL._registroSpedE116SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoAno", SqlDbType.Int)
            .Parameters("@NoAno").Value = NoAno
        End With

        With cmd
            .Parameters.Add("@NoMes", SqlDbType.Int)
            .Parameters("@NoMes").Value = NoMes
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns E210 rows from a single start date, DtInicial, bound as a whole day. The end of the
    ''' range is not passed, so only the SQL text decides how far the query reaches.
    ''' </summary>
    Private Function _registroSpedE210(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSpedE210
        Dim SQL As String = SpedFiscalDALSQL._registroSpedE210SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Registro H - Inventario Físico"

    ''' <summary>
    ''' Returns H005 rows for the inventory reference day DtReferencia. No CommandTimeout is set
    ''' here, so the 30-second SqlCommand default applies, unlike _registroSpedH005ApST, which takes
    ''' the same inputs and sets 1800 seconds.
    ''' </summary>
    Private Function _registroSpedH005(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedH005
        Dim SQL As String = SpedFiscalDALSQL._registroSpedH005SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same user and reference day as _registroSpedH005 and reads the ST-calculation
    ''' variant of the text, with the 30-minute limit.
    ''' </summary>
    Private Function _registroSpedH005ApST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedH005ApST
        Dim SQL As String = SpedFiscalDALSQL._registroSpedH005ApSTSQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            cmd.CommandTimeout = 1800

            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSpedH010(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal DtUltimoInventarioEstoque As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSpedH010
        Dim SQL As String = SpedFiscalDALSQL._registroSpedH010SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        With cmd
            .Parameters.Add("@DtUltimoInventarioEstoque", SqlDbType.Date)
            .Parameters("@DtUltimoInventarioEstoque").Value = DtUltimoInventarioEstoque
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _registroSpedH010, but the fourth date is the inventory date for the ST
    ''' calculation, and the text comes from _registroSpedH010ApuracaoSTSQL.
    ''' </summary>
    Private Function _registroSpedH010ApuracaoST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal DtInventarioApuracaoST As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSpedH010ApuracaoST
        Dim SQL As String = SpedFiscalDALSQL._registroSpedH010ApuracaoSTSQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        With cmd
            .Parameters.Add("@DtInventarioApuracaoST", SqlDbType.Date)
            .Parameters("@DtInventarioApuracaoST").Value = DtInventarioApuracaoST
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns H030 rows for one product on one reference day. No CommandTimeout is set, so the
    ''' 30-second default applies, and a caller covering many products runs one query per product.
    ''' </summary>
    Private Function _registroSpedH030(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtReferencia As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSpedH030
        Dim SQL As String = SpedFiscalDALSQL._registroSpedH030SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        With cmd
            .Parameters.Add("@DtReferencia", SqlDbType.Date)
            .Parameters("@DtReferencia").Value = DtReferencia
        End With

        Try
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Registro 1 - Outras Informações"

    Private Function _registroSped1250Ate2020(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date,
        ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1250Ate2020
        Dim SQL As String = SpedFiscalDALSQL._registroSped1250Ate2020SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three parameters as _registroSped1250Ate2020 and uses the text from
    ''' _registroSped1250SQL. The caller chooses between the two methods.
    ''' </summary>
    Private Function _registroSped1250(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date,
        ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1250
        Dim SQL As String = SpedFiscalDALSQL._registroSped1250SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _registroSped1255Ate2020(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date,
        ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1255Ate2020
        Dim SQL As String = SpedFiscalDALSQL._registroSped1255Ate2020SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three parameters as _registroSped1255Ate2020 and uses the text from
    ''' _registroSped1255SQL.
    ''' </summary>
    Private Function _registroSped1255(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date,
        ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1255
        Dim SQL As String = SpedFiscalDALSQL._registroSped1255SQL()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Registro 1300 - Controle e Movimentação de Combustíveis"

    Private Function _registroSped1300(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date,
                               ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1300
        Dim SQL As String = SpedFiscalDALSQL._registroSped1300SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns 1310 rows for one product on one stock day, DtEstoque, sent as a whole day together
    ''' with the user.
    ''' </summary>
    Private Function _registroSped1310(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEstoque As Date,
                               ByVal CdProduto As Integer) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1310
        Dim SQL As String = SpedFiscalDALSQL._registroSped1310SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtEstoque", SqlDbType.Date)
            .Parameters("@DtEstoque").Value = DtEstoque
        End With

        With cmd
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns 1320 rows for one tubulation system on the day of DtMovimento. The day is turned
    ''' into explicit bounds, so the SQL text can compare against a start and an end.
    ''' </summary>
    Private Function _registroSped1320A(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtMovimento As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSped1320A
        ' Keeps year, month and day and zeroes the time. For a DtMovimento at 14:25:10, DtInicial
        ' becomes 00:00:00 of the same day.
        Dim DtInicial As New Date(DtMovimento.Year, DtMovimento.Month, DtMovimento.Day, 0, 0, 0)
        ' Sets the last whole second of the same day, so 14:25:10 gives 23:59:59 of that day. A
        ' stored time after 23:59:59 but before midnight falls outside this bound.
        Dim DtFim As New Date(DtMovimento.Year, DtMovimento.Month, DtMovimento.Day, 23, 59, 59)

        Dim SQL As String = SpedFiscalDALSQL._registroSped1320ASQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            ' @DtInicial is sent as SqlDbType.Date, so only the day goes to the server. That
            ' agrees with the midnight value built above.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            ' @DtFim is sent as DateTime, so the 23:59:59 time part is kept. Changing this to Date
            ' would drop the time and shrink the end bound to midnight of the start of that day.
            .Parameters.Add("@DtFim", SqlDbType.DateTime)
            .Parameters("@DtFim").Value = DtFim
        End With

        With cmd
            .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
            .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the second 1320 row set for the same tubulation system and movement day as
    ''' _registroSped1320A. Here the movement day is bound directly as a Date, with no start and end
    ''' bounds built.
    ''' </summary>
    Private Function _registroSped1320B(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtMovimento As Date) As Common.DbDataReader Implements ISpedFiscalDal._registroSped1320B
        Dim SQL As String = SpedFiscalDALSQL._registroSped1320BSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("DtMovimento", SqlDbType.Date)
            .Parameters("DtMovimento").Value = DtMovimento
        End With

        With cmd
            .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
            .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
        End With


        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns 1350 rows using only the user, with no period or other key, so every call for a
    ''' given user runs the same query.
    ''' </summary>
    Private Function _registroSped1350(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSped1350
        Dim SQL As String = SpedFiscalDALSQL._registroSped1350SQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns 1360 rows for one pump, CdBomba, of the user, so the caller issues one query per
    ''' pump.
    ''' </summary>
    Private Function _registroSped1360(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBomba As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSped1360
        Dim SQL As String = SpedFiscalDALSQL._registroSped1360SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdBomba", SqlDbType.Int)
            .Parameters("@CdBomba").Value = CdBomba
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes the same user and pump keys as _registroSped1360 and reads the 1370 text.
    ''' </summary>
    Private Function _registroSped1370(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBomba As Integer) As Common.DbDataReader Implements ISpedFiscalDal._registroSped1370
        Dim SQL As String = SpedFiscalDALSQL._registroSped1370SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdBomba", SqlDbType.Int)
            .Parameters("@CdBomba").Value = CdBomba
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Registro 1600 - Totais por forma de pagamento (ECF)"

    Private Function _registroSped1600(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                               ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ISpedFiscalDAL._registroSped1600
        Dim SQL As String = SpedFiscalDALSQL._registroSped1600SQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            cmd.CommandTimeout = 1800
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region


End Class
