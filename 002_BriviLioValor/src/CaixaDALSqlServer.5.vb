' Implements part of the SQL Server data access for the cash register interface. Each method gets
' its SQL text from CaixaDALSQL, builds a SqlClient command on the connection held by the
' BancoDeDados argument, and binds typed parameters by name. It then runs the command as a
' non-query, as a scalar converted to a date or a status test, or as a reader that is handed back
' open to the caller. SQL errors are rethrown as ExecuteSqlException built from the command, and
' other exceptions are rethrown as they are. No state is kept between calls, so the methods can
' run in any order on the same connection, as long as no reader from an earlier call is still open
' on it.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' Records a document emitted by the fiscal printer. Each value goes both to the SQL builder
    ''' and into a named parameter, so whether a row is inserted or changed is decided by the text
    ''' CaixaDALSQL returns, not here. The connection in BDados must already be open, because the
    ''' command is run on it directly.
    ''' </summary>
    Private Sub _incluirOuAlterarLogDocumentoEmitidoECF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer,
                                                ByVal DtEmissao As Date, ByVal NoCOO As Long, ByVal NoContadorGNF As Long,
                                                ByVal NoContadorGRG As Long, ByVal NoContadorCDC As Long, ByVal DsTipoDocumento As String,
                                                ByVal DtInicio As Date, ByVal DtFim As Date, ByVal IcSangria As Boolean,
                                                ByVal IcSuprimento As Boolean, ByVal VlDocumento As Decimal,
                                                ByVal NoSerie As String) Implements ICaixaDAL._incluirOuAlterarLogDocumentoEmitidoECF
        ' The values are passed to the builder as well as bound below, so the text can vary with
        ' them. Parameters are matched by their @ names, not by order, so each name added below
        ' must match the text exactly.
        Dim SQL As String = CaixaDALSQL._incluirOuAlterarLogDocumentoEmitidoECFSQL(CdPessoaUsuaria, NoImpressora, DtEmissao, NoCOO,
                                                                                   NoContadorGNF, NoContadorGRG, NoContadorCDC,
                                                                                   DsTipoDocumento, DtInicio, DtFim, IcSangria,
                                                                                   IcSuprimento, VlDocumento, NoSerie)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@NoImpressora", SqlDbType.Int)
            .Parameters("@NoImpressora").Value = NoImpressora

            ' SqlDbType.Date sends only the date part, so a DtEmissao of 14:30 on a given day is
            ' stored as that day with no time. DtInicio and DtFim below are cut the same way.
            .Parameters.Add("@DtEmissao", SqlDbType.Date)
            .Parameters("@DtEmissao").Value = DtEmissao

            ' NoCOO is a Long but is bound as a 32-bit Int, so it must lie between -2147483648 and
            ' 2147483647. A value such as 3000000000 fails when the command runs, not here, and
            ' reaches the caller as ExecuteSqlException or as the conversion error rethrown below.
            .Parameters.Add("@NoCOO", SqlDbType.Int)
            .Parameters("@NoCOO").Value = NoCOO

            ' The three counters follow the same rule as NoCOO: they are Long values sent as Int
            ' and must fit the 32-bit range.
            .Parameters.Add("@NoContadorGNF", SqlDbType.Int)
            .Parameters("@NoContadorGNF").Value = NoContadorGNF

            .Parameters.Add("@NoContadorGRG", SqlDbType.Int)
            .Parameters("@NoContadorGRG").Value = NoContadorGRG

            .Parameters.Add("@NoContadorCDC", SqlDbType.Int)
            .Parameters("@NoContadorCDC").Value = NoContadorCDC

            ' No size is given, so SqlClient takes the size from the string's length. If
            ' DsTipoDocumento is Nothing, the parameter is not sent at all and the command fails
            ' with an SqlException. NoSerie below behaves the same way.
            .Parameters.Add("@DsTipoDocumento", SqlDbType.VarChar)
            .Parameters("@DsTipoDocumento").Value = DsTipoDocumento

            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio

            .Parameters.Add("@DtFim", SqlDbType.Date)
            .Parameters("@DtFim").Value = DtFim

            .Parameters.Add("@IcSangria", SqlDbType.Bit)
            .Parameters("@IcSangria").Value = IcSangria

            .Parameters.Add("@IcSuprimento", SqlDbType.Bit)
            .Parameters("@IcSuprimento").Value = IcSuprimento

            ' No precision or scale is set, so both are taken from the Decimal value passed in.
            .Parameters.Add("@VlDocumento", SqlDbType.Decimal)
            .Parameters("@VlDocumento").Value = VlDocumento

            .Parameters.Add("@NoSerie", SqlDbType.VarChar)
            .Parameters("@NoSerie").Value = NoSerie

            ' The affected row count from ExecuteNonQuery is discarded, so a statement that
            ' matches no row ends without any signal to the caller.
            Try
                .ExecuteNonQuery()
            Catch ExcecaoSQL As SqlClient.SqlException
                ' This catch sits before the general one on purpose. If the order were reversed,
                ' the general catch would take the SqlException first and the SQL and parameter
                ' details would never be attached. The original exception is kept as the inner
                ' exception.
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
            Catch Excecao As Exception
                Throw Excecao
            End Try

        End With
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row the query yields. With no row, ExecuteScalar gives
    ''' Nothing and CDate turns it into the default Date (midnight of 1 January of year 1), which
    ''' callers cannot tell apart from a real value. A DBNull value instead makes CDate throw
    ''' InvalidCastException, which the general catch rethrows.
    ''' </summary>
    Private Function _obterDataDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Date Implements ICaixaDAL._obterDataDoCaixa
        Dim SQL As String = CaixaDALSQL._obterDataDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa

            Try
                Return CDate(.ExecuteScalar)
            Catch ExcecaoSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
            Catch Excecao As Exception
                Throw Excecao
            End Try

        End With
    End Function
    ''' <summary>
    ''' The SQL here is built with no arguments, so its text is fixed. Only the two bound parameters
    ''' select which rows change, and the number of rows updated is not returned.
    ''' </summary>
    Private Sub _atualizarModoCalculoDinheiroNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._atualizarModoCalculoDinheiroNoCaixa
        Dim SQL As String = CaixaDALSQL._atualizarModoCalculoDinheiroNoCaixaSQL()
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa

            Try
                .ExecuteNonQuery()
            Catch ExcecaoSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
            Catch Excecao As Exception
                Throw Excecao
            End Try

        End With

    End Sub
    ''' <summary>
    ''' The check is True only when the scalar is exactly 1; for example, 0, 2 or 3 all give False.
    ''' With no row, ExecuteScalar returns Nothing, CInt turns it into 0, and the result is False. A
    ''' DBNull value throws InvalidCastException instead.
    ''' </summary>
    Private Function _verificarSeCaixaEstaAberto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Boolean Implements ICaixaDAL._verificarSeCaixaEstaAberto
        Dim SQL As String = CaixaDALSQL._verificarSeCaixaEstaAbertoSQL(CdPessoaUsuaria, CdCaixa)

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa

            Try
                Dim StEmAberto As Integer = _
                    CInt(.ExecuteScalar)
                If StEmAberto = 1 Then
                    Return True
                End If

                Return False
            Catch ExcecaoSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
            Catch Excecao As Exception
                Throw Excecao
            End Try

        End With
    End Function
    ''' <summary>
    ''' Unlike the check above, the SQL text is fixed and both values 1 and 3 count as True. A
    ''' scalar of 2 gives False, and no row becomes 0, which also gives False.
    ''' </summary>
    Private Function _verificarSeCaixaEstaAbertoOuFechado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Boolean Implements ICaixaDAL._verificarSeCaixaEstaAbertoOuFechado
        Dim SQL As String = CaixaDALSQL._verificarSeCaixaEstaAbertoOuFechadoSQL

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa

            Try
                Dim StEmAberto As Integer = _
                    CInt(.ExecuteScalar)
                ' OrElse stops after the first test when the status is 1, and the result is the
                ' same either way.
                If StEmAberto = 1 OrElse StEmAberto = 3 Then
                    Return True
                End If

                Return False
            Catch ExcecaoSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
            Catch Excecao As Exception
                Throw Excecao
            End Try

        End With
    End Function
    ''' <summary>
    ''' Runs an update keyed by NoRecebimento and ignores the row count, so an unknown receipt
    ''' number completes with no error.
    ''' </summary>
    Private Sub _atualizarAbastecimentoERecebimentoDoCancelamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer) Implements ICaixaDAL._atualizarAbastecimentoERecebimentoDoCancelamento
        Dim SQL As String = CaixaDALSQL._atualizarAbastecimentoERecebimentoDoCancelamentoSQL(CdPessoaUsuaria, NoRecebimento)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@NoRecebimento", SqlDbType.Int)
            .Parameters("@NoRecebimento").Value = NoRecebimento

            Try
                .ExecuteNonQuery()
            Catch ExcecaoSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
            Catch Excecao As Exception
                Throw Excecao
            End Try

        End With
    End Sub
    ''' <summary>
    ''' This is the first of the reader methods, which all follow the same pattern. A code of 0
    ''' binds no parameter, so the text CaixaDALSQL builds for 0 must not mention that @ name;
    ''' otherwise SQL Server reports a missing parameter. The reader is returned open and the caller
    ''' owns it: it must be closed before the same connection runs another command, unless the
    ''' connection allows several active result sets.
    ''' </summary>
    Private Function _consultarTipoRecebimentoDaVendaNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarTipoRecebimentoDaVendaNoCaixa
        Dim SQL As String = CaixaDALSQL._consultarTipoRecebimentoDaVendaNoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' Zero stands for leaving out the user filter here; for example, CdPessoaUsuaria = 0 with
        ' CdCaixa = 5 binds only @CdCaixa.
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        ' Only ExecuteReader sits inside the try. Errors raised later, while the caller reads
        ' rows, are not wrapped in ExecuteSqlException.
        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            ' The command is not disposed here, because disposing it could interfere with the
            ' reader the caller is still using.
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try

    End Function
    ''' <summary>
    ''' Same flow as the method above, with the text from the sangria builder. Both codes go into
    ''' the text and, when they are nonzero, into parameters.
    ''' </summary>
    Private Function _consultarSangriaDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarSangriaDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarSangriaDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' Same flow, with the text from the suprimento builder. A zero code leaves its parameter
    ''' unbound, so any filter for it must come from the text alone.
    ''' </summary>
    Private Function _consultarSuprimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarSuprimentoDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarSuprimentoDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' NoFazerEntrega is passed only to the SQL builder and is never bound as a parameter. Any
    ''' effect it has is already written into the text, and it is not checked against zero here.
    ''' </summary>
    Private Function _consultarAtendimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoFazerEntrega As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarAtendimentoDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarAtendimentoDoCaixaSQL(CdPessoaUsuaria, CdCaixa, NoFazerEntrega)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' The SQL is built with no arguments, so the text is the same for every code. A code of 0
    ''' still leaves its parameter unbound, so the text has to work for whichever parameters are
    ''' present.
    ''' </summary>
    Private Function _consultarVendaDosAbastecimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarVendaDosAbastecimentoDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarVendaDosAbastecimentoDoCaixaSQL
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' As in the method above, the SQL text is fixed, and only nonzero codes are bound as
    ''' parameters.
    ''' </summary>
    Private Function _consultarAfericoesDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarAfericoesDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarAfericoesDoCaixaSQL
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' The codes go into the text and, when they are nonzero, into parameters. Any grouping comes
    ''' from the query, and the reader is returned as is.
    ''' </summary>
    Private Function _consultarVendaAgrupadoPorProdutoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarVendaAgrupadoPorProdutoDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarVendaAgrupadoPorProdutoDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' Any limit on how many rows come back is set by the builder's text. The method itself returns
    ''' whatever rows the reader produces.
    ''' </summary>
    Private Function _consultarOs10ProdutoMaisDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarOs10ProdutoMaisDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarOs10ProdutoMaisDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' Same reader pattern, using the sales-by-product-group text built from both codes.
    ''' </summary>
    Private Function _consultarVendaPorGrupoDeProdutoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarVendaPorGrupoDeProdutoDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarVendaPorGrupoDeProdutoDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
    ''' <summary>
    ''' This is the last reader method. It binds the two codes under the same nonzero rule, and the
    ''' caller must close the returned reader before running another command on the connection.
    ''' </summary>
    Private Function _consultarVendaACreditoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ICaixaDAL._consultarVendaACreditoDoCaixa
        Dim SQL As String = CaixaDALSQL._consultarVendaACreditoDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim DReader As SqlClient.SqlDataReader
            DReader = Comando.ExecuteReader
            Return DReader
        Catch ExcecaoSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSQL), ExcecaoSQL)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function
End Class
