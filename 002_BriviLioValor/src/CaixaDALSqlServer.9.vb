' Builds and runs SQL Server commands for cash-register records. SQL text comes from CaixaDALSQL,
' and each command is bound to a connection that must be a SqlConnection. The two interface
' members run at once on the connection held by BancoDeDados. One reads a decimal difference and
' the other runs an update for a payroll. Both add a filter parameter only when its argument is
' not the default value. The private builders return commands that have not been run, with
' parameters tied to DataRow columns for a data adapter's insert, update and delete. In every
' executing path, a SqlException is wrapped in ExecuteSqlException and any other exception is
' rethrown unchanged.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' Reads one decimal using the connection already held in BDados. No connection is opened or
    ''' closed here, so BDados.Conexao must be open before the call. DirectCast raises
    ''' InvalidCastException if it is not a SqlConnection. BDados is passed ByRef but never
    ''' reassigned.
    ''' </summary>
    Private Function ICaixaDAL_obterDiferencaDeCaixaDoFuncionario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer,
                                                     CdFuncionario As Integer, DtInicial As Date,
                                                     DtFinal As Date) As Decimal Implements ICaixaDAL._obterDiferencaDeCaixaDoFuncionario

        Dim strSQL As String = CaixaDALSQL._obterDiferencaDeCaixaDoFuncionarioSQL()

        'cria o command
        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        'gera os parametros
        If CdPessoaUsuaria <> 0 Then
            ' A zero argument means "no filter", and the parameter is left out entirely rather
            ' than sent as 0 or NULL. If the SQL text still refers to a parameter that was left
            ' out, SQL Server reports an undeclared variable, and that error comes back wrapped as
            ' ExecuteSqlException.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdFuncionario <> 0 Then
            With cmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        ' Comparing a Date with Nothing tests for the default Date value, 01/01/0001 00:00, so
        ' that value counts as "not supplied". Any other date is sent as SQL DateTime, whose range
        ' starts in 1753, so an earlier non-default date fails when the command runs.
        If DtInicial <> Nothing Then
            With cmd
                .Parameters.Add("@DtInicial", SqlDbType.DateTime)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If

        If DtFinal <> Nothing Then
            With cmd
                .Parameters.Add("@DtFinal", SqlDbType.DateTime)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        'obtem a diferenca de caixa
        Try
            ' ExecuteScalar yields the first column of the first row. With no rows it returns
            ' Nothing, and CDec(Nothing) gives 0, so an empty result reads as a zero difference. A
            ' NULL column comes back as DBNull, CDec raises InvalidCastException, and the general
            ' catch rethrows it unwrapped.
            Return CDec(cmd.ExecuteScalar)
        Catch ex As Data.SqlClient.SqlException
            ' The new exception carries text built by ParaString.MergeSqlEParametro from the
            ' command and the error, and it keeps the original SqlException as its inner
            ' exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Runs an update with the same connection rules and the same optional-filter scheme as the
    ''' difference query, plus an optional payroll code. Nothing is returned to the caller.
    ''' </summary>
    Private Sub ICaixaDAL_atualizaCaixaComFolhaDePagamento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer,
                              CdFuncionario As Integer, CdFolhaDePagamento As Integer, DtInicial As Date,
                              DtFinal As Date) Implements ICaixaDAL._atualizaCaixaComFolhaDePagamento

        Dim strSQL As String = CaixaDALSQL._atualizaCaixaComFolhaDePagamentoSQL()

        'cria o command
        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        'gera os parametros
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdFuncionario <> 0 Then
            With cmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        ' A payroll code of zero is treated as "not supplied", like the other codes, so
        ' @CdFolhaDePagamento is not sent at all.
        If CdFolhaDePagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If

        If DtInicial <> Nothing Then
            With cmd
                .Parameters.Add("@DtInicial", SqlDbType.DateTime)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If

        If DtFinal <> Nothing Then
            With cmd
                .Parameters.Add("@DtFinal", SqlDbType.DateTime)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        'atualiza os caixas
        Try
            ' The affected-row count is discarded, so an update that matches no rows ends without
            ' any error.
            cmd.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns an insert command that has not been run. Each parameter has a source column, so a
    ''' data adapter fills it from the DataRow column of the same name. The DataTable being saved
    ''' must therefore contain every column listed. The size argument has no effect on fixed-size
    ''' types such as Int, Bit and Date.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'insert
        Dim strSQL As String = CaixaDALSQL._consultarSQLInsert()

        Dim resultado As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        With resultado
            ' Parameter names and source columns must match what CaixaDALSQL._consultarSQLInsert
            ' expects. A column added there needs an entry here, and one in the update command
            ' too.
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_FuncionarioControladorEstoquePv", SqlDbType.Int, 10,
                            "Cd_FuncionarioControladorEstoquePv")
            .Parameters.Add("@Cd_FuncionarioEstoquePvAnterior", SqlDbType.Int, 10,
                            "Cd_FuncionarioEstoquePvAnterior")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Situacao", SqlDbType.Int, 10, "Cd_Situacao")
            .Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")
            ' SqlDbType.Date drops the time of day. For example, 2020-05-10 14:30 is stored as
            ' 2020-05-10. The two stock-control opening dates below use DateTime and keep their
            ' time.
            .Parameters.Add("@Dt_Abertura", SqlDbType.Date, 10, "Dt_Abertura")
            .Parameters.Add("@Dt_AberturaControladorEstoquePv", SqlDbType.DateTime, 10,
                            "Dt_AberturaControladorEstoquePv")
            .Parameters.Add("@Dt_AberturaEstoquePvAnterior", SqlDbType.DateTime, 10,
                            "Dt_AberturaEstoquePvAnterior")
            .Parameters.Add("@Dt_Fechamento", SqlDbType.Date, 10, "Dt_Fechamento")
            .Parameters.Add("@Dt_LancamentoCaixaGeral", SqlDbType.Date, 10, "Dt_LancamentoCaixaGeral")
            .Parameters.Add("@Fl_Conferido", SqlDbType.Int, 10, "Fl_Conferido")
            .Parameters.Add("@Fl_Recebimentos", SqlDbType.Int, 10, "Fl_Recebimentos")
            .Parameters.Add("@Fl_TotCombustiveisVendidos", SqlDbType.Int, 10, "Fl_TotCombustiveisVendidos")
            .Parameters.Add("@Fl_TotContasRec", SqlDbType.Int, 10, "Fl_TotContasRec")
            .Parameters.Add("@Fl_TotProdutosVend", SqlDbType.Int, 10, "Fl_TotProdutosVend")
            .Parameters.Add("@Fl_TotServicos", SqlDbType.Int, 10, "Fl_TotServicos")
            .Parameters.Add("@Fl_VendaCredito", SqlDbType.Int, 10, "Fl_VendaCredito")
            ' Size 8 caps the string sent. A time such as "14:05:30" fits exactly, and a longer
            ' input string would be cut to its first 8 characters.
            .Parameters.Add("@Hr_Abertura", SqlDbType.VarChar, 8, "Hr_Abertura")
            .Parameters.Add("@Hr_Fechamento", SqlDbType.VarChar, 8, "Hr_Fechamento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos", SqlDbType.Int, 10,
                            "No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
            .Parameters.Add("@No_ModoControleEstoqueProdutos", SqlDbType.Int, 10, "No_ModoControleEstoqueProdutos")
            .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
            .Parameters.Add("@No_SequencialControladorEstoquePv", SqlDbType.Int, 10, "No_SequencialControladorEstoquePv")
            .Parameters.Add("@No_SequencialEstoquePvAnterior", SqlDbType.Int, 10, "No_SequencialEstoquePvAnterior")
            ' Decimal parameters get no precision or scale here, so the value goes out as it is
            ' held in the row.
            .Parameters.Add("@Vl_AbastecimentosPendentes", SqlDbType.Decimal, 15, "Vl_AbastecimentosPendentes")
            .Parameters.Add("@Vl_Comissao", SqlDbType.Decimal, 15, "Vl_Comissao")
            .Parameters.Add("@Vl_CredOutroCaixa", SqlDbType.Decimal, 15, "Vl_CredOutroCaixa")
            .Parameters.Add("@Vl_DebOutroCaixa", SqlDbType.Decimal, 15, "Vl_DebOutroCaixa")
            .Parameters.Add("@Vl_DescontoCF", SqlDbType.Decimal, 15, "Vl_DescontoCF")
            .Parameters.Add("@Vl_Diferenca", SqlDbType.Decimal, 15, "Vl_Diferenca")
            .Parameters.Add("@Vl_FaltaSangria", SqlDbType.Decimal, 15, "Vl_FaltaSangria")
            .Parameters.Add("@Vl_OutrosCreditos", SqlDbType.Decimal, 15, "Vl_OutrosCreditos")
            .Parameters.Add("@Vl_OutrosDebitos", SqlDbType.Decimal, 15, "Vl_OutrosDebitos")
            .Parameters.Add("@Vl_Recebimentos", SqlDbType.Decimal, 15, "Vl_Recebimentos")
            .Parameters.Add("@Vl_Resultado", SqlDbType.Decimal, 15, "Vl_Resultado")
            .Parameters.Add("@Vl_SobraSangria", SqlDbType.Decimal, 15, "Vl_SobraSangria")
            .Parameters.Add("@Vl_Suprimento", SqlDbType.Decimal, 15, "Vl_Suprimento")
            .Parameters.Add("@Vl_TotCombustiveisVend", SqlDbType.Decimal, 15, "Vl_TotCombustiveisVend")
            .Parameters.Add("@Vl_TotContasRec", SqlDbType.Decimal, 15, "Vl_TotContasRec")
            .Parameters.Add("@Vl_TotCreditos", SqlDbType.Decimal, 15, "Vl_TotCreditos")
            .Parameters.Add("@Vl_TotDebitos", SqlDbType.Decimal, 15, "Vl_TotDebitos")
            .Parameters.Add("@Vl_TotProdutosVend", SqlDbType.Decimal, 15, "Vl_TotProdutosVend")
            .Parameters.Add("@Vl_TotServicos", SqlDbType.Decimal, 15, "Vl_TotServicos")
            .Parameters.Add("@Vl_Vales", SqlDbType.Decimal, 15, "Vl_Vales")
            .Parameters.Add("@Vl_VendaCredito", SqlDbType.Decimal, 15, "Vl_VendaCredito")
            ' This column is typed BigInt in the insert but Bit in the update command. A type
            ' change for this column has to be made in both places.
            .Parameters.Add("@Ic_UniaoDeCaixa", SqlDbType.BigInt, 4, "Ic_UniaoDeCaixa")
            .Parameters.Add("@Vl_TotalEntrega", SqlDbType.Decimal, 15, "Vl_TotalEntrega")
            .Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        End With

        Return resultado
    End Function

    ''' <summary>
    ''' Returns an update command that has not been run. It has the same parameters, in the same
    ''' order and with the same source columns, as the insert, apart from the type of
    ''' Ic_UniaoDeCaixa. Which row gets changed depends entirely on the WHERE clause in
    ''' CaixaDALSQL._consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) _
        As System.Data.Common.DbCommand

        Dim strSQL As String = CaixaDALSQL._consultarSQLUpdate()

        Dim resultado As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        With resultado
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_FuncionarioControladorEstoquePv", SqlDbType.Int, 10,
                            "Cd_FuncionarioControladorEstoquePv")
            .Parameters.Add("@Cd_FuncionarioEstoquePvAnterior", SqlDbType.Int, 10, "Cd_FuncionarioEstoquePvAnterior")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Situacao", SqlDbType.Int, 10, "Cd_Situacao")
            .Parameters.Add("@Cd_TipoCaixa", SqlDbType.Int, 10, "Cd_TipoCaixa")
            .Parameters.Add("@Dt_Abertura", SqlDbType.Date, 10, "Dt_Abertura")
            .Parameters.Add("@Dt_AberturaControladorEstoquePv", SqlDbType.DateTime, 10,
                            "Dt_AberturaControladorEstoquePv")
            .Parameters.Add("@Dt_AberturaEstoquePvAnterior", SqlDbType.DateTime, 10, "Dt_AberturaEstoquePvAnterior")
            .Parameters.Add("@Dt_Fechamento", SqlDbType.Date, 10, "Dt_Fechamento")
            .Parameters.Add("@Dt_LancamentoCaixaGeral", SqlDbType.Date, 10, "Dt_LancamentoCaixaGeral")
            .Parameters.Add("@Fl_Conferido", SqlDbType.Int, 10, "Fl_Conferido")
            .Parameters.Add("@Fl_Recebimentos", SqlDbType.Int, 10, "Fl_Recebimentos")
            .Parameters.Add("@Fl_TotCombustiveisVendidos", SqlDbType.Int, 10, "Fl_TotCombustiveisVendidos")
            .Parameters.Add("@Fl_TotContasRec", SqlDbType.Int, 10, "Fl_TotContasRec")
            .Parameters.Add("@Fl_TotProdutosVend", SqlDbType.Int, 10, "Fl_TotProdutosVend")
            .Parameters.Add("@Fl_TotServicos", SqlDbType.Int, 10, "Fl_TotServicos")
            .Parameters.Add("@Fl_VendaCredito", SqlDbType.Int, 10, "Fl_VendaCredito")
            .Parameters.Add("@Hr_Abertura", SqlDbType.VarChar, 8, "Hr_Abertura")
            .Parameters.Add("@Hr_Fechamento", SqlDbType.VarChar, 8, "Hr_Fechamento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos", SqlDbType.Int, 10,
                            "No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
            .Parameters.Add("@No_ModoControleEstoqueProdutos", SqlDbType.Int, 10, "No_ModoControleEstoqueProdutos")
            .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
            .Parameters.Add("@No_SequencialControladorEstoquePv", SqlDbType.Int, 10, "No_SequencialControladorEstoquePv")
            .Parameters.Add("@No_SequencialEstoquePvAnterior", SqlDbType.Int, 10, "No_SequencialEstoquePvAnterior")
            .Parameters.Add("@Vl_AbastecimentosPendentes", SqlDbType.Decimal, 15, "Vl_AbastecimentosPendentes")
            .Parameters.Add("@Vl_Comissao", SqlDbType.Decimal, 15, "Vl_Comissao")
            .Parameters.Add("@Vl_CredOutroCaixa", SqlDbType.Decimal, 15, "Vl_CredOutroCaixa")
            .Parameters.Add("@Vl_DebOutroCaixa", SqlDbType.Decimal, 15, "Vl_DebOutroCaixa")
            .Parameters.Add("@Vl_DescontoCF", SqlDbType.Decimal, 15, "Vl_DescontoCF")
            .Parameters.Add("@Vl_Diferenca", SqlDbType.Decimal, 15, "Vl_Diferenca")
            .Parameters.Add("@Vl_FaltaSangria", SqlDbType.Decimal, 15, "Vl_FaltaSangria")
            .Parameters.Add("@Vl_OutrosCreditos", SqlDbType.Decimal, 15, "Vl_OutrosCreditos")
            .Parameters.Add("@Vl_OutrosDebitos", SqlDbType.Decimal, 15, "Vl_OutrosDebitos")
            .Parameters.Add("@Vl_Recebimentos", SqlDbType.Decimal, 15, "Vl_Recebimentos")
            .Parameters.Add("@Vl_Resultado", SqlDbType.Decimal, 15, "Vl_Resultado")
            .Parameters.Add("@Vl_SobraSangria", SqlDbType.Decimal, 15, "Vl_SobraSangria")
            .Parameters.Add("@Vl_Suprimento", SqlDbType.Decimal, 15, "Vl_Suprimento")
            .Parameters.Add("@Vl_TotCombustiveisVend", SqlDbType.Decimal, 15, "Vl_TotCombustiveisVend")
            .Parameters.Add("@Vl_TotContasRec", SqlDbType.Decimal, 15, "Vl_TotContasRec")
            .Parameters.Add("@Vl_TotCreditos", SqlDbType.Decimal, 15, "Vl_TotCreditos")
            .Parameters.Add("@Vl_TotDebitos", SqlDbType.Decimal, 15, "Vl_TotDebitos")
            .Parameters.Add("@Vl_TotProdutosVend", SqlDbType.Decimal, 15, "Vl_TotProdutosVend")
            .Parameters.Add("@Vl_TotServicos", SqlDbType.Decimal, 15, "Vl_TotServicos")
            .Parameters.Add("@Vl_Vales", SqlDbType.Decimal, 15, "Vl_Vales")
            .Parameters.Add("@Vl_VendaCredito", SqlDbType.Decimal, 15, "Vl_VendaCredito")
            ' Bit maps a true/false row value to 1 or 0. See the insert command for how this
            ' parameter is typed there.
            .Parameters.Add("@Ic_UniaoDeCaixa", SqlDbType.Bit, 5, "Ic_UniaoDeCaixa")
            .Parameters.Add("@Vl_TotalEntrega", SqlDbType.Decimal, 15, "Vl_TotalEntrega")
            .Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        End With

        Return resultado
    End Function

    ''' <summary>
    ''' Returns a delete command that has not been run. All four values come from the DataRow
    ''' columns named as source columns when an adapter runs it, not from the method arguments.
    ''' Those four columns are the ones the delete SQL can use to pick the record.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer,
                                              ByRef DtAbertura As Date, ByRef NoSequencial As Byte) _
        As System.Data.Common.DbCommand

        Dim strSQL As String = CaixaDALSQL._consultarSQLDelete()

        Dim resultado As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        With resultado
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' Unlike insert and update, Dt_Abertura is sent here as DateTime, so any time part
            ' held in the row goes to the server as is.
            .Parameters.Add("@Dt_Abertura", SqlDbType.DateTime, 10, "Dt_Abertura")
            ' No_Sequencial is sent as Int, so any value from the row column fits without
            ' overflow.
            .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
        End With

        Return resultado
    End Function

    ''' <summary>
    ''' Returns the checksum-per-record command with no parameters. Any values the SQL needs must
    ''' already be in its text or be added by the caller before it runs.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As _
            System.Data.Common.DbCommand

        Dim sqlString As String = CaixaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sqlString, DirectCast(conexao, SqlConnection))

        Return cmd

    End Function

    ''' <summary>
    ''' Same pattern for the table-level checksum command: it is built on the given connection, has
    ''' no parameters and has not been run when it is returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(
        ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlString As String = CaixaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sqlString, DirectCast(conexao, SqlConnection))

        Return cmd

    End Function

End Class
