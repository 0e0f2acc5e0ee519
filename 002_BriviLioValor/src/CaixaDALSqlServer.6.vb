' Runs cash-register queries and corrections against SQL Server. Each method gets its SQL text
' from CaixaDALSQL, builds a SqlCommand on the connection held by BDados, binds integer or date
' parameters by name, and executes it as a reader, a scalar or a non-query. Calls share nothing
' but that connection, so the caller decides their order and any surrounding unit of work. Readers
' come back still open on that connection, and the caller must close them. In most methods a
' SqlException is rethrown as ExecuteSqlException, built from the command and the original error,
' which is kept as the inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' Opens a reader over the SQL text that CaixaDALSQL builds for IcTransacaoTEF. The flag
    ''' chooses the query text itself and is never sent to the server as a parameter.
    ''' </summary>
    Private Function _consultarVendaPorTipoRecebimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal IcTransacaoTEF As Boolean) As System.Data.Common.DbDataReader Implements ICaixaDAL._consultarVendaPorTipoRecebimentoDoCaixa
        Dim sqlDoCommand As String = CaixaDALSQL._consultarVendaPorTipoRecebimentoDoCaixaSQL(IcTransacaoTEF)
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        ' Zero means "not given": the parameter is left off the command entirely rather than sent
        ' as 0, so the SQL text must still run when @CdPessoaUsuaria is absent. Every method here
        ' that wraps its bindings in a non-zero test follows this rule.
        If CdPessoaUsuaria <> 0 Then
            With comando
                ' Add creates the parameter and the next line finds it again by name. The spelling
                ' must therefore match both that lookup and the placeholder in the SQL text.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Each filter is tested on its own. A call with CdPessoaUsuaria = 5 and CdCaixa = 0 sends
        ' only @CdPessoaUsuaria.
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If

        ' The execution sits inside Try so that a SQL failure is rewrapped with the command
        ' details before it leaves this class.
        Try
            Dim dr As System.Data.SqlClient.SqlDataReader
            ' The reader is returned unclosed and the command is not disposed. The caller must
            ' read and close it before issuing another command on the same connection, unless that
            ' connection allows multiple active result sets.
            dr = comando.ExecuteReader
            Return dr
        Catch exSQL As SqlException
            ' The message of the new exception comes from MergeSqlEParametro, which receives both
            ' the command and the SQL error. The SqlException stays reachable as InnerException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            ' Any other failure leaves here without the command details, for example
            ' InvalidOperationException from ExecuteReader on a connection that is not open.
            Throw (ex)
        End Try

    End Function


    ''' <summary>
    ''' Follows the same pattern as the sales query: optional user and register filters, a single
    ''' SQL text with no variant, and an open reader for the caller to close.
    ''' </summary>
    Private Function _obterNomeEUsuarioDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ICaixaDAL._obterNomeEUsuarioDoCaixa
        Dim sqlDoCommand As String = CaixaDALSQL._obterNomeEUsuarioDoCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim dr As System.Data.SqlClient.SqlDataReader
            dr = comando.ExecuteReader
            Return dr
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the optional filters above, all three parameters are always bound. A zero
    ''' CdPessoaUsuaria or CdFuncionario is sent to the server as the value 0.
    ''' </summary>
    Private Function _validarInclusaoDeCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal DtAbertura As Date) As System.Data.Common.DbDataReader Implements ICaixaDAL._validarInclusaoDeCaixa

        Dim sqlDoCommand As String = CaixaDALSQL._validarInclusaoDeCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters.Item("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            ' SqlDbType.DateTime has a narrower range than Date. An unset Date (Date.MinValue)
            ' fails when the command is sent, with a SqlTypeException rather than a SqlException,
            ' so it leaves through the general catch. Times are also rounded to DateTime's
            ' precision of about 3 milliseconds.
            .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
            .Parameters.Item("@DtAbertura").Value = DtAbertura
        End With

        Try
            Dim dr As System.Data.SqlClient.SqlDataReader
            dr = comando.ExecuteReader
            Return dr
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Binds both codes unconditionally, so 0 reaches the server as a real value. The result comes
    ''' back as an open reader that the caller must close.
    ''' </summary>
    Private Function _validacaoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ICaixaDAL._validacaoCaixa

        Dim sqlDoCommand As String = CaixaDALSQL._validacaoCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters.Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Dim dr As System.Data.SqlClient.SqlDataReader
            dr = comando.ExecuteReader
            Return dr
        Catch exok As ExecuteSqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exok), exok)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns only the first column of the first row, converted with CStr. Any other rows or
    ''' columns the SQL produces are ignored.
    ''' </summary>
    Private Function _consultarPreRecebimentoPendenteDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String Implements ICaixaDAL._consultarPreRecebimentoPendenteDoCaixa
        Dim sqlDoCommand As String = CaixaDALSQL._consultarPreRecebimentoPendenteDoCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters.Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' ExecuteScalar gives Nothing when the result set has no rows. A SQL NULL in the cell
            ' arrives as DBNull, which CStr cannot convert, so InvalidCastException is raised
            ' instead.
            Return CStr(comando.ExecuteScalar)
        Catch exok As ExecuteSqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exok), exok)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Works like the pending pre-receipt lookup but with its own SQL text: the same two
    ''' always-bound parameters and the same single-value String result with the same NULL
    ''' behaviour.
    ''' </summary>
    Private Function _consultarPreAbastecimentoPendenteDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String Implements ICaixaDAL._consultarPreAbastecimentoPendenteDoCaixa
        Dim sqlDoCommand As String = CaixaDALSQL._consultarPreAbastecimentoPendenteDoCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters.Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return CStr(comando.ExecuteScalar)
        Catch exok As ExecuteSqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exok), exok)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs a data-changing statement for one user and register. The affected-row count from
    ''' ExecuteNonQuery is discarded, so callers get no signal of how many rows changed.
    ''' </summary>
    Private Sub _ajustarRecebimentoNaoVinculadoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._ajustarRecebimentoNaoVinculadoNotaSaida
        Dim sqlDoCommand As String = CaixaDALSQL._ajustarRecebimentoNaoVinculadoNotaSaidaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters.Item("@CdCaixa").Value = CdCaixa
        End With
        Try
            comando.ExecuteNonQuery()
        Catch exok As ExecuteSqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exok), exok)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Binds only the user code. The result is the first cell of the query, converted with CDate.
    ''' </summary>
    Private Function _obterDataDoUltimoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date Implements ICaixaDAL._obterDataDoUltimoCaixa
        Dim sqlDoCommand As String = CaixaDALSQL._obterDataDoUltimoCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            ' CDate accepts a Date or a string it can parse. A NULL cell arrives as DBNull and
            ' raises InvalidCastException, which passes through the general catch.
            Return CDate(comando.ExecuteScalar)
        Catch exok As ExecuteSqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exok), exok)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader. As in the other optional-filter methods, a zero user or register
    ''' code drops that parameter from the command.
    ''' </summary>
    Private Function _processoQueImpedemFechamentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ICaixaDAL._processoQueImpedemFechamentoDoCaixa
        Dim sqlDoCommand As String = CaixaDALSQL._processoQueImpedemFechamentoDoCaixaSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            Dim dr As System.Data.SqlClient.SqlDataReader
            dr = comando.ExecuteReader
            Return dr
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Executes its SQL as a non-query, so any rows the statement selects are never read. Only side
    ''' effects, or a raised SQL error, reach the caller.
    ''' </summary>
    Private Sub _verificaSeExisteRecebimentoAVincular(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._verificaSeExisteRecebimentoAVincular
        Dim sqlDoCommand As String = CaixaDALSQL._verificaSeExisteRecebimentoAVincularSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' First of a series of correction routines that share one pattern: optional user and register
    ''' filters, ExecuteNonQuery with the row count discarded, and SqlClient's 30-second default
    ''' timeout because none is set.
    ''' </summary>
    Private Sub _corrigeDiversosErrosTransacaoTEF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeDiversosErrosTransacaoTEF
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeDiversosErrosTransacaoTEFSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            ' Calling any of these corrections twice reissues the same statement. Whether a repeat
            ' is harmless depends entirely on the SQL text.
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing in this class ties the corrections together. The caller chooses which ones run and
    ''' in what order.
    ''' </summary>
    Private Sub _corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimento
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimentoSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the same optional user and register filters as the neighbouring corrections and runs
    ''' the statement as a non-query.
    ''' </summary>
    Private Sub _corrigeTransacaoTEFPendenteVinculadaARecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeTransacaoTEFPendenteVinculadaARecebimento
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeDiversosErrosTransacaoTEFSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the standard optional filters before running its own correction text from
    ''' CaixaDALSQL.
    ''' </summary>
    Private Sub _corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescente
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescenteSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' A SqlException raised by this correction is wrapped with the command details, and any other
    ''' exception is rethrown unchanged.
    ''' </summary>
    Private Sub _corrigeValorRecebimentoDivergenteValorCartaFrete(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeValorRecebimentoDivergenteValorCartaFrete
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeValorRecebimentoDivergenteValorCartaFreteSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the non-query pattern with its own SQL text. Zero in either code leaves that filter off
    ''' the command.
    ''' </summary>
    Private Sub _corrigeAbastecimentoBaixadoComoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeAbastecimentoBaixadoComoPendente
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeAbastecimentoBaixadoComoPendenteSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs as a non-query correction keyed by the optional user and register filters, with the
    ''' default timeout.
    ''' </summary>
    Private Sub _corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfce
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfceSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' The only routine here that raises the command timeout, because its statement can run far
    ''' longer than the others.
    ''' </summary>
    Private Sub _corrigeFormaDeRecebimentoEletronico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeFormaDeRecebimentoEletronico
        Dim sqlDoCommand As String = CaixaDALSQL._corrigeFormaDeRecebimentoEletronicoSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            ' CommandTimeout is in seconds: 36000 s = 600 min = 10 hours, against the 30-second
            ' default used everywhere else. The calling thread can block that long before
            ' SqlClient gives up.
            comando.CommandTimeout = 36000
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
    ''' <summary>
    ''' Last of the non-query routines: the same optional filters, default timeout and discarded row
    ''' count, with failures wrapped as in the corrections above.
    ''' </summary>
    Private Sub _vincularPreRecebimentoTefNaoUtilizado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._vincularPreRecebimentoTefNaoUtilizado
        Dim sqlDoCommand As String = CaixaDALSQL._vincularPreRecebimentoTefNaoUtilizadoSQL()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDoCommand, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exSQL), exSQL)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

End Class
