' Builds the SQL text that the Caixa data layer runs: one batch that issues the next Caixa code, a
' filtered listing query, and three narrower queries on the same four keys. Each function starts a
' fresh StringBuilder, so calls share no state. Filters are added one block at a time, and a local
' flag decides whether each condition opens the WHERE clause or continues it with And. Apart from
' the situation list, filter values never enter the text; each emitted condition names an
' @parameter that the caller must bind under exactly that name, and only for the conditions that
' were emitted.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Partial Friend Class CaixaDALSQL

    ''' <summary>
    ''' Returns a two-statement batch, so the caller must execute it as one command and read the
    ''' first result set. The SELECT runs before the UPDATE, so the value returned is the sequence
    ''' as it stood before this call's increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim builder As New StringBuilder
        ' The new code is built as text: the sequence and Parametro.No_BD are joined as decimal
        ' strings, and the result is converted back to integer. For example, 57 and 3 give '573'
        ' and then 573. If the joined digits exceed the integer range, Convert raises a conversion
        ' error in SQL Server. Listing two tables with no join condition crosses them, so one row
        ' comes back per Parametro row.
        builder.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        builder.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        builder.AppendLine("WHERE  Nm_Atributo = 'Cd_Caixa'")

        ' Moves the same sequencer row one step forward, so the next call's SELECT sees a value
        ' one higher.
        builder.AppendLine("UPDATE SequenciadorGeral ")
        builder.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        builder.AppendLine("WHERE  Nm_Atributo = 'Cd_Caixa'")

        Return builder.ToString
    End Function

    ''' <summary>
    ''' Each optional argument holds a sentinel that means no filter: 0 for the codes, Nothing for
    ''' the dates and an empty string for the texts. IcUniaoDeCaixa uses -1 so that 0 can still be
    ''' used as a real filter value. The two date ranges apply only when both of their ends are
    ''' given.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCaixa As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdSituacao As Byte = 0, Optional DtAbertura As Date = Nothing, Optional DtAberturaInicial As Date = Nothing, Optional DtAberturaFinal As Date = Nothing, Optional DtFechamentoInicial As Date = Nothing, Optional DtFechamentoFinal As Date = Nothing, Optional NmFuncionario As String = "", Optional NoSequencial As Byte = 0, Optional DsSituacao As String = "", Optional IcUniaoDeCaixa As Integer = -1) As String
        Dim builder As New StringBuilder
        builder.AppendLine("SELECT ")
        builder.AppendLine("       Caixa.Cd_Caixa,")
        builder.AppendLine("       Caixa.Cd_Funcionario,")
        builder.AppendLine("       Caixa.Cd_FuncionarioControladorEstoquePv,")
        builder.AppendLine("       Caixa.Cd_FuncionarioEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Cd_PessoaUsuaria,")
        builder.AppendLine("       Caixa.Cd_Situacao,")
        builder.AppendLine("       Caixa.Cd_TipoCaixa,")
        builder.AppendLine("       Caixa.Dt_Abertura,")
        builder.AppendLine("       Caixa.Dt_AberturaControladorEstoquePv,")
        builder.AppendLine("       Caixa.Dt_AberturaEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Dt_Fechamento,")
        builder.AppendLine("       Caixa.Dt_LancamentoCaixaGeral,")
        builder.AppendLine("       Caixa.Fl_Conferido,")
        builder.AppendLine("       Caixa.Fl_Recebimentos,")
        builder.AppendLine("       Caixa.Fl_TotCombustiveisVendidos,")
        builder.AppendLine("       Caixa.Fl_TotContasRec,")
        builder.AppendLine("       Caixa.Fl_TotProdutosVend,")
        builder.AppendLine("       Caixa.Fl_TotServicos,")
        builder.AppendLine("       Caixa.Fl_VendaCredito,")
        builder.AppendLine("       Caixa.Hr_Abertura,")
        builder.AppendLine("       Caixa.Hr_Fechamento,")
        builder.AppendLine("       Caixa.Ic_Sincronizado,")
        builder.AppendLine("       Caixa.No_ModoControleEstoqueProdutos,")
        builder.AppendLine("       Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos,")
        builder.AppendLine("       Caixa.No_Sequencial,")
        builder.AppendLine("       Caixa.No_SequencialControladorEstoquePv,")
        builder.AppendLine("       Caixa.No_SequencialEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Vl_AbastecimentosPendentes,")
        builder.AppendLine("       Caixa.Vl_Comissao,")
        builder.AppendLine("       Caixa.Vl_CredOutroCaixa,")
        builder.AppendLine("       Caixa.Vl_DebOutroCaixa,")
        builder.AppendLine("       Caixa.Vl_DescontoCF,")
        builder.AppendLine("       Caixa.Vl_Diferenca,")
        builder.AppendLine("       Caixa.Vl_FaltaSangria,")
        builder.AppendLine("       Caixa.Vl_OutrosCreditos,")
        builder.AppendLine("       Caixa.Vl_OutrosDebitos,")
        builder.AppendLine("       Caixa.Vl_Recebimentos,")
        builder.AppendLine("       Caixa.Vl_Resultado,")
        builder.AppendLine("       Caixa.Vl_SobraSangria,")
        builder.AppendLine("       Caixa.Vl_Suprimento,")
        builder.AppendLine("       Caixa.Vl_TotCombustiveisVend,")
        builder.AppendLine("       Caixa.Vl_TotContasRec,")
        builder.AppendLine("       Caixa.Vl_TotCreditos,")
        builder.AppendLine("       Caixa.Vl_TotDebitos,")
        builder.AppendLine("       Caixa.Vl_TotProdutosVend,")
        builder.AppendLine("       Caixa.Vl_TotServicos,")
        builder.AppendLine("       Caixa.Vl_Vales,")
        builder.AppendLine("       Caixa.Vl_VendaCredito,")
        builder.AppendLine("       Caixa.Ic_UniaoDeCaixa,")
        builder.AppendLine("       Caixa.Vl_TotalEntrega,")
        builder.AppendLine("       Caixa.Cd_FolhaDePagamento,")
        ' Vl_AjusteSangria adds two correlated sums, and IsNull turns an empty set into 0 on each
        ' side. Example: Sangria rows with (conferência 100, sangria 90) and (50, 55) give 10 +
        ' (-5) = 5; an unregistered withdrawal of 20 then makes the total 25.
        builder.AppendLine("       (SELECT IsNull(SUM(Vl_ConferenciaDeSangria - Vl_Sangria),0) FROM Sangria WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And Sangria.Cd_Caixa = Caixa.Cd_Caixa) +")
        builder.AppendLine("       (SELECT IsNull(SUM(Vl_Sangria),0) FROM SangriaNaoRegistrada WHERE SangriaNaoRegistrada.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And SangriaNaoRegistrada.Cd_Caixa = Caixa.Cd_Caixa) As Vl_AjusteSangria,")
        ' Style 103 formats the opening date as day/month/year inside the descriptive label. The
        ' time part is dropped.
        builder.AppendLine("       'ABERTO DIA: ' + Convert(Varchar,Caixa.Dt_Abertura,103) + ' - COD: ' + Convert(Varchar,Caixa.Cd_Caixa) + ' - SEQ: ' + Convert(Varchar,Caixa.No_Sequencial) As Ds_Caixa,")
        builder.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        builder.AppendLine("       FuncionarioControladorEstoquePv.Nm_Pessoa As Nm_FuncionarioControladorEstoquePv,")
        builder.AppendLine("       FuncionarioEstoquePvAnterior.Nm_Pessoa As Nm_FuncionarioEstoquePvAnterior,")
        ' Only situation codes 1 to 4 get a label; any other value, including NULL, yields an
        ' empty string.
        builder.AppendLine("       Case Cd_Situacao When 1 Then 'SITUAÇÃO ABERTO' When 2 Then 'SITUAÇÃO ENCERRADO' When 3 Then 'SITUAÇÃO FECHADO' When 4 Then 'SITUAÇÃO CONFERIDO' Else '' End As Ds_Situacao,")
        builder.AppendLine("       TipoCaixa.Nm_TipoCaixa,")
        ' BINARY_CHECKSUM(*) covers the columns of every table in the FROM clause, joined tables
        ' included. _obterNoCheckSumSQLSelect repeats the same FROM and joins, so for the same row
        ' both functions produce comparable values.
        builder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        builder.AppendLine("FROM   Caixa")
        ' LEFT JOINs keep a Caixa row even when the employee, stock controller or register type is
        ' missing. In that case the joined name columns come back NULL.
        builder.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        builder.AppendLine("       LEFT JOIN Pessoa As FuncionarioControladorEstoquePv On FuncionarioControladorEstoquePv.Cd_Pessoa = Caixa.Cd_FuncionarioControladorEstoquePv")
        builder.AppendLine("       LEFT JOIN Pessoa As FuncionarioEstoquePvAnterior On FuncionarioEstoquePvAnterior.Cd_Pessoa = Caixa.Cd_FuncionarioEstoquePvAnterior")
        builder.AppendLine("       LEFT JOIN TipoCaixa On TipoCaixa.Cd_TipoCaixa = Caixa.Cd_TipoCaixa")

        ' A Boolean defaults to False, so the first filter that applies writes WHERE and every
        ' later one writes And. The order of the blocks changes only the order of the conditions,
        ' not the rows returned.
        Dim primeiraClausula As [Boolean]

        If CdCaixa <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_Caixa=@CdCaixa")
        End If

        If CdFuncionario <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdSituacao <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_Situacao=@CdSituacao")
        End If

        ' A Date set to Nothing equals Date.MinValue, which is why that value means no filter.
        ' Convert(Date, ...) drops the stored time, so any row opened on the given day matches.
        If DtAbertura <> Nothing Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Convert(Date,Caixa.Dt_Abertura)=@DtAbertura")
        End If

        ' Both ends must be set; if only one is given, the range is skipped without any error.
        ' BETWEEN includes both ends, and the comparison uses only the date part of the opening.
        If DtAberturaInicial <> Nothing And DtAberturaFinal <> Nothing Then
            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Convert(Date,Caixa.Dt_Abertura) Between @DtAberturaInicial AND @DtAberturaFinal")
        End If

        ' Unlike the opening range, Dt_Fechamento is compared with its time part. A final bound at
        ' midnight therefore leaves out closings later that same day.
        If DtFechamentoInicial <> Nothing And DtFechamentoFinal <> Nothing Then
            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Dt_Fechamento Between @DtFechamentoInicial AND @DtFechamentoFinal")
        End If

        ' Like treats % and _ in the bound value as wildcards, so the caller decides between a
        ' partial and an exact match by what the parameter contains.
        If NmFuncionario <> String.Empty Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Pessoa.Nm_Pessoa Like @NmFuncionario")
        End If

        ' NoSequencial is a Byte, so only sequence numbers from 1 to 255 can be used as a filter.
        If NoSequencial <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.No_Sequencial=@NoSequencial")
        End If

        ' Any value other than -1 is bound as @IcUniaoDeCaixa, including 0.
        If Not IcUniaoDeCaixa = -1 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Ic_UniaoDeCaixa=@IcUniaoDeCaixa")
        End If

        ' The situation list goes into the SQL text itself rather than through a parameter, so it
        ' is rebuilt from parsed integers first.
        If DsSituacao <> String.Empty Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            ' Append is used instead of AppendLine so the list stays on the same line as In. The
            ' empty AppendLine that follows ends that line before Order By.
            builder.Append("Caixa.Cd_Situacao In ").Append(_listaDeCodigosSQL(DsSituacao))
            builder.AppendLine("")
        End If

        ' Rows are sorted by opening day only. Registers opened on the same day come back in no
        ' guaranteed order.
        builder.AppendLine("Order By Convert(Date,Caixa.Dt_Abertura) Desc")

        Return builder.ToString
    End Function

    ''' <summary>
    ''' Turns text such as " ('1', 3) " into "(1,3)". It removes one pair of outer parentheses,
    ''' splits on commas, strips the quotes and spaces around each item, and parses each item as an
    ''' invariant-culture integer. Any item that is not an integer, including an empty one from ""
    ''' or "1,,2", raises ArgumentException, and no SQL is returned.
    ''' </summary>
    Private Shared Function _listaDeCodigosSQL(ByVal lista As String) As String
        ' Trimming first lets the parenthesis check see the real first and last characters.
        Dim texto As String = lista.Trim()
        ' The parentheses are stripped only when both are present, and only one pair. "((1))"
        ' therefore leaves "(1)" to be split, and parsing then fails.
        If texto.StartsWith("(") AndAlso texto.EndsWith(")") Then
            texto = texto.Substring(1, texto.Length - 2)
        End If
        Dim codigos As New List(Of String)
        For Each item As String In texto.Split(","c)
            Dim valor As Integer
            ' NumberStyles.Integer accepts surrounding whitespace and a leading sign. Trimming the
            ' quote character lets quoted lists such as '1','2' parse.
            If Not Integer.TryParse(item.Trim().Trim("'"c), NumberStyles.Integer, CultureInfo.InvariantCulture, valor) Then
                Throw New ArgumentException("Lista de situações inválida.", "DsSituacao")
            End If
            ' The parsed value is written back in canonical form, so "+5" becomes "5" and "007"
            ' becomes "7". Only digits and a leading minus reach the SQL text.
            codigos.Add(valor.ToString(CultureInfo.InvariantCulture))
        Next
        ' The codes are joined without spaces inside new parentheses, ready to follow In.
        Return "(" & String.Join(",", codigos) & ")"
    End Function

    ''' <summary>
    ''' Uses the same column list and joins as _consultarSQLSelect, but filters only on employee,
    ''' user person, opening day and sequence, and has no Order By. The ByRef arguments are only
    ''' read. When all four are at their sentinels, no WHERE is written and every Caixa row is
    ''' selected.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFuncionario As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As String
        Dim builder As New StringBuilder
        builder.AppendLine("SELECT ")
        builder.AppendLine("       Caixa.Cd_Caixa,")
        builder.AppendLine("       Caixa.Cd_Funcionario,")
        builder.AppendLine("       Caixa.Cd_FuncionarioControladorEstoquePv,")
        builder.AppendLine("       Caixa.Cd_FuncionarioEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Cd_PessoaUsuaria,")
        builder.AppendLine("       Caixa.Cd_Situacao,")
        builder.AppendLine("       Caixa.Cd_TipoCaixa,")
        builder.AppendLine("       Caixa.Dt_Abertura,")
        builder.AppendLine("       Caixa.Dt_AberturaControladorEstoquePv,")
        builder.AppendLine("       Caixa.Dt_AberturaEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Dt_Fechamento,")
        builder.AppendLine("       Caixa.Dt_LancamentoCaixaGeral,")
        builder.AppendLine("       Caixa.Fl_Conferido,")
        builder.AppendLine("       Caixa.Fl_Recebimentos,")
        builder.AppendLine("       Caixa.Fl_TotCombustiveisVendidos,")
        builder.AppendLine("       Caixa.Fl_TotContasRec,")
        builder.AppendLine("       Caixa.Fl_TotProdutosVend,")
        builder.AppendLine("       Caixa.Fl_TotServicos,")
        builder.AppendLine("       Caixa.Fl_VendaCredito,")
        builder.AppendLine("       Caixa.Hr_Abertura,")
        builder.AppendLine("       Caixa.Hr_Fechamento,")
        builder.AppendLine("       Caixa.Ic_Sincronizado,")
        builder.AppendLine("       Caixa.No_ModoControleEstoqueProdutos,")
        builder.AppendLine("       Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos,")
        builder.AppendLine("       Caixa.No_Sequencial,")
        builder.AppendLine("       Caixa.No_SequencialControladorEstoquePv,")
        builder.AppendLine("       Caixa.No_SequencialEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Vl_AbastecimentosPendentes,")
        builder.AppendLine("       Caixa.Vl_Comissao,")
        builder.AppendLine("       Caixa.Vl_CredOutroCaixa,")
        builder.AppendLine("       Caixa.Vl_DebOutroCaixa,")
        builder.AppendLine("       Caixa.Vl_DescontoCF,")
        builder.AppendLine("       Caixa.Vl_Diferenca,")
        builder.AppendLine("       Caixa.Vl_FaltaSangria,")
        builder.AppendLine("       Caixa.Vl_OutrosCreditos,")
        builder.AppendLine("       Caixa.Vl_OutrosDebitos,")
        builder.AppendLine("       Caixa.Vl_Recebimentos,")
        builder.AppendLine("       Caixa.Vl_Resultado,")
        builder.AppendLine("       Caixa.Vl_SobraSangria,")
        builder.AppendLine("       Caixa.Vl_Suprimento,")
        builder.AppendLine("       Caixa.Vl_TotCombustiveisVend,")
        builder.AppendLine("       Caixa.Vl_TotContasRec,")
        builder.AppendLine("       Caixa.Vl_TotCreditos,")
        builder.AppendLine("       Caixa.Vl_TotDebitos,")
        builder.AppendLine("       Caixa.Vl_TotProdutosVend,")
        builder.AppendLine("       Caixa.Vl_TotServicos,")
        builder.AppendLine("       Caixa.Vl_Vales,")
        builder.AppendLine("       Caixa.Vl_VendaCredito,")
        builder.AppendLine("       Caixa.Ic_UniaoDeCaixa,")
        builder.AppendLine("       Caixa.Vl_TotalEntrega,")
        builder.AppendLine("       Caixa.Cd_FolhaDePagamento,")
        builder.AppendLine("       (SELECT IsNull(SUM(Vl_ConferenciaDeSangria - Vl_Sangria),0) FROM Sangria WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And Sangria.Cd_Caixa = Caixa.Cd_Caixa) +")
        builder.AppendLine("       (SELECT IsNull(SUM(Vl_Sangria),0) FROM SangriaNaoRegistrada WHERE SangriaNaoRegistrada.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And SangriaNaoRegistrada.Cd_Caixa = Caixa.Cd_Caixa) As Vl_AjusteSangria,")
        builder.AppendLine("       'ABERTO DIA: ' + Convert(Varchar,Caixa.Dt_Abertura,103) + ' - COD: ' + Convert(Varchar,Caixa.Cd_Caixa) + ' - SEQ: ' + Convert(Varchar,Caixa.No_Sequencial) As Ds_Caixa,")
        builder.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        builder.AppendLine("       FuncionarioControladorEstoquePv.Nm_Pessoa As Nm_FuncionarioControladorEstoquePv,")
        builder.AppendLine("       FuncionarioEstoquePvAnterior.Nm_Pessoa As Nm_FuncionarioEstoquePvAnterior,")
        builder.AppendLine("       Case Cd_Situacao When 1 Then 'SITUAÇÃO ABERTO' When 2 Then 'SITUAÇÃO ENCERRADO' When 3 Then 'SITUAÇÃO FECHADO' When 4 Then 'SITUAÇÃO CONFERIDO' Else '' End As Ds_Situacao,")
        builder.AppendLine("       TipoCaixa.Nm_TipoCaixa,")
        builder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        builder.AppendLine("FROM   Caixa")
        builder.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        builder.AppendLine("       LEFT JOIN Pessoa As FuncionarioControladorEstoquePv On FuncionarioControladorEstoquePv.Cd_Pessoa = Caixa.Cd_FuncionarioControladorEstoquePv")
        builder.AppendLine("       LEFT JOIN Pessoa As FuncionarioEstoquePvAnterior On FuncionarioEstoquePvAnterior.Cd_Pessoa = Caixa.Cd_FuncionarioEstoquePvAnterior")
        builder.AppendLine("       LEFT JOIN TipoCaixa On TipoCaixa.Cd_TipoCaixa = Caixa.Cd_TipoCaixa")

        Dim primeiraClausula As [Boolean]

        ' The same WHERE/And toggle as in _consultarSQLSelect, restricted to the four lookup keys.
        If CdFuncionario <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtAbertura <> Nothing Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            ' As in the listing query, the opening is compared by date part only, so the time of
            ' day does not matter here.
            builder.AppendLine("Convert(Date,Caixa.Dt_Abertura)=@DtAbertura")
        End If

        If NoSequencial <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.No_Sequencial=@NoSequencial")
        End If

        Return builder.ToString
    End Function

    ''' <summary>
    ''' Reads only Caixa columns, with no joins, no computed adjustment, label or situation text,
    ''' and no checksum. Cd_PessoaUsuaria comes first here, so code that reads columns by position
    ''' sees a different order than in the other selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFuncionario As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As String
        Dim builder As New StringBuilder
        builder.AppendLine("SELECT ")
        builder.AppendLine("       Caixa.Cd_PessoaUsuaria,")
        builder.AppendLine("       Caixa.Cd_Caixa,")
        builder.AppendLine("       Caixa.Cd_Funcionario,")
        builder.AppendLine("       Caixa.Cd_FuncionarioControladorEstoquePv,")
        builder.AppendLine("       Caixa.Cd_FuncionarioEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Cd_Situacao,")
        builder.AppendLine("       Caixa.Cd_TipoCaixa,")
        builder.AppendLine("       Caixa.Dt_Abertura,")
        builder.AppendLine("       Caixa.Dt_AberturaControladorEstoquePv,")
        builder.AppendLine("       Caixa.Dt_AberturaEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Dt_Fechamento,")
        builder.AppendLine("       Caixa.Dt_LancamentoCaixaGeral,")
        builder.AppendLine("       Caixa.Fl_Conferido,")
        builder.AppendLine("       Caixa.Fl_Recebimentos,")
        builder.AppendLine("       Caixa.Fl_TotCombustiveisVendidos,")
        builder.AppendLine("       Caixa.Fl_TotContasRec,")
        builder.AppendLine("       Caixa.Fl_TotProdutosVend,")
        builder.AppendLine("       Caixa.Fl_TotServicos,")
        builder.AppendLine("       Caixa.Fl_VendaCredito,")
        builder.AppendLine("       Caixa.Hr_Abertura,")
        builder.AppendLine("       Caixa.Hr_Fechamento,")
        builder.AppendLine("       Caixa.Ic_Sincronizado,")
        builder.AppendLine("       Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos,")
        builder.AppendLine("       Caixa.No_ModoControleEstoqueProdutos,")
        builder.AppendLine("       Caixa.No_Sequencial,")
        builder.AppendLine("       Caixa.No_SequencialControladorEstoquePv,")
        builder.AppendLine("       Caixa.No_SequencialEstoquePvAnterior,")
        builder.AppendLine("       Caixa.Vl_AbastecimentosPendentes,")
        builder.AppendLine("       Caixa.Vl_Comissao,")
        builder.AppendLine("       Caixa.Vl_CredOutroCaixa,")
        builder.AppendLine("       Caixa.Vl_DebOutroCaixa,")
        builder.AppendLine("       Caixa.Vl_DescontoCF,")
        builder.AppendLine("       Caixa.Vl_Diferenca,")
        builder.AppendLine("       Caixa.Vl_FaltaSangria,")
        builder.AppendLine("       Caixa.Vl_OutrosCreditos,")
        builder.AppendLine("       Caixa.Vl_OutrosDebitos,")
        builder.AppendLine("       Caixa.Vl_Recebimentos,")
        builder.AppendLine("       Caixa.Vl_Resultado,")
        builder.AppendLine("       Caixa.Vl_SobraSangria,")
        builder.AppendLine("       Caixa.Vl_Suprimento,")
        builder.AppendLine("       Caixa.Vl_TotCombustiveisVend,")
        builder.AppendLine("       Caixa.Vl_TotContasRec,")
        builder.AppendLine("       Caixa.Vl_TotCreditos,")
        builder.AppendLine("       Caixa.Vl_TotDebitos,")
        builder.AppendLine("       Caixa.Vl_TotProdutosVend,")
        builder.AppendLine("       Caixa.Vl_TotServicos,")
        builder.AppendLine("       Caixa.Vl_Vales,")
        builder.AppendLine("       Caixa.Vl_VendaCredito,")
        builder.AppendLine("       Caixa.Ic_UniaoDeCaixa,")
        builder.AppendLine("       Caixa.Vl_TotalEntrega,")
        builder.AppendLine("       Caixa.Cd_FolhaDePagamento")
        builder.AppendLine("FROM   Caixa")

        Dim primeiraClausula As [Boolean]

        ' The filters match _obterSQLSelect one for one, so both queries select the same rows for
        ' the same arguments.
        If CdFuncionario <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtAbertura <> Nothing Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            ' The opening is again matched by day, which keeps this existence check in line with
            ' _obterSQLSelect.
            builder.AppendLine("Convert(Date,Caixa.Dt_Abertura)=@DtAbertura")
        End If

        If NoSequencial <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.No_Sequencial=@NoSequencial")
        End If

        Return builder.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same tables and joins as the full selects. That
    ''' keeps the value comparable with the No_CheckSum column that those selects return.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncionario As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As String
        Dim builder As New StringBuilder
        builder.AppendLine("SELECT ")
        builder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        builder.AppendLine("FROM   Caixa")
        builder.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        builder.AppendLine("       LEFT JOIN Pessoa As FuncionarioControladorEstoquePv On FuncionarioControladorEstoquePv.Cd_Pessoa = Caixa.Cd_FuncionarioControladorEstoquePv")
        builder.AppendLine("       LEFT JOIN Pessoa As FuncionarioEstoquePvAnterior On FuncionarioEstoquePvAnterior.Cd_Pessoa = Caixa.Cd_FuncionarioEstoquePvAnterior")
        builder.AppendLine("       LEFT JOIN TipoCaixa On TipoCaixa.Cd_TipoCaixa = Caixa.Cd_TipoCaixa")

        Dim primeiraClausula As [Boolean]

        If CdFuncionario <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            builder.AppendLine("Caixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtAbertura <> Nothing Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            ' This condition compares the full stored Dt_Abertura, time included, while the other
            ' three queries compare by day. A row that _obterSQLSelect finds with a midnight
            ' parameter is not found here unless it was stored exactly at midnight.
            builder.AppendLine("Caixa.Dt_Abertura=@DtAbertura")
        End If

        If NoSequencial <> 0 Then

            If primeiraClausula = False Then
                builder.AppendLine("WHERE    ")
                primeiraClausula = True
            Else
                builder.AppendLine("         And ")
            End If

            ' When every argument is at its sentinel, no WHERE is written and one checksum is
            ' returned per Caixa row.
            builder.AppendLine("Caixa.No_Sequencial=@NoSequencial")
        End If

        Return builder.ToString
    End Function

End Class
