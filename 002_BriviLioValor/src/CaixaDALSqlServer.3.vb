' Runs the SQL Server side of the caixa data-access contract. Each method takes SQL text from
' CaixaDALSQL, or a ready command from a helper of this class, binds typed parameters and executes
' it on the connection held by BancoDeDados. Results come back in three shapes: a scalar converted
' to the interface's return type, a reader handed back still open, or nothing, for updates. No
' state is kept between calls; only the BancoDeDados connection is shared, so a returned reader
' must be closed before another command runs on that connection, unless it enables multiple active
' result sets.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' ExecuteScalar yields the first column of the first row as an Object, which VB converts to
    ''' Int32 on return. An empty result gives Nothing, which converts to 0, so a caller cannot tell
    ''' "no row" from a stored 0.
    ''' </summary>
    Private Function _verificaSeCaixaEstaAberto(ByRef BDados As BancoDeDados, 
                                                CdPessoaUsuaria As Int32, 
                                                CdCaixa As Int32) As Int32 Implements ICaixaDAL._verificaSeCaixaEstaAberto
        Dim ComandoSQL As String = CaixaDALSQL.SelectVerificaSeCaixaEstaAbertoSQL()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        ' A zero code adds no parameter at all, so 0 means "not supplied" here rather than a
        ' filter on caixa 0; the SQL text is sent unchanged either way.
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@Cd_Caixa", SqlDbType.Int)
                .Parameters("@Cd_Caixa").Value = CdCaixa
            End With
        End If
        ' These names use underscores (@Cd_Caixa, @Cd_PessoaUsuaria), unlike the other methods
        ' here, and must match the placeholders in SelectVerificaSeCaixaEstaAbertoSQL exactly.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            ' SqlException is wrapped so callers get a single exception type whose text merges the
            ' failing command with its parameter values through MergeSqlEParametro; the original
            ' stays as the inner exception. Every method below follows this same catch pattern.
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' The command, including any parameters it needs, comes from
    ''' _obterComandoCheckSumDeRegistroPAF bound to the shared connection; this method only executes
    ''' it and discards the rows-affected count.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, Caixa As CaixaBO) Implements ICaixaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the record-level update. The command comes from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF and is executed as a non-query, with no parameters
    ''' bound here.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICaixaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICaixaDAL._validarCheckSumDeTabelaPAF
        Dim ComandoSQL As String = CaixaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)
        Dim Resultado As Boolean = False

        Try
            ' Valid only when the scalar equals 0: a scalar of 0 sets True, while a scalar of 3
            ' leaves Resultado at its initial False. The comparison is late-bound on the returned
            ' Object.
            If cmd.ExecuteScalar = 0 Then Resultado = True
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Behaves like the table-level check, but with the SQL from
    ''' _selectValidarCheckSumDeRegistroPAFSQL. No parameters are bound, so that text alone decides
    ''' which rows are checked.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, Caixa As CaixaBO) As Boolean Implements ICaixaDAL._validarCheckSumDeRegistroPAF
        Dim ComandoSQL As String = CaixaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)
        Dim Resultado As Boolean

        Try
            ' Resultado has no initializer, but a Boolean starts as False, so this returns True
            ' only for a scalar of 0, exactly as in the table version.
            If cmd.ExecuteScalar = 0 Then Resultado = True
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the reader open and positioned before the first row. The caller owns it and must
    ''' close it to free the shared connection.
    ''' </summary>
    Private Function _vericarSeExisteCaixaAberto(ByRef BDados As BancoDeDados, DtInicial As Date, DtFinal As Date) As System.Data.Common.DbDataReader Implements ICaixaDAL._vericarSeExisteCaixaAberto
        Dim ComandoSQL As String = CaixaDALSQL._vericarSeExisteCaixaAberto

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            ' SqlDbType.Date sends only the calendar date, so any time of day in DtInicial or
            ' DtFinal is dropped; a value at 23:59 is sent as that day alone.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With


        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Unlike the methods with zero checks, both codes are always bound here, so a 0 reaches the
    ''' SQL as a real value 0 rather than being left out.
    ''' </summary>
    Public Function _VerificarSangriaCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Int32, CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ICaixaDAL._VerificarSangriaCaixa
        Dim ComandoSQL As String = CaixaDALSQL._VerificarSangriaCaixaSQL

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    Private Function _obterTiposDeVendaNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, DtInicial As DateTime, DtFinal As DateTime) As Common.DbDataReader Implements ICaixaDAL._obterTiposDeVendaNoCaixa
        ' The SQL builder receives the same user and dates that are bound as parameters below, so
        ' the text and the parameter values come from one set of arguments.
        Dim ComandoSQL As String = CaixaDALSQL._obterTiposDeVendaNoCaixaSql(CdPessoaUsuaria, DtInicial, DtFinal)
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            ' Both bounds use SqlDbType.Date even though the arguments are DateTime, so any time
            ' part is discarded before the query sees them.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obterTiposDeRecebimentoNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdTipoVenda As Integer, DtInicial As DateTime, DtFinal As DateTime) As Common.DbDataReader Implements ICaixaDAL._obterTiposDeRecebimentoNoCaixa
        ' Builds the text from the same four values that are then bound, adding @CdTipoVenda to
        ' the user and date range of _obterTiposDeVendaNoCaixa. All four parameters are bound
        ' unconditionally.
        Dim ComandoSQL As String = CaixaDALSQL._obterTiposDeRecebimentoNoCaixaSql(CdPessoaUsuaria, CdTipoVenda, DtInicial, DtFinal)
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
            .Parameters("@CdTipoVenda").Value = CdTipoVenda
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
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Runs an update keyed by user and caixa and returns nothing; callers read results afterwards
    ''' through methods such as _obterTotalRecebidoPorCaixa.
    ''' </summary>
    Private Sub _atualizarTotalRecebidoPorCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._atualizarTotalRecebidoPorCaixa
        Dim ComandoSQL As String = CaixaDALSQL._atualizarTotalRecebidoPorCaixaSQL

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        ' Same zero rule as _verificaSeCaixaEstaAberto: a 0 code is left unbound. Passing 0 for
        ' both sends the SQL with no parameters at all.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            ' 300 seconds replaces the SqlClient default of 30 and has to be set before
            ' ExecuteNonQuery, because the timeout is read when execution starts.
            cmd.CommandTimeout = 300

            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same optional-parameter shape and 300-second timeout as _atualizarTotalRecebidoPorCaixa, but
    ''' runs the SQL from _atualizaSomaDebitosECreditosSQL.
    ''' </summary>
    Private Sub _atualizaSomaDebitosECreditos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._atualizaSomaDebitosECreditos
        Dim ComandoSQL As String = CaixaDALSQL._atualizaSomaDebitosECreditosSQL

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            cmd.CommandTimeout = 300

            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' A third update with the same shape: codes that are 0 are omitted, the timeout is 300
    ''' seconds, and no result is returned.
    ''' </summary>
    Private Sub _calcularDiferenca(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Int32, CdCaixa As Int32) Implements ICaixaDAL._calcularDiferenca
        Dim ComandoSQL As String = CaixaDALSQL._calcularDiferencaSQL

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            cmd.CommandTimeout = 300

            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Read-side counterpart of the updates above, with the same optional codes. It returns the
    ''' reader open, so the caller must close it before issuing further commands on BDados.Conexao.
    ''' </summary>
    Private Function _obterTotalRecebidoPorCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Common.DbDataReader Implements ICaixaDAL._obterTotalRecebidoPorCaixa
        Dim ComandoSQL As String = CaixaDALSQL._obterTotalRecebidoPorCaixaSQL
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            cmd.CommandTimeout = 300

            ' The longer timeout is set before ExecuteReader so that it applies to this query.
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both codes are bound unconditionally. The scalar is converted to String on return, and an
    ''' empty result comes back as Nothing.
    ''' </summary>
    Private Function _impedemFechamentoDoCaixaEInicioDeTurno(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdCaixa As Integer) As String Implements ICaixaDAL._impedemFechamentoDoCaixaEInicioDeTurno
        Dim ComandoSQL As String = CaixaDALSQL._impedemFechamentoDoCaixaEInicioDeTurnoSQL(CdPessoaUsuaria, CdCaixa)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' Any conversion of the scalar to String happens here, inside the Try, so a conversion
            ' failure goes through the general catch rather than the SqlException one.
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both codes are passed to the SQL builder and also bound. The scalar is converted to Integer,
    ''' and an empty result becomes 0.
    ''' </summary>
    Private Function _quantidadeChequeTrocoNaoUtilizado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdCaixa As Integer) As Integer Implements ICaixaDAL._quantidadeChequeTrocoNaoUtilizado
        Dim ComandoSQL As String = CaixaDALSQL._quantidadeChequeTrocoNaoUtilizadoSQL(CdPessoaUsuaria, CdCaixa)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _valorRecebimentosEmDinheiroNaoSangrado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Decimal Implements ICaixaDAL._valorRecebimentosEmDinheiroNaoSangrado
        ' NoModoCalculoDinheiroNoCaixaVendasRecebimentos goes only to the SQL builder and is never
        ' bound. Switching the mode can therefore change only the SQL text, never a parameter
        ' value.
        Dim ComandoSQL As String = CaixaDALSQL._valorRecebimentosEmDinheiroNaoSangradoSQL(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' The Object result converts to Decimal on return; Nothing becomes 0, so "no rows"
            ' reads as zero money.
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _valorSuprimentoEmDinheiroNaoLancadoCaixaGeral(ByRef BDados As BancoDeDados, CdCaixa As Integer) As Decimal Implements ICaixaDAL._valorSuprimentoEmDinheiroNaoLancadoCaixaGeral
        Dim ComandoSQL As String = CaixaDALSQL._valorSuprimentoEmDinheiroNaoLancadoCaixaGeralSQL(CdCaixa)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three inputs as _valorRecebimentosEmDinheiroNaoSangrado, with the mode again
    ''' affecting only the SQL text, but returns an open reader instead of a single value.
    ''' </summary>
    Private Function _erroTotalizacaoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Common.DbDataReader Implements ICaixaDAL._erroTotalizacaoDoCaixa
        Dim ComandoSQL As String = CaixaDALSQL._erroTotalizacaoDoCaixaSQL(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' The caller must close the returned reader before anything else runs on the shared
            ' connection.
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A Decimal scalar built from the same three inputs as the methods above; the mode goes only
    ''' to the builder, and both codes are always bound.
    ''' </summary>
    Private Function _diferencaLancamentoCaixaGeral(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Decimal Implements ICaixaDAL._diferencaLancamentoCaixaGeral
        Dim ComandoSQL As String = CaixaDALSQL._diferencaLancamentoCaixaGeralSQL(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ComandoSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' The conversion to Decimal happens on return, so an empty result comes back as 0
            ' rather than as a missing value.
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


End Class
