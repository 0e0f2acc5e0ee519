' Runs cash-register corrections and queries against SQL Server through the ICaixaDAL interface,
' and every method follows the same steps. Each method gets its SQL text from the CaixaDALSQL
' function of the same name and builds a SqlCommand on the connection held by the given
' BancoDeDados. It binds the integer codes only when they are nonzero, then executes. The
' correction routines use ExecuteNonQuery and discard the row count, one check returns a scalar as
' Integer, and the rest return an open DbDataReader that the caller must read and close. SQL
' errors are rethrown as ExecuteSqlException carrying the command details, and any other exception
' is rethrown without wrapping.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

#Region "Métodos Infra"
#Region "Corrigi Recebimento"
    ''' <summary>
    ''' Executes the correction SQL only for its effect on the database. The connection in BDados
    ''' must already be open, because the method never opens or closes it. Comando.Transaction is
    ''' never set, so SqlClient rejects the command if a SqlTransaction is pending on that
    ''' connection. Nothing in this class enforces an order among the correction methods; each one
    ''' runs on its own.
    ''' </summary>
    Private Sub _corrigeRecebimentoPosSitefNaoVinculadoANfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeRecebimentoPosSitefNaoVinculadoANfce
        ' The parameter names bound below must match the names this SQL text uses, since binding
        ' is by name.
        Dim Sql As String = CaixaDALSQL._corrigeRecebimentoPosSitefNaoVinculadoANfceSQL()


        ' The command borrows BDados.Conexao; it does not own the connection and leaves its state
        ' as it found it.
        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' For an Integer, Nothing is 0, so this test skips binding when the code is 0. For
        ' example, 15 binds @CdPessoaUsuaria = 15, while 0 adds no parameter. If the SQL text
        ' refers to that name, SQL Server then rejects the batch, and the error comes back through
        ' the SqlException branch.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                ' Add returns the new parameter, but the value is set by looking it up again by
                ' name; both refer to the same parameter object.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The same zero test applies to CdCaixa: only a nonzero code is bound to @CdCaixa.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' ExecuteNonQuery returns the number of affected rows, which is ignored here. Success
            ' only means that no exception was raised.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' MergeSqlEParametro receives both the command and the error, so the new message can
            ' combine the SQL with its bound parameters. The original SqlException is kept as
            ' InnerException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            ' Failures that are not SQL errors, such as an InvalidOperationException from a closed
            ' connection, are rethrown as the same object without wrapping.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the correction above but uses its own SQL. The two optional codes
    ''' are bound the same way, and the affected-row count is discarded.
    ''' </summary>
    Private Sub _corrigeAbastecimentoVinculadoRecebimentoEmDinheiro(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeAbastecimentoVinculadoRecebimentoEmDinheiro
        Dim Sql As String = CaixaDALSQL._corrigeAbastecimentoVinculadoRecebimentoEmDinheiroSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' A zero user code leaves @CdPessoaUsuaria out, as in every other method of this class.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' A zero CdCaixa likewise leaves @CdCaixa unbound.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' The command runs for its side effects only, so callers cannot tell from here whether
            ' any row changed.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' The error is wrapped the same way as in the other methods, so callers can catch
            ' ExecuteSqlException for every SQL failure in this class.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' A third correction with the same shape as the two above: it binds nonzero codes, executes,
    ''' and discards the row count.
    ''' </summary>
    Private Sub _corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfce
        Dim Sql As String = CaixaDALSQL._corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfceSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' No value is returned; only exceptions tell the caller that something went wrong.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row of the check query, converted to Integer. If the
    ''' query returns no rows, ExecuteScalar gives Nothing and CType turns it into 0, so the caller
    ''' sees the same 0 for an empty result as for a real zero. A DBNull value instead makes CType
    ''' throw InvalidCastException.
    ''' </summary>
    Private Function _verificarSeExisteTipoRecebimentoSITEF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer Implements ICaixaDAL._verificarSeExisteTipoRecebimentoSITEF
        Dim Sql As String = CaixaDALSQL._verificarSeExisteTipoRecebimentoSITEFSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The optional user filter is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The optional box filter is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' The conversion runs inside the Try, so an InvalidCastException from CType is caught
            ' by the general Catch and rethrown unwrapped, not as ExecuteSqlException.
            Return CType(Comando.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the sold-products query. The reader keeps BDados.Conexao busy.
    ''' Unless the connection allows multiple active result sets, the caller must close the reader
    ''' before running any other command on it. No CommandBehavior.CloseConnection is passed, so
    ''' closing the reader leaves the connection open.
    ''' </summary>
    Private Function _consultarProdutosVendidos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal FlVendBomba As Boolean) As DbDataReader Implements ICaixaDAL._consultarProdutosVendidos
        Dim Sql As String = CaixaDALSQL._consultarProdutosVendidosSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        ' @FlVendBomba is always bound, so False is sent as bit 0 instead of being skipped the way
        ' a zero integer code is.
        With Comando
            .Parameters.Add("@FlVendBomba", SqlDbType.Bit)
            .Parameters("@FlVendBomba").Value = FlVendBomba
        End With

        Try
            ' SqlException is raised here for errors the server reports while starting the query.
            ' Errors met later, while the caller reads rows, come from the reader itself and are
            ' not wrapped by this method.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader like the sold-products query but has no flag filter; only the two optional
    ''' codes are bound.
    ''' </summary>
    Private Function _consultarServicosVendidos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarServicosVendidos
        Dim Sql As String = CaixaDALSQL._consultarServicosVendidosSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' A zero user code omits @CdPessoaUsuaria.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' A zero box code omits @CdCaixa.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            ' The caller owns the returned reader and must close it to free the connection.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the credit-sales query, bound with the same optional codes as the
    ''' other readers.
    ''' </summary>
    Private Function _vendasACreditoAnalitico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._vendasACreditoAnalitico
        Dim Sql As String = CaixaDALSQL._vendasACreditoAnaliticoSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            ' The reader is returned still positioned before its first row; the caller calls Read
            ' to advance.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the fuel-sales-by-nozzle query, built the same way as the other reader
    ''' methods.
    ''' </summary>
    Private Function _consultarVendaCaixaCombustiveisPorBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarVendaCaixaCombustiveisPorBico
        Dim Sql As String = CaixaDALSQL._consultarVendaCaixaCombustiveisPorBicoSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' A zero user code leaves this filter out.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' A zero box code leaves this filter out.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            ' The caller must close this reader before issuing another command on the same
            ' connection, unless the connection allows multiple active result sets.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader like the by-nozzle query but takes a third argument, CdAfericao. Unlike the
    ''' two codes, CdAfericao is bound without a zero test.
    ''' </summary>
    Private Function _consultarVendaCaixaCombustiveisPorAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdAfericao As Integer) As DbDataReader Implements ICaixaDAL._consultarVendaCaixaCombustiveisPorAbastecimento
        Dim Sql As String = CaixaDALSQL._consultarVendaCaixaCombustiveisPorAbastecimentoSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is optional, so 0 omits it.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The box code is optional, so 0 omits it.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        ' @CdAfericao is always added, so 0 reaches the server as a real value. For example,
        ' CdAfericao = 0 with CdCaixa = 0 gives a command whose only parameter is @CdAfericao = 0.
        With Comando
            .Parameters.Add("@CdAfericao", SqlDbType.Int)
            .Parameters("@CdAfericao").Value = CdAfericao
        End With

        Try
            ' The reader stays open on BDados.Conexao until the caller closes it.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the receipt-level discount query, filtered by the same two optional
    ''' codes.
    ''' </summary>
    Private Function _consultarCaixaDescontoNoCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaDescontoNoCupomFiscal
        Dim Sql As String = CaixaDALSQL._consultarCaixaDescontoNoCupomFiscalSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            ' The caller is responsible for closing the returned reader.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the item-level discount query, with the same optional codes as the
    ''' receipt-level version.
    ''' </summary>
    Private Function _consultarCaixaDescontoNoItemCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaDescontoNoItemCupomFiscal
        Dim Sql As String = CaixaDALSQL._consultarCaixaDescontoNoItemCupomFiscalSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the pending-fuelling query, bound the same way as the other reader
    ''' methods.
    ''' </summary>
    Private Function _consultarCaixaAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaAbastecimentoPendente
        Dim Sql As String = CaixaDALSQL._consultarCaixaAbastecimentoPendenteSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' A zero user code leaves @CdPessoaUsuaria unbound.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' A zero box code leaves @CdCaixa unbound.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the supplies query, filtered by the same two optional codes.
    ''' </summary>
    Private Function _consultarCaixaSuprimentos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaSuprimentos
        Dim Sql As String = CaixaDALSQL._consultarCaixaSuprimentosSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes only CdCaixa; no user code is bound. When CdCaixa is 0, the command runs with no
    ''' parameters at all.
    ''' </summary>
    Private Function _consultarCaixaOutrosDebitos(ByRef BDados As BancoDeDados, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaOutrosDebitos
        Dim Sql As String = CaixaDALSQL._consultarCaixaOutrosDebitosSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' This is the only filter this method can bind.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarCaixaOutrosCreditos(ByRef BDados As BancoDeDados, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaOutrosCreditos
        Dim Sql As String = CaixaDALSQL._consultarCaixaOutrosCreditosSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' A zero box code sends the command with an empty parameter collection.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the received-accounts query, with the usual two optional codes.
    ''' </summary>
    Private Function _consultarCaixaContasRecebidas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarCaixaContasRecebidas
        Dim Sql As String = CaixaDALSQL._consultarCaixaContasRecebidasSQL()


        Dim Comando As New SqlCommand(Sql, BDados.Conexao)


        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If


        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the first synthetic receipts query. It binds the same optional codes
    ''' as the other reader methods.
    ''' </summary>
    Private Function _consultarRecebimentoCaixaSinteticoN1(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DbDataReader Implements ICaixaDAL._consultarRecebimentoCaixaSinteticoN1
        Dim Sql As String = CaixaDALSQL._consultarRecebimentoCaixaSinteticoN1SQL()

        Dim Comando As New SqlCommand(Sql, BDados.Conexao)

        ' The user code is bound only when it is nonzero.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The box code is bound only when it is nonzero.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same two optional codes as _consultarRecebimentoCaixaSinteticoN1, plus
    ''' NoTipoPagamento, which is always bound.
    ''' </summary>
    Private Function _consultarRecebimentoCaixaSinteticoN2(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoTipoPagamento As Integer) As DbDataReader Implements ICaixaDAL._consultarRecebimentoCaixaSinteticoN2
        Dim Sql As String = CaixaDALSQL._consultarRecebimentoCaixaSinteticoN2SQL()

        Dim Comando As New SqlCommand(Sql, BDados.Conexao)

        ' A zero user code omits @CdPessoaUsuaria.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A zero box code omits @CdCaixa.
        If CdCaixa <> Nothing Then
            With Comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        ' @NoTipoPagamento is added without a zero test, so NoTipoPagamento = 0 is sent to the
        ' server as 0 rather than left out.
        With Comando
            .Parameters.Add("@NoTipoPagamento", SqlDbType.Int)
            .Parameters("@NoTipoPagamento").Value = NoTipoPagamento
        End With

        Try
            ' As with every reader here, the caller must close the result before the connection
            ' can run another command, unless multiple active result sets are allowed.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

End Class
