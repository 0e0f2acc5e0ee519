' Sends SQL Server commands for caixa records through the connection held by a BancoDeDados. Two
' read methods return an open data reader, and one insert method writes a CaixaBO. Each read
' method first asks CaixaDALSQL for SELECT text built from the filter values, then attaches a
' typed parameter only for each filter that differs from its unset marker, so the placeholders in
' that text and the parameters here must agree. The insert fills a command prepared by
' _consultarComandoIncluir, turning empty property values into DBNull. Each of the three methods
' rewraps a SqlException as an ExecuteSqlException carrying the command's details.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Controlador

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' Returns a reader over the caixas matching whichever filters are set. Each optional argument
    ''' has its own unset marker: 0 for the numeric codes, Nothing (DateTime.MinValue) for dates, an
    ''' empty string for text and -1 for IcUniaoDeCaixa, so a caller cannot filter on a code of 0.
    ''' The reader is returned open on BDados.Conexao. The caller owns it and must close it, and
    ''' until then that connection cannot run another command unless it allows multiple active
    ''' result sets.
    ''' </summary>
    Private Function ICaixaDAL_Consultar(ByRef BDados As BancoDeDados,
                         Optional ByVal CdCaixa As Integer = Nothing,
                         Optional ByVal CdFuncionario As Integer = Nothing,
                         Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                         Optional ByVal CdSituacao As Byte = Nothing,
                         Optional ByVal DtAbertura As DateTime = Nothing,
                         Optional ByVal DtAberturaInicial As DateTime = Nothing,
                         Optional ByVal DtAberturaFinal As DateTime = Nothing,
                         Optional ByVal DtFechamentoInicial As DateTime = Nothing,
                         Optional ByVal DtFechamentoFinal As DateTime = Nothing,
                         Optional ByVal NmFuncionario As String = "",
                         Optional ByVal NoSequencial As Byte = Nothing,
                         Optional ByVal DsSituacao As String = "",
                         Optional ByVal IcUniaoDeCaixa As Integer = -1
                         ) As Data.Common.DbDataReader Implements ICaixaDAL._consultar


        ' The SQL text is built from the same argument values tested below, so those tests must
        ' stay in step with the places where the builder writes each placeholder. A placeholder
        ' with no matching parameter makes SQL Server reject the command.
        Dim SQLSelect As String = CaixaDALSQL._consultarSQLSelect(CdCaixa,
                   CdFuncionario, CdPessoaUsuaria, CdSituacao,
                   DtAbertura, DtAberturaInicial, DtAberturaFinal,
                   DtFechamentoInicial, DtFechamentoFinal,
                   NmFuncionario, NoSequencial, DsSituacao,
                   IcUniaoDeCaixa
                   )
        ' The command is bound to the shared connection from BDados and does not open it, so the
        ' connection must already be open when ExecuteReader runs.
        Dim SQLCmd As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        ' A code of 0 means no filter. For example, CdCaixa = 0 adds nothing, while CdCaixa = 15
        ' adds @CdCaixa as Int with value 15.
        If CdCaixa <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdFuncionario <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdSituacao and NoSequencial arrive as Byte and are sent as Int parameters, and widening
        ' from the 0–255 range cannot overflow.
        If CdSituacao <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdSituacao", SqlDbType.Int)
                .Parameters("@CdSituacao").Value = CdSituacao
            End With
        End If

        ' Nothing for a DateTime is DateTime.MinValue, so only a real date adds @DtAbertura.
        ' SqlDbType.Date carries only the date part, so any time of day in the argument is
        ' dropped.
        If DtAbertura <> Nothing Then
            With SQLCmd
                .Parameters.Add("@DtAbertura", SqlDbType.Date)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        ' A range is added only when both ends are set. With only DtAberturaInicial given and
        ' DtAberturaFinal left at MinValue, neither parameter is added. The non-short-circuit And
        ' is harmless because both comparisons have no side effects.
        If DtAberturaInicial <> Nothing And DtAberturaFinal <> Nothing Then
            With SQLCmd
                .Parameters.Add("@DtAberturaInicial", SqlDbType.Date)
                .Parameters.Add("@DtAberturaFinal", SqlDbType.Date)

                .Parameters("@DtAberturaInicial").Value = DtAberturaInicial
                .Parameters("@DtAberturaFinal").Value = DtAberturaFinal
            End With
        End If

        ' The closing-date range follows the same both-ends rule as the opening-date range above.
        If DtFechamentoInicial <> Nothing And DtFechamentoFinal <> Nothing Then
            With SQLCmd
                .Parameters.Add("@DtFechamentoInicial", SqlDbType.Date)
                .Parameters.Add("@DtFechamentoFinal", SqlDbType.Date)

                .Parameters("@DtFechamentoInicial").Value = DtFechamentoInicial
                .Parameters("@DtFechamentoFinal").Value = DtFechamentoFinal
            End With
        End If


        ' The VarChar parameter is given no size, so the provider sizes it from the value it
        ' carries.
        If NmFuncionario <> String.Empty Then
            With SQLCmd
                .Parameters.Add("@NmFuncionario", SqlDbType.VarChar)
                .Parameters("@NmFuncionario").Value = NmFuncionario
            End With
        End If

        If NoSequencial <> 0 Then
            With SQLCmd
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If


        ' Here -1 is the unset marker, so 0 is a real filter value. IcUniaoDeCaixa = 0 adds the
        ' parameter with value 0, while the default -1 adds nothing.
        If IcUniaoDeCaixa <> -1 Then
            With SQLCmd
                .Parameters.Add("@IcUniaoDeCaixa", SqlDbType.Int)
                .Parameters("@IcUniaoDeCaixa").Value = IcUniaoDeCaixa
            End With
        End If

        ' ExecuteReader runs with default behaviour, so closing the reader leaves the connection
        ' open for BDados to reuse.
        Try
            Dim objResult As SqlClient.SqlDataReader
            objResult = SQLCmd.ExecuteReader

            Return objResult

        Catch sqlEx As System.Data.SqlClient.SqlException
            ' A SQL error is rewrapped with a message that ParaString.MergeSqlEParametro builds
            ' from the command and the error. The original SqlException is passed alongside it.
            Throw (New ExecuteSqlException(
                ParaString.MergeSqlEParametro(SQLCmd, sqlEx),
                sqlEx))

        Catch ex As Exception
            ' Any other exception propagates to the caller with its type unchanged.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the SELECT that CaixaDALSQL._obterSQLSelect builds from four values and returns an open
    ''' reader that the caller must close. No argument is optional, yet a value equal to 0 or to the
    ''' default date still leaves its parameter out, just as in _consultar.
    ''' </summary>
    Private Function ICaixaDAL_Obter(ByRef BDados As Comum.BancoDeDados,
                                     ByVal CdFuncionario As Integer,
                                     ByVal CdPessoaUsuaria As Integer,
                                     ByVal DtAbertura As Date,
                                     ByVal NoSequencial As Byte) As Data.Common.DbDataReader Implements ICaixaDAL._obter

        Dim SQLSelect As String
        ' As in _consultar, the parameter tests below must match the placeholders this text
        ' contains for the same inputs.
        SQLSelect = CaixaDALSQL._obterSQLSelect(CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)
        Dim SQLCmd As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        If CdFuncionario <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtAbertura <> Nothing Then
            With SQLCmd
                .Parameters.Add("@DtAbertura", SqlDbType.Date)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        ' For a Byte, Nothing is 0, so this test behaves exactly like NoSequencial <> 0, and
        ' sequence 0 never becomes a parameter.
        If NoSequencial <> Nothing Then
            With SQLCmd
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        ' Reader ownership and error wrapping are the same as in _consultar.
        Try
            Dim objResult As SqlClient.SqlDataReader
            objResult = SQLCmd.ExecuteReader

            Return objResult
        Catch sqlEx As System.Data.SqlClient.SqlException
            Throw (New ExecuteSqlException(
                ParaString.MergeSqlEParametro(SQLCmd, sqlEx),
                sqlEx))
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts the CaixaBO through a command prepared by _consultarComandoIncluir, assigning each
    ''' of its named parameters before running it. Two emptiness tests are used. Properties compared
    ''' with Nothing send DBNull when they equal their type's default, such as 0 or MinValue.
    ''' Properties checked with IsDBNull send DBNull only when they hold DBNull.Value itself, and
    ''' any other value, zero included, is written as is.
    ''' </summary>
    Private Sub ICaixaDAL_Incluir(ByRef BDados As Comum.BancoDeDados, ByVal CaixaBO As CaixaBO) Implements ICaixaDAL._incluir

        Dim DbCmd As Data.Common.DbCommand
        ' The command arrives with its parameters already created. Every name assigned below must
        ' already exist in its collection for the lookup by name to succeed.
        DbCmd = _consultarComandoIncluir(BDados.Conexao)

        With CaixaBO
            ' If CdCaixa holds DBNull.Value, the column gets NULL. If it holds 0, then 0 is
            ' written, because IsDBNull does not treat zero as empty.
            If Not IsDBNull(.CdCaixa) Then
                DbCmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                DbCmd.Parameters("@Cd_Caixa").Value = DBNull.Value
            End If


            ' This property is tested against Nothing, so a CdFuncionario equal to its default,
            ' such as 0, is written as NULL rather than 0.
            If .CdFuncionario <> Nothing Then
                DbCmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                DbCmd.Parameters("@Cd_Funcionario").Value = DBNull.Value
            End If

            If Not IsDBNull(.CdFuncionarioControladorEstoquePv) Then
                DbCmd.Parameters("@Cd_FuncionarioControladorEstoquePv").Value = .CdFuncionarioControladorEstoquePv
            Else
                DbCmd.Parameters("@Cd_FuncionarioControladorEstoquePv").Value = DBNull.Value
            End If

            If Not IsDBNull(.CdFuncionarioEstoquePvAnterior) Then
                DbCmd.Parameters("@Cd_FuncionarioEstoquePvAnterior").Value = .CdFuncionarioEstoquePvAnterior
            Else
                DbCmd.Parameters("@Cd_FuncionarioEstoquePvAnterior").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> Nothing Then
                DbCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                DbCmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If Not IsDBNull(.CdSituacao) Then
                DbCmd.Parameters("@Cd_Situacao").Value = .CdSituacao
            Else
                DbCmd.Parameters("@Cd_Situacao").Value = DBNull.Value
            End If

            If .CdTipoCaixa <> Nothing Then
                DbCmd.Parameters("@Cd_TipoCaixa").Value = .CdTipoCaixa
            Else
                DbCmd.Parameters("@Cd_TipoCaixa").Value = DBNull.Value
            End If

            ' A DtAbertura left at its default value is stored as NULL instead of that default
            ' date.
            If .DtAbertura <> Nothing Then
                DbCmd.Parameters("@Dt_Abertura").Value = .DtAbertura
            Else
                DbCmd.Parameters("@Dt_Abertura").Value = DBNull.Value
            End If

            If .DtAberturaControladorEstoquePv <> Nothing Then
                DbCmd.Parameters("@Dt_AberturaControladorEstoquePv").Value = .DtAberturaControladorEstoquePv
            Else
                DbCmd.Parameters("@Dt_AberturaControladorEstoquePv").Value = DBNull.Value
            End If

            If .DtAberturaEstoquePvAnterior <> Nothing Then
                DbCmd.Parameters("@Dt_AberturaEstoquePvAnterior").Value = .DtAberturaEstoquePvAnterior
            Else
                DbCmd.Parameters("@Dt_AberturaEstoquePvAnterior").Value = DBNull.Value
            End If

            ' DtFechamento at its default value is sent as NULL, so inserting a caixa without a
            ' closing date leaves that column empty.
            If .DtFechamento <> Nothing Then
                DbCmd.Parameters("@Dt_Fechamento").Value = .DtFechamento
            Else
                DbCmd.Parameters("@Dt_Fechamento").Value = DBNull.Value
            End If

            If .DtLancamentoCaixaGeral <> Nothing Then
                DbCmd.Parameters("@Dt_LancamentoCaixaGeral").Value = .DtLancamentoCaixaGeral
            Else
                DbCmd.Parameters("@Dt_LancamentoCaixaGeral").Value = DBNull.Value
            End If

            ' The Fl_ and Vl_ values from here on use IsDBNull, so a zero amount or flag is stored
            ' as given rather than as NULL.
            If Not IsDBNull(.FlConferido) Then
                DbCmd.Parameters("@Fl_Conferido").Value = .FlConferido
            Else
                DbCmd.Parameters("@Fl_Conferido").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlRecebimentos) Then
                DbCmd.Parameters("@Fl_Recebimentos").Value = .FlRecebimentos
            Else
                DbCmd.Parameters("@Fl_Recebimentos").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlTotCombustiveisVendidos) Then
                DbCmd.Parameters("@Fl_TotCombustiveisVendidos").Value = .FlTotCombustiveisVendidos
            Else
                DbCmd.Parameters("@Fl_TotCombustiveisVendidos").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlTotContasRec) Then
                DbCmd.Parameters("@Fl_TotContasRec").Value = .FlTotContasRec
            Else
                DbCmd.Parameters("@Fl_TotContasRec").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlTotProdutosVend) Then
                DbCmd.Parameters("@Fl_TotProdutosVend").Value = .FlTotProdutosVend
            Else
                DbCmd.Parameters("@Fl_TotProdutosVend").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlTotServicos) Then
                DbCmd.Parameters("@Fl_TotServicos").Value = .FlTotServicos
            Else
                DbCmd.Parameters("@Fl_TotServicos").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlVendaCredito) Then
                DbCmd.Parameters("@Fl_VendaCredito").Value = .FlVendaCredito
            Else
                DbCmd.Parameters("@Fl_VendaCredito").Value = DBNull.Value
            End If

            ' HrAbertura and HrFechamento are tested with IsNot, which works only on reference or
            ' nullable types. A null reference becomes NULL.
            If .HrAbertura IsNot Nothing Then
                DbCmd.Parameters("@Hr_Abertura").Value = .HrAbertura
            Else
                DbCmd.Parameters("@Hr_Abertura").Value = DBNull.Value
            End If

            If .HrFechamento IsNot Nothing Then
                DbCmd.Parameters("@Hr_Fechamento").Value = .HrFechamento
            Else
                DbCmd.Parameters("@Hr_Fechamento").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                DbCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                DbCmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoModoCalculoDinheiroNoCaixaVendasRecebimentos) Then
                DbCmd.Parameters("@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos").Value = .NoModoCalculoDinheiroNoCaixaVendasRecebimentos
            Else
                DbCmd.Parameters("@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoModoControleEstoqueProdutos) Then
                DbCmd.Parameters("@No_ModoControleEstoqueProdutos").Value = .NoModoControleEstoqueProdutos
            Else
                DbCmd.Parameters("@No_ModoControleEstoqueProdutos").Value = DBNull.Value
            End If

            ' NoSequencial uses the Nothing test, so sequence 0 is stored as NULL. This matches
            ' the read methods, which also treat 0 as unset.
            If .NoSequencial <> Nothing Then
                DbCmd.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                DbCmd.Parameters("@No_Sequencial").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoSequencialControladorEstoquePv) Then
                DbCmd.Parameters("@No_SequencialControladorEstoquePv").Value = .NoSequencialControladorEstoquePv
            Else
                DbCmd.Parameters("@No_SequencialControladorEstoquePv").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoSequencialEstoquePvAnterior) Then
                DbCmd.Parameters("@No_SequencialEstoquePvAnterior").Value = .NoSequencialEstoquePvAnterior
            Else
                DbCmd.Parameters("@No_SequencialEstoquePvAnterior").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlAbastecimentosPendentes) Then
                DbCmd.Parameters("@Vl_AbastecimentosPendentes").Value = .VlAbastecimentosPendentes
            Else
                DbCmd.Parameters("@Vl_AbastecimentosPendentes").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlComissao) Then
                DbCmd.Parameters("@Vl_Comissao").Value = .VlComissao
            Else
                DbCmd.Parameters("@Vl_Comissao").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlCredOutroCaixa) Then
                DbCmd.Parameters("@Vl_CredOutroCaixa").Value = .VlCredOutroCaixa
            Else
                DbCmd.Parameters("@Vl_CredOutroCaixa").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlDebOutroCaixa) Then
                DbCmd.Parameters("@Vl_DebOutroCaixa").Value = .VlDebOutroCaixa
            Else
                DbCmd.Parameters("@Vl_DebOutroCaixa").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlDescontoCF) Then
                DbCmd.Parameters("@Vl_DescontoCF").Value = .VlDescontoCF
            Else
                DbCmd.Parameters("@Vl_DescontoCF").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlDiferenca) Then
                DbCmd.Parameters("@Vl_Diferenca").Value = .VlDiferenca
            Else
                DbCmd.Parameters("@Vl_Diferenca").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlFaltaSangria) Then
                DbCmd.Parameters("@Vl_FaltaSangria").Value = .VlFaltaSangria
            Else
                DbCmd.Parameters("@Vl_FaltaSangria").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlOutrosCreditos) Then
                DbCmd.Parameters("@Vl_OutrosCreditos").Value = .VlOutrosCreditos
            Else
                DbCmd.Parameters("@Vl_OutrosCreditos").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlOutrosDebitos) Then
                DbCmd.Parameters("@Vl_OutrosDebitos").Value = .VlOutrosDebitos
            Else
                DbCmd.Parameters("@Vl_OutrosDebitos").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlRecebimentos) Then
                DbCmd.Parameters("@Vl_Recebimentos").Value = .VlRecebimentos
            Else
                DbCmd.Parameters("@Vl_Recebimentos").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlResultado) Then
                DbCmd.Parameters("@Vl_Resultado").Value = .VlResultado
            Else
                DbCmd.Parameters("@Vl_Resultado").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlSobraSangria) Then
                DbCmd.Parameters("@Vl_SobraSangria").Value = .VlSobraSangria
            Else
                DbCmd.Parameters("@Vl_SobraSangria").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlSuprimento) Then
                DbCmd.Parameters("@Vl_Suprimento").Value = .VlSuprimento
            Else
                DbCmd.Parameters("@Vl_Suprimento").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotCombustiveisVend) Then
                DbCmd.Parameters("@Vl_TotCombustiveisVend").Value = .VlTotCombustiveisVend
            Else
                DbCmd.Parameters("@Vl_TotCombustiveisVend").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotContasRec) Then
                DbCmd.Parameters("@Vl_TotContasRec").Value = .VlTotContasRec
            Else
                DbCmd.Parameters("@Vl_TotContasRec").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotCreditos) Then
                DbCmd.Parameters("@Vl_TotCreditos").Value = .VlTotCreditos
            Else
                DbCmd.Parameters("@Vl_TotCreditos").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotDebitos) Then
                DbCmd.Parameters("@Vl_TotDebitos").Value = .VlTotDebitos
            Else
                DbCmd.Parameters("@Vl_TotDebitos").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotProdutosVend) Then
                DbCmd.Parameters("@Vl_TotProdutosVend").Value = .VlTotProdutosVend
            Else
                DbCmd.Parameters("@Vl_TotProdutosVend").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotServicos) Then
                DbCmd.Parameters("@Vl_TotServicos").Value = .VlTotServicos
            Else
                DbCmd.Parameters("@Vl_TotServicos").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlVales) Then
                DbCmd.Parameters("@Vl_Vales").Value = .VlVales
            Else
                DbCmd.Parameters("@Vl_Vales").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlVendaCredito) Then
                DbCmd.Parameters("@Vl_VendaCredito").Value = .VlVendaCredito
            Else
                DbCmd.Parameters("@Vl_VendaCredito").Value = DBNull.Value
            End If

            ' The read methods use -1 to mean no filter on this field, but here any value other
            ' than DBNull.Value, -1 included, is written as given.
            If Not IsDBNull(.IcUniaoDeCaixa) Then
                DbCmd.Parameters("@Ic_UniaoDeCaixa").Value = .IcUniaoDeCaixa
            Else
                DbCmd.Parameters("@Ic_UniaoDeCaixa").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlTotalEntrega) Then
                DbCmd.Parameters("@Vl_TotalEntrega").Value = .VlTotalEntrega
            Else
                DbCmd.Parameters("@Vl_TotalEntrega").Value = DBNull.Value
            End If

            ' CdFolhaDePagamento uses the Nothing test, so its default value is stored as NULL.
            If .CdFolhaDePagamento <> Nothing Then
                DbCmd.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
            Else
                DbCmd.Parameters("@Cd_FolhaDePagamento").Value = DBNull.Value
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded. A failed insert surfaces only
        ' as an exception, wrapped the same way as in the read methods.
        Try
            DbCmd.ExecuteNonQuery()

        Catch sqlEx As System.Data.SqlClient.SqlException
            Throw (New ExecuteSqlException(
                ParaString.MergeSqlEParametro(DbCmd, sqlEx),
                sqlEx))

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
