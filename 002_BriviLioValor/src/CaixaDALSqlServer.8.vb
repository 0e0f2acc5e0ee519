' Runs the cash-register (caixa) queries and commands for SQL Server, as one partial piece of
' CaixaDALSqlServer implementing ICaixaDAL. Every method follows the same path: it takes the
' statement text from CaixaDALSQL, builds a SqlCommand on the caller's open BDados.Conexao, binds
' the key parameters, and runs it as a reader, a scalar or a non-query. The user and caixa keys
' are bound only when nonzero. A SqlException is rethrown as ExecuteSqlException carrying the SQL
' and parameter text. Reader-returning methods hand back an open SqlDataReader, so the caller owns
' closing it before reusing the connection.
Imports System.Data
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.BancoDeDados
Imports BriviLio.Valor.Controlador.BEAN

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

#Region "Classe"

#Region "Select"

    ''' <summary>
    ''' Returns the rows of the level-3 synthetic receipt query for one caixa. The reader comes
    ''' straight from ExecuteReader, so no row is read here; filtering by payment and receipt type
    ''' happens in the SQL through the two parameters bound below.
    ''' </summary>
    Private Function ICaixaDAL__consultarRecebimentoCaixaSinteticoN3(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoTipoPagamento As Integer, ByVal CdTipoRecebimento As Integer) As Common.DbDataReader Implements ICaixaDAL._consultarRecebimentoCaixaSinteticoN3
        ' The statement is fixed text, unlike _obterValorRecebimento, whose SQL is generated per
        ' call.
        Dim sql As String = CaixaDALSQL._consultarRecebimentoCaixaSinteticoN3SQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            ' A zero key is left out of the command rather than sent as 0. If the statement still
            ' names @CdPessoaUsuaria, SQL Server reports an undeclared variable, and that surfaces
            ' below as ExecuteSqlException. So 0 is only a valid input when the SQL does not need
            ' the value.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            ' Unlike the two keys, both type filters are always bound, even when zero, so 0
            ' reaches the query as a real value.
            .Parameters.Add("@NoTipoPagamento", SqlDbType.Int)
            .Parameters("@NoTipoPagamento").Value = NoTipoPagamento
            .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
            .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            Try
                Dim myReader As SqlDataReader
                ' The reader keeps the connection busy until the caller closes it. Issuing another
                ' command on BDados.Conexao before that fails unless the connection allows
                ' multiple active result sets.
                myReader = .ExecuteReader()
                Return myReader
            Catch ex As SqlException
                ' The message is built by MergeSqlEParametro from the command and the error, so
                ' the logged text shows the statement with its bound values. The SqlException
                ' stays available as the inner exception.
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                ' Any other failure, such as a closed or null connection, propagates without
                ' wrapping.
                Throw ex
            End Try
        End With
    End Function

#End Region

#Region "Count"

#Region "XXX"

    ''' <summary>
    ''' Returns the pending supply total as a Decimal taken from the first column of the first row.
    ''' ExecuteScalar yields Object, and the implicit conversion here relies on Option Strict being
    ''' off for this file.
    ''' </summary>
    Private Function ICaixaDAL__consultarValorTotalDeAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal Implements ICaixaDAL._consultarValorTotalDeAbastecimentoPendente
        Dim sql As String = CaixaDALSQL._consultarValorTotalDeAbastecimentoPendenteSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                ' If the query returns no rows, ExecuteScalar gives Nothing, which converts to 0D,
                ' so "no data" and a real zero look the same. If the first row holds a database
                ' NULL, the conversion of DBNull to Decimal throws InvalidCastException, and the
                ' catch blocks rethrow it unchanged.
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

#End Region

#End Region


#Region "Sum"


    ''' <summary>
    ''' Sums receipt values for a caixa under a given cash-calculation mode and receipt type,
    ''' returned as a Decimal through the same Nothing-to-zero conversion as the other scalar
    ''' methods.
    ''' </summary>
    Private Function ICaixaDAL__obterValorRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal CdTipoRecebimento As Integer) As Decimal Implements ICaixaDAL._obterValorRecebimento
        ' The SQL text is produced by calling the builder with the mode and receipt type, so
        ' different values can yield different statements. The same two values are then also bound
        ' as parameters for use inside whichever statement was produced.
        Dim sql As String = CaixaDALSQL._obterValorRecebimentoSQL(NoModoCalculoDinheiroNoCaixaVendasRecebimentos, CdTipoRecebimento)
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            ' Always bound regardless of value, so a generated statement that references them will
            ' find them even when they are 0.
            .Parameters.Add("@NoModoCalculoDinheiroNoCaixaVendasRecebimentos", SqlDbType.Int)
            .Parameters("@NoModoCalculoDinheiroNoCaixaVendasRecebimentos").Value = NoModoCalculoDinheiroNoCaixaVendasRecebimentos
            .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
            .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            Try
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

#End Region

#Region "Insert"

#Region "XXX"

    ''' <summary>
    ''' Returns an open reader over the rows the divergent-receipt query finds for the caixa.
    ''' Deciding whether any divergence exists is left to the caller, typically by checking whether
    ''' the reader has rows.
    ''' </summary>
    Private Function ICaixaDAL__verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Common.DbDataReader Implements ICaixaDAL._verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa
        Dim sql As String = CaixaDALSQL._verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                Dim myReader As SqlDataReader
                myReader = .ExecuteReader()
                Return myReader
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

#End Region

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Writes the surplus and shortfall amounts for the caixa. Nothing is returned, so an update
    ''' that matches no row completes silently.
    ''' </summary>
    Private Sub ICaixaDAL__atualizarSangriaCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal) Implements ICaixaDAL._atualizarSangriaCaixa
        Dim sql As String = CaixaDALSQL._atualizarSangriaCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            ' No Precision or Scale is set, so ADO.NET infers them from each Decimal value at
            ' execution. For example, 12.50D is sent with scale 2 and 3D with scale 0, and the
            ' column's own type decides final rounding.
            .Parameters.Add("@VlSobraSangria", SqlDbType.Decimal)
            .Parameters("@VlSobraSangria").Value = VlSobraSangria
            .Parameters.Add("@VlFaltaSangria", SqlDbType.Decimal)
            .Parameters("@VlFaltaSangria").Value = VlFaltaSangria
            Try
                ' The affected-row count from ExecuteNonQuery is discarded, so callers cannot tell
                ' how many rows changed.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#Region "XXX"

    ''' <summary>
    ''' Opens a reader over the cancelled-coupon totals for the caixa. Note the interface member
    ''' spelled _totalCupomCanceldo is mapped to the SQL member spelled _totalCupomCanceladoSQL.
    ''' </summary>
    Private Function ICaixaDAL__totalCupomCanceldo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Common.DbDataReader Implements ICaixaDAL._totalCupomCanceldo
        Dim sql As String = CaixaDALSQL._totalCupomCanceladoSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                Dim myReader As SqlDataReader
                myReader = .ExecuteReader()
                Return myReader
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Executes the resynchronisation statement for every record of the caixa. The statement's
    ''' effect is entirely in the SQL text, and no result or row count is returned.
    ''' </summary>
    Private Sub ICaixaDAL__ressincronizarTodosRegistrosDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._ressincronizarTodosRegistrosDoCaixa
        Dim sql As String = CaixaDALSQL._ressincronizarTodosRegistrosDoCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Runs the delete of the last duplicated item when the caixa is closed. Calling it twice runs
    ''' the statement twice, so any protection against removing more than one row must come from the
    ''' SQL.
    ''' </summary>
    Private Sub ICaixaDAL__excluirUltimoItemDuplicadoNoFechamentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._excluirUltimoItemDuplicadoNoFechamentoDoCaixa
        Dim sql As String = CaixaDALSQL._excluirUltimoItemDuplicadoNoFechamentoDoCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns the pending supply amount per caixa as a Decimal. An empty result becomes 0D and a
    ''' NULL value raises InvalidCastException, as in _consultarValorTotalDeAbastecimentoPendente.
    ''' </summary>
    Private Function ICaixaDAL__obterAbatecimentoPendentePorCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal Implements ICaixaDAL._obterAbatecimentoPendentePorCaixa
        Dim sql As String = CaixaDALSQL._obterAbatecimentoPendentePorCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Runs the correction that moves pre-supplies recorded as pre-receipts for this caixa. It
    ''' returns nothing and reports no count, so success only means the statement ran without error.
    ''' </summary>
    Private Sub ICaixaDAL__corrigirPreAbasteciementoQueEstaComoPreRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._corrigirPreAbasteciementoQueEstaComoPreRecebimento
        Dim sql As String = CaixaDALSQL._corrigirPreAbasteciementoQueEstaComoPreRecebimentoSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns the scalar as an Integer, usually read by callers as a count or flag. With no rows,
    ''' Nothing converts to 0, the same as a real zero. A non-integral numeric result is rounded by
    ''' the implicit conversion, and NULL throws.
    ''' </summary>
    Private Function ICaixaDAL__verificarSeExisteNotaSaidaParaAjustarPreRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer Implements ICaixaDAL._verificarSeExisteNotaSaidaParaAjustarPreRecebimento
        Dim sql As String = CaixaDALSQL._verificarSeExisteNotaSaidaParaAjustarPreRecebimentoSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                ' The conversion from Object to Integer happens on return, after the command has
                ' finished. An InvalidCastException here is therefore caught by the general
                ' handler, not wrapped as ExecuteSqlException.
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same Integer-scalar pattern as the previous check. A query returning nothing gives 0, so a
    ''' caller testing "&gt; 0" treats an empty result as "no such note".
    ''' </summary>
    Private Function ICaixaDAL__verificarSeExisteNotaComAndamentoDiferenteDeConcluida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer Implements ICaixaDAL._verificarSeExisteNotaComAndamentoDiferenteDeConcluida
        Dim sql As String = CaixaDALSQL._verificarSeExisteNotaComAndamentoDiferenteDeConcluidaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Merges other caixas into this one. DsCaixa is used only by the SQL builder to shape the
    ''' statement text and is not added to the command's parameters. The keys are bound the usual
    ''' way.
    ''' </summary>
    Private Sub ICaixaDAL__UnirCaixasAEsseCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal DsCaixa As String) Implements ICaixaDAL._UnirCaixasAEsseCaixa
        Dim sql As String = CaixaDALSQL._unirCaixasAEsseCaixaSQL(DsCaixa)
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the statement that undoes the merge for this caixa, with no result. Pairs with
    ''' _UnirCaixasAEsseCaixa, though nothing here checks that a merge exists first.
    ''' </summary>
    Private Sub ICaixaDAL__desfazerUniaoDesseCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._desfazerUniaoDesseCaixa
        Dim sql As String = CaixaDALSQL._desfazerUniaoDesseCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Looks up merged caixas by opening date instead of by caixa key, returning an Integer scalar
    ''' with the usual empty-to-0 behaviour.
    ''' </summary>
    Private Function ICaixaDAL__verificarSeExisteUniaoCaixaParaDataEmQuestao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As Date) As Integer Implements ICaixaDAL._verificarSeExisteUniaoCaixaParaDataEmQuestao
        Dim sql As String = CaixaDALSQL._verificarSeExisteUniaoCaixaParaDataEmQuestaoSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            ' A Date can never be Nothing, so this compares against Date's default value (midnight
            ' of 1 January year 1). An unset date leaves @DtAbertura out of the command, following
            ' the same rule as zero keys.
            If DtAbertura <> Nothing Then
                ' SqlDbType.Date sends only the calendar day, so any time of day in DtAbertura is
                ' dropped before the comparison in SQL.
                .Parameters.Add("@DtAbertura", SqlDbType.Date)
                .Parameters("@DtAbertura").Value = DtAbertura
            End If
            Try
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Opens a reader over the caixas joined to this one. The caller must close it, like the other
    ''' reader-returning methods.
    ''' </summary>
    Private Function ICaixaDAL__caixaUnidoAEsse(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Common.DbDataReader Implements ICaixaDAL._caixaUnidoAEsse
        Dim sql As String = CaixaDALSQL._caixaUnidoAEsseSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdCaixa <> 0 Then
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End If
            Try
                Dim myReader As SqlDataReader
                myReader = .ExecuteReader()
                Return myReader
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Derives the caixa's sequence number from the employee and opening date rather than from a
    ''' caixa key. It returns 0 when the query yields no row, so callers cannot distinguish "no
    ''' caixa yet" from a stored zero.
    ''' </summary>
    Private Function ICaixaDAL__obterSequencialDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal DtAbertura As Date) As Integer Implements ICaixaDAL._obterSequencialDoCaixa
        Dim sql As String = CaixaDALSQL._obterSequencialDoCaixaSQL
        Dim myCommand As New SqlCommand(sql, BDados.Conexao)
        With myCommand
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            ' An employee code of 0 is omitted like the other keys. The same optional-date rule
            ' used in _verificarSeExisteUniaoCaixaParaDataEmQuestao then applies to DtAbertura.
            If CdFuncionario <> 0 Then
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End If
            If DtAbertura <> Nothing Then
                .Parameters.Add("@DtAbertura", SqlDbType.Date)
                .Parameters("@DtAbertura").Value = DtAbertura
            End If
            Try
                Return .ExecuteScalar
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(myCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

#End Region

End Class
