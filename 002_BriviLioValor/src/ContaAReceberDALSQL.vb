' Builds the SQL text for reading, writing and validating rows of the ContaAReceber table, with no
' connection or command objects of its own. Every method returns a string containing named @
' parameters, and the caller must bind those parameters before running it. The read queries share
' one column list and join set, and they add WHERE predicates only for the filters that were
' given. Two pairs of methods store and then re-check checksums, one per record and one for the
' whole table, so each store step must run after writes for its check to return zero. Another
' method reserves the next record number by reading and then advancing a counter.
Imports System.Text

''' <summary>
''' Stateless holder of Shared query builders, so nothing carries over between calls and any method
''' can be called on its own in any order.
''' </summary>
Friend Class ContaAReceberDALSQL

    ''' <summary>
    ''' Returns a two-statement batch: the SELECT reads the current counter before the UPDATE
    ''' advances it, so the value returned is the one reserved and the next call gets the following
    ''' one.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder
        ' The number is made by joining digits as text, not by adding: a counter of 57 and No_BD
        ' of 3 give '57'+'3' = '573', converted to 573. If the joined text is beyond the integer
        ' range, the Convert raises a conversion error. Because SequenciadorGeral and Parametro
        ' are cross-joined, each Parametro row yields its own result row.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaAReceber'")

        ' Running this increment in the same batch as the read keeps the two together. Taking it
        ' out would make every call return the same number.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaAReceber'")

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaAReceber As Integer = 0,
                                               Optional ByVal CdOrigem As Byte = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal DtEmissaoInicial As DateTime = Nothing,
                                               Optional ByVal DtEmissaoFinal As DateTime = Nothing,
                                               Optional ByVal DtVencimentoInicial As DateTime = Nothing,
                                               Optional ByVal DtVencimentoFinal As DateTime = Nothing,
                                               Optional ByVal NoSituacaoPagamento As Byte = 0,
                                               Optional ByVal NmPessoaSacado As String = "",
                                               Optional ByVal NmFuncionario As String = "") As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ContaAReceber.Cd_Agencia,")
        SQL.AppendLine("       ContaAReceber.Cd_AgenciaContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_Banco,")
        SQL.AppendLine("       ContaAReceber.Cd_BancoContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_CarCob,")
        SQL.AppendLine("       ContaAReceber.Cd_Cmc7,")
        SQL.AppendLine("       ContaAReceber.Cd_Conta,")
        SQL.AppendLine("       ContaAReceber.Cd_ContaAReceber,")
        SQL.AppendLine("       ContaAReceber.Cd_ContaContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_Funcionario,")
        SQL.AppendLine("       ContaAReceber.Cd_Origem,")
        SQL.AppendLine("       ContaAReceber.Cd_Pessoa,")
        SQL.AppendLine("       ContaAReceber.Cd_PessoaAvalista,")
        SQL.AppendLine("       ContaAReceber.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ContaAReceber.Cd_RecebimentoOrigem,")
        SQL.AppendLine("       ContaAReceber.Cd_TipoContaAReceber,")
        SQL.AppendLine("       ContaAReceber.Ds_Observacao,")
        SQL.AppendLine("       ContaAReceber.Dt_BloqueioCredito,")
        SQL.AppendLine("       ContaAReceber.Dt_Emissao,")
        SQL.AppendLine("       ContaAReceber.Dt_ExcNegativo,")
        SQL.AppendLine("       ContaAReceber.Dt_IncInsoluvel,")
        SQL.AppendLine("       ContaAReceber.Dt_IncNegativo,")
        SQL.AppendLine("       ContaAReceber.Dt_Lanc,")
        SQL.AppendLine("       ContaAReceber.Dt_ProCarCob,")
        SQL.AppendLine("       ContaAReceber.Dt_VencPro,")
        SQL.AppendLine("       ContaAReceber.Fl_LiberarXdiasJuros,")
        SQL.AppendLine("       ContaAReceber.Ic_Avalista,")
        SQL.AppendLine("       ContaAReceber.Ic_EFechamento,")
        SQL.AppendLine("       ContaAReceber.Ic_LancamentoFeitoPeloSistema,")
        SQL.AppendLine("       ContaAReceber.Ic_Sincronizado,")
        SQL.AppendLine("       ContaAReceber.Nm_IdDocumento,")
        SQL.AppendLine("       ContaAReceber.No_LanCcBancaria,")
        SQL.AppendLine("       ContaAReceber.No_SituacaoPagamento,")
        SQL.AppendLine("       ContaAReceber.No_TipoFaturamento,")
        SQL.AppendLine("       ContaAReceber.Qt_DiasAtraso,")
        SQL.AppendLine("       ContaAReceber.Qt_DiasPro,")
        SQL.AppendLine("       ContaAReceber.Tp_ProCarCob,")
        SQL.AppendLine("       ContaAReceber.Tx_Mora,")
        SQL.AppendLine("       ContaAReceber.Vl_AcrPag,")
        SQL.AppendLine("       ContaAReceber.Vl_ComJuros,")
        SQL.AppendLine("       ContaAReceber.Vl_Debito,")
        SQL.AppendLine("       ContaAReceber.Vl_DesPag,")
        SQL.AppendLine("       ContaAReceber.Vl_Pagamentos,")
        SQL.AppendLine("       ContaAReceber.Vl_Saldo,")
        SQL.AppendLine("       ContaAReceber.Dt_Vencimento,")
        ' Maps the billing type to a label for codes 0 to 4. Any other code gives an empty string,
        ' not NULL, unlike the origin and payment-status labels below.
        SQL.AppendLine("       Case No_TipoFaturamento When 0 Then 'NÃO É FATURAMENTO' When 1 Then 'FATURAMENTO CUPOM' When 2 Then 'FATURAMENTO CARTA FRETE' When 3 Then 'FATURAMENTO CARTÃO' When 4 Then 'FATURAMENTO VALE' Else '' End As Ds_TipoFaturamento,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.No_TipoPessoa As Cd_TipoPessoa0,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf As Cd_CgcCpf0,")
        SQL.AppendLine("       PessoaFuncionario.Nm_Pessoa As Nm_Funcionario,")
        SQL.AppendLine("       PessoaAvalista.Nm_Pessoa As Nm_PessoaAvalista,")
        SQL.AppendLine("       PessoaAvalista.No_TipoPessoa As Cd_TipoPessoa1,")
        SQL.AppendLine("       PessoaAvalista.Cd_CgcCpf As Cd_CgcCpf1,")
        SQL.AppendLine("       TipoContaAReceber.Nm_Descricao,")
        SQL.AppendLine("       TipoContaAReceber.Nm_ContaReceber,")
        ' Only origins 10 and 20 have labels. Any other origin code has no ELSE branch, so
        ' Ds_Origem comes back NULL.
        SQL.AppendLine("       Case Cd_Origem When 10 Then 'VENDA A CRÉDITO' When 20 Then 'VENDA ACERTADA' End As Ds_Origem,")
        SQL.AppendLine("       CarCob.Nm_CarCob,")
        ' Payment status 1, 2 and 3 have labels and anything else is NULL. Status 3 is the same
        ' value that _consultarValorDasContasVencidaSQL excludes when it sums overdue balances.
        SQL.AppendLine("       Case No_SituacaoPagamento When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_SituacaoPagamento,")
        ' BINARY_CHECKSUM(*) is taken over the columns of the whole joined row, so a change to the
        ' linked Pessoa, TipoContaAReceber or CarCob rows can change it as well as a change to the
        ' account itself. _obterNoCheckSumSQLSelect uses the same FROM and joins, so its value can
        ' be compared with this one for the same account.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ContaAReceber")
        ' The INNER JOIN drops any account whose Cd_Pessoa has no Pessoa row, so such accounts
        ' never appear here even if they exist in the table.
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        ' The LEFT JOINs keep the account when the employee, guarantor, type or portfolio is
        ' missing. In that case the matching name and description columns come back NULL.
        SQL.AppendLine("       LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = ContaAReceber.Cd_Funcionario")
        SQL.AppendLine("       LEFT JOIN Pessoa As PessoaAvalista On PessoaAvalista.Cd_Pessoa = ContaAReceber.Cd_PessoaAvalista")
        SQL.AppendLine("       LEFT JOIN TipoContaAReceber On TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        ' CarCob is matched on both the user and the portfolio code, so a portfolio code recorded
        ' for a different Cd_PessoaUsuaria does not link.
        SQL.AppendLine("       LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria  = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("                       And CarCob.Cd_CarCob  = ContaAReceber.Cd_CarCob")

        ' Starts False, so the first active filter writes WHERE and each later one writes And.
        ' Every filter block below repeats this pattern, which lets any combination of filters
        ' produce valid SQL.
        Dim Where As Boolean

        ' Zero stands for "no filter" here. An account whose code really is 0 cannot be selected
        ' by code through this method.
        If CdContaAReceber <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_ContaAReceber=@CdContaAReceber")
        End If
        If CdOrigem <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_Origem=@CdOrigem")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Both ends must be set to apply the range, because Nothing for a DateTime is its minimum
        ' value and the And evaluates both sides. Giving only a start date or only an end date
        ' drops the emission filter altogether.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Converting the stored value to Date drops the time of day, and BETWEEN includes both
            ' ends. A range from day A to day B therefore matches any emission time on day A or
            ' day B.
            SQL.AppendLine("Convert(Date,ContaAReceber.Dt_Emissao) Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If


        ' Works like the emission range, on Dt_Vencimento: both ends must be set, the time of day
        ' is dropped and both end days are included.
        If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Convert(Date,ContaAReceber.Dt_Vencimento) Between @DtVencimentoInicial AND @DtVencimentoFinal")
        End If

        If NoSituacaoPagamento <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.No_SituacaoPagamento=@NoSituacaoPagamento")
        End If

        ' In Visual Basic, comparing a string with <> treats Nothing the same as an empty string,
        ' so both a null and an empty name leave this filter out.
        If NmPessoaSacado <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The query adds no wildcards around the parameter. The caller must put % in the bound
            ' value for a partial match, otherwise LIKE matches the whole name only.
            SQL.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoaSacado")
        End If


        ' Filters on the employee name from the left-joined PessoaFuncionario. Once this filter is
        ' active, accounts with no employee drop out, because the NULL name cannot match LIKE.
        If NmFuncionario <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PessoaFuncionario.Nm_Pessoa Like @NmFuncionario")
        End If


        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Returns the same columns, labels and joins as the filtered query, but only the account code
    ''' and user code can narrow it. Either one left at zero is left out, and with both at zero the
    ''' query returns every account. ByRef has no effect here because the arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ContaAReceber.Cd_Agencia,")
        SQL.AppendLine("       ContaAReceber.Cd_AgenciaContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_Banco,")
        SQL.AppendLine("       ContaAReceber.Cd_BancoContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_CarCob,")
        SQL.AppendLine("       ContaAReceber.Cd_Cmc7,")
        SQL.AppendLine("       ContaAReceber.Cd_Conta,")
        SQL.AppendLine("       ContaAReceber.Cd_ContaAReceber,")
        SQL.AppendLine("       ContaAReceber.Cd_ContaContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_Funcionario,")
        SQL.AppendLine("       ContaAReceber.Cd_Origem,")
        SQL.AppendLine("       ContaAReceber.Cd_Pessoa,")
        SQL.AppendLine("       ContaAReceber.Cd_PessoaAvalista,")
        SQL.AppendLine("       ContaAReceber.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ContaAReceber.Cd_RecebimentoOrigem,")
        SQL.AppendLine("       ContaAReceber.Cd_TipoContaAReceber,")
        SQL.AppendLine("       ContaAReceber.Ds_Observacao,")
        SQL.AppendLine("       ContaAReceber.Dt_BloqueioCredito,")
        SQL.AppendLine("       ContaAReceber.Dt_Emissao,")
        SQL.AppendLine("       ContaAReceber.Dt_ExcNegativo,")
        SQL.AppendLine("       ContaAReceber.Dt_IncInsoluvel,")
        SQL.AppendLine("       ContaAReceber.Dt_IncNegativo,")
        SQL.AppendLine("       ContaAReceber.Dt_Lanc,")
        SQL.AppendLine("       ContaAReceber.Dt_ProCarCob,")
        SQL.AppendLine("       ContaAReceber.Dt_Vencimento,")
        SQL.AppendLine("       ContaAReceber.Dt_VencPro,")
        SQL.AppendLine("       ContaAReceber.Fl_LiberarXdiasJuros,")
        SQL.AppendLine("       ContaAReceber.Ic_Avalista,")
        SQL.AppendLine("       ContaAReceber.Ic_EFechamento,")
        SQL.AppendLine("       ContaAReceber.Ic_LancamentoFeitoPeloSistema,")
        SQL.AppendLine("       ContaAReceber.Ic_Sincronizado,")
        SQL.AppendLine("       ContaAReceber.Nm_IdDocumento,")
        SQL.AppendLine("       ContaAReceber.No_LanCcBancaria,")
        SQL.AppendLine("       ContaAReceber.No_SituacaoPagamento,")
        SQL.AppendLine("       ContaAReceber.No_TipoFaturamento,")
        SQL.AppendLine("       ContaAReceber.Qt_DiasAtraso,")
        SQL.AppendLine("       ContaAReceber.Qt_DiasPro,")
        SQL.AppendLine("       ContaAReceber.Tp_ProCarCob,")
        SQL.AppendLine("       ContaAReceber.Tx_Mora,")
        SQL.AppendLine("       ContaAReceber.Vl_AcrPag,")
        SQL.AppendLine("       ContaAReceber.Vl_ComJuros,")
        SQL.AppendLine("       ContaAReceber.Vl_Debito,")
        SQL.AppendLine("       ContaAReceber.Vl_DesPag,")
        SQL.AppendLine("       ContaAReceber.Vl_Pagamentos,")
        SQL.AppendLine("       ContaAReceber.Vl_Saldo,")
        SQL.AppendLine("       Case No_TipoFaturamento When 0 Then 'NÃO É FATURAMENTO' When 1 Then 'FATURAMENTO CUPOM' When 2 Then 'FATURAMENTO CARTA FRETE' When 3 Then 'FATURAMENTO CARTÃO' When 4 Then 'FATURAMENTO VALE' Else '' End As Ds_TipoFaturamento,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.No_TipoPessoa As Cd_TipoPessoa0,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf As Cd_CgcCpf0,")
        SQL.AppendLine("       PessoaFuncionario.Nm_Pessoa As Nm_Funcionario,")
        SQL.AppendLine("       PessoaAvalista.Nm_Pessoa As Nm_PessoaAvalista,")
        SQL.AppendLine("       PessoaAvalista.No_TipoPessoa As Cd_TipoPessoa1,")
        SQL.AppendLine("       PessoaAvalista.Cd_CgcCpf As Cd_CgcCpf1,")
        SQL.AppendLine("       TipoContaAReceber.Nm_Descricao,")
        SQL.AppendLine("       TipoContaAReceber.Nm_ContaReceber,")
        SQL.AppendLine("       Case Cd_Origem When 10 Then 'VENDA A CRÉDITO' When 20 Then 'VENDA ACERTADA' End As Ds_Origem,")
        SQL.AppendLine("       CarCob.Nm_CarCob,")
        SQL.AppendLine("       Case No_SituacaoPagamento When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_SituacaoPagamento,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ContaAReceber")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        SQL.AppendLine("       LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = ContaAReceber.Cd_Funcionario")
        SQL.AppendLine("       LEFT JOIN Pessoa As PessoaAvalista On PessoaAvalista.Cd_Pessoa = ContaAReceber.Cd_PessoaAvalista")
        SQL.AppendLine("       LEFT JOIN TipoContaAReceber On TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        SQL.AppendLine("       LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria  = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("                       And CarCob.Cd_CarCob  = ContaAReceber.Cd_CarCob")

        ' The same WHERE/And switch as in _consultarSQLSelect: whichever filter is written first
        ' opens the WHERE clause.
        Dim Where As Boolean

        If CdContaAReceber <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_ContaAReceber=@CdContaAReceber")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ContaAReceber.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ContaAReceber.Cd_Agencia,")
        SQL.AppendLine("       ContaAReceber.Cd_AgenciaContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_Banco,")
        SQL.AppendLine("       ContaAReceber.Cd_BancoContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_CarCob,")
        SQL.AppendLine("       ContaAReceber.Cd_Cmc7,")
        SQL.AppendLine("       ContaAReceber.Cd_Conta,")
        SQL.AppendLine("       ContaAReceber.Cd_ContaAReceber,")
        SQL.AppendLine("       ContaAReceber.Cd_ContaContrapartida,")
        SQL.AppendLine("       ContaAReceber.Cd_Funcionario,")
        SQL.AppendLine("       ContaAReceber.Cd_Origem,")
        SQL.AppendLine("       ContaAReceber.Cd_Pessoa,")
        SQL.AppendLine("       ContaAReceber.Cd_PessoaAvalista,")
        SQL.AppendLine("       ContaAReceber.Cd_RecebimentoOrigem,")
        SQL.AppendLine("       ContaAReceber.Cd_TipoContaAReceber,")
        SQL.AppendLine("       ContaAReceber.Ds_Observacao,")
        SQL.AppendLine("       ContaAReceber.Dt_BloqueioCredito,")
        SQL.AppendLine("       ContaAReceber.Dt_Emissao,")
        SQL.AppendLine("       ContaAReceber.Dt_ExcNegativo,")
        SQL.AppendLine("       ContaAReceber.Dt_IncInsoluvel,")
        SQL.AppendLine("       ContaAReceber.Dt_IncNegativo,")
        SQL.AppendLine("       ContaAReceber.Dt_Lanc,")
        SQL.AppendLine("       ContaAReceber.Dt_ProCarCob,")
        SQL.AppendLine("       ContaAReceber.Dt_Vencimento,")
        SQL.AppendLine("       ContaAReceber.Dt_VencPro,")
        SQL.AppendLine("       ContaAReceber.Fl_LiberarXdiasJuros,")
        SQL.AppendLine("       ContaAReceber.Ic_Avalista,")
        SQL.AppendLine("       ContaAReceber.Ic_EFechamento,")
        SQL.AppendLine("       ContaAReceber.Ic_LancamentoFeitoPeloSistema,")
        SQL.AppendLine("       ContaAReceber.Ic_Sincronizado,")
        SQL.AppendLine("       ContaAReceber.Nm_IdDocumento,")
        SQL.AppendLine("       ContaAReceber.No_LanCcBancaria,")
        SQL.AppendLine("       ContaAReceber.No_SituacaoPagamento,")
        SQL.AppendLine("       ContaAReceber.No_TipoFaturamento,")
        SQL.AppendLine("       ContaAReceber.Qt_DiasAtraso,")
        SQL.AppendLine("       ContaAReceber.Qt_DiasPro,")
        SQL.AppendLine("       ContaAReceber.Tp_ProCarCob,")
        SQL.AppendLine("       ContaAReceber.Tx_Mora,")
        SQL.AppendLine("       ContaAReceber.Vl_AcrPag,")
        SQL.AppendLine("       ContaAReceber.Vl_ComJuros,")
        SQL.AppendLine("       ContaAReceber.Vl_Debito,")
        SQL.AppendLine("       ContaAReceber.Vl_DesPag,")
        SQL.AppendLine("       ContaAReceber.Vl_Pagamentos,")
        SQL.AppendLine("       ContaAReceber.Vl_Saldo")
        SQL.AppendLine("FROM   ContaAReceber")

        ' As in the other builders, zero codes add no predicate. With both at zero, any row in the
        ' table makes the check succeed.
        Dim Where As Boolean

        If CdContaAReceber <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_ContaAReceber=@CdContaAReceber")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the joined-row checksum for one account. It keeps exactly the FROM and joins of
    ''' _obterSQLSelect so the two values are computed over the same columns. Adding or removing a
    ''' join in one without the other would make the values stop agreeing even when nothing changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ContaAReceber")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        SQL.AppendLine("       LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = ContaAReceber.Cd_Funcionario")
        SQL.AppendLine("       LEFT JOIN Pessoa As PessoaAvalista On PessoaAvalista.Cd_Pessoa = ContaAReceber.Cd_PessoaAvalista")
        SQL.AppendLine("       LEFT JOIN TipoContaAReceber On TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        SQL.AppendLine("       LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria  = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("                       And CarCob.Cd_CarCob  = ContaAReceber.Cd_CarCob")

        Dim Where As Boolean

        If CdContaAReceber <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_ContaAReceber=@CdContaAReceber")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaAReceber.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function


    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO ContaAReceber")
        SQL.AppendLine("           (Cd_Agencia")
        SQL.AppendLine("           ,Cd_AgenciaContrapartida")
        SQL.AppendLine("           ,Cd_Banco")
        SQL.AppendLine("           ,Cd_BancoContrapartida")
        SQL.AppendLine("           ,Cd_CarCob")
        SQL.AppendLine("           ,Cd_Cmc7")
        SQL.AppendLine("           ,Cd_Conta")
        ' The key is not generated by the database. The caller must supply it, for example a
        ' number reserved through _consultarSQLSelectIdentificador.
        SQL.AppendLine("           ,Cd_ContaAReceber")
        SQL.AppendLine("           ,Cd_ContaContrapartida")
        SQL.AppendLine("           ,Cd_Funcionario")
        SQL.AppendLine("           ,Cd_Origem")
        SQL.AppendLine("           ,Cd_Pessoa")
        SQL.AppendLine("           ,Cd_PessoaAvalista")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_RecebimentoOrigem")
        SQL.AppendLine("           ,Cd_TipoContaAReceber")
        SQL.AppendLine("           ,Ds_Observacao")
        SQL.AppendLine("           ,Dt_BloqueioCredito")
        SQL.AppendLine("           ,Dt_Emissao")
        SQL.AppendLine("           ,Dt_ExcNegativo")
        SQL.AppendLine("           ,Dt_IncInsoluvel")
        SQL.AppendLine("           ,Dt_IncNegativo")
        SQL.AppendLine("           ,Dt_Lanc")
        SQL.AppendLine("           ,Dt_ProCarCob")
        SQL.AppendLine("           ,Dt_Vencimento")
        SQL.AppendLine("           ,Dt_VencPro")
        SQL.AppendLine("           ,Fl_LiberarXdiasJuros")
        SQL.AppendLine("           ,Ic_Avalista")
        SQL.AppendLine("           ,Ic_EFechamento")
        SQL.AppendLine("           ,Ic_LancamentoFeitoPeloSistema")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_IdDocumento")
        SQL.AppendLine("           ,No_LanCcBancaria")
        SQL.AppendLine("           ,No_SituacaoPagamento")
        SQL.AppendLine("           ,No_TipoFaturamento")
        SQL.AppendLine("           ,Qt_DiasAtraso")
        SQL.AppendLine("           ,Qt_DiasPro")
        SQL.AppendLine("           ,Tp_ProCarCob")
        SQL.AppendLine("           ,Tx_Mora")
        SQL.AppendLine("           ,Vl_AcrPag")
        SQL.AppendLine("           ,Vl_ComJuros")
        SQL.AppendLine("           ,Vl_Debito")
        SQL.AppendLine("           ,Vl_DesPag")
        SQL.AppendLine("           ,Vl_Pagamentos")
        SQL.AppendLine("           ,Vl_Saldo)")
        ' No_CheckSumPAF is not in the column list, so a new row has no stored record checksum
        ' until _selectUpDateCheckSumDeRegistroPAFSQL is run for it.
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Agencia")
        SQL.AppendLine("           ,@Cd_AgenciaContrapartida")
        SQL.AppendLine("           ,@Cd_Banco")
        SQL.AppendLine("           ,@Cd_BancoContrapartida")
        SQL.AppendLine("           ,@Cd_CarCob")
        SQL.AppendLine("           ,@Cd_Cmc7")
        SQL.AppendLine("           ,@Cd_Conta")
        SQL.AppendLine("           ,@Cd_ContaAReceber")
        SQL.AppendLine("           ,@Cd_ContaContrapartida")
        SQL.AppendLine("           ,@Cd_Funcionario")
        SQL.AppendLine("           ,@Cd_Origem")
        SQL.AppendLine("           ,@Cd_Pessoa")
        SQL.AppendLine("           ,@Cd_PessoaAvalista")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_RecebimentoOrigem")
        SQL.AppendLine("           ,@Cd_TipoContaAReceber")
        SQL.AppendLine("           ,@Ds_Observacao")
        SQL.AppendLine("           ,@Dt_BloqueioCredito")
        SQL.AppendLine("           ,@Dt_Emissao")
        SQL.AppendLine("           ,@Dt_ExcNegativo")
        SQL.AppendLine("           ,@Dt_IncInsoluvel")
        SQL.AppendLine("           ,@Dt_IncNegativo")
        SQL.AppendLine("           ,@Dt_Lanc")
        SQL.AppendLine("           ,@Dt_ProCarCob")
        SQL.AppendLine("           ,@Dt_Vencimento")
        SQL.AppendLine("           ,@Dt_VencPro")
        SQL.AppendLine("           ,@Fl_LiberarXdiasJuros")
        SQL.AppendLine("           ,@Ic_Avalista")
        SQL.AppendLine("           ,@Ic_EFechamento")
        SQL.AppendLine("           ,@Ic_LancamentoFeitoPeloSistema")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_IdDocumento")
        SQL.AppendLine("           ,@No_LanCcBancaria")
        SQL.AppendLine("           ,@No_SituacaoPagamento")
        SQL.AppendLine("           ,@No_TipoFaturamento")
        SQL.AppendLine("           ,@Qt_DiasAtraso")
        SQL.AppendLine("           ,@Qt_DiasPro")
        SQL.AppendLine("           ,@Tp_ProCarCob")
        SQL.AppendLine("           ,@Tx_Mora")
        SQL.AppendLine("           ,@Vl_AcrPag")
        SQL.AppendLine("           ,@Vl_ComJuros")
        SQL.AppendLine("           ,@Vl_Debito")
        SQL.AppendLine("           ,@Vl_DesPag")
        SQL.AppendLine("           ,@Vl_Pagamentos")
        SQL.AppendLine("           ,@Vl_Saldo)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites every data column of one account from parameters, so the caller must bind all of
    ''' them, including ones it did not change. Otherwise the missing parameters make the command
    ''' fail.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update ContaAReceber")
        SQL.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("      ,Cd_AgenciaContrapartida = @Cd_AgenciaContrapartida")
        SQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
        SQL.AppendLine("      ,Cd_BancoContrapartida = @Cd_BancoContrapartida")
        SQL.AppendLine("      ,Cd_CarCob = @Cd_CarCob")
        SQL.AppendLine("      ,Cd_Cmc7 = @Cd_Cmc7")
        SQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        SQL.AppendLine("      ,Cd_ContaContrapartida = @Cd_ContaContrapartida")
        SQL.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("      ,Cd_Origem = @Cd_Origem")
        SQL.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        SQL.AppendLine("      ,Cd_PessoaAvalista = @Cd_PessoaAvalista")
        SQL.AppendLine("      ,Cd_RecebimentoOrigem = @Cd_RecebimentoOrigem")
        SQL.AppendLine("      ,Cd_TipoContaAReceber = @Cd_TipoContaAReceber")
        SQL.AppendLine("      ,Ds_Observacao = @Ds_Observacao")
        SQL.AppendLine("      ,Dt_BloqueioCredito = @Dt_BloqueioCredito")
        SQL.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        SQL.AppendLine("      ,Dt_ExcNegativo = @Dt_ExcNegativo")
        SQL.AppendLine("      ,Dt_IncInsoluvel = @Dt_IncInsoluvel")
        SQL.AppendLine("      ,Dt_IncNegativo = @Dt_IncNegativo")
        SQL.AppendLine("      ,Dt_Lanc = @Dt_Lanc")
        SQL.AppendLine("      ,Dt_ProCarCob = @Dt_ProCarCob")
        SQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQL.AppendLine("      ,Dt_VencPro = @Dt_VencPro")
        SQL.AppendLine("      ,Fl_LiberarXdiasJuros = @Fl_LiberarXdiasJuros")
        SQL.AppendLine("      ,Ic_Avalista = @Ic_Avalista")
        SQL.AppendLine("      ,Ic_EFechamento = @Ic_EFechamento")
        SQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema = @Ic_LancamentoFeitoPeloSistema")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_IdDocumento = @Nm_IdDocumento")
        SQL.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        SQL.AppendLine("      ,No_SituacaoPagamento = @No_SituacaoPagamento")
        SQL.AppendLine("      ,No_TipoFaturamento = @No_TipoFaturamento")
        SQL.AppendLine("      ,Qt_DiasAtraso = @Qt_DiasAtraso")
        SQL.AppendLine("      ,Qt_DiasPro = @Qt_DiasPro")
        SQL.AppendLine("      ,Tp_ProCarCob = @Tp_ProCarCob")
        SQL.AppendLine("      ,Tx_Mora = @Tx_Mora")
        SQL.AppendLine("      ,Vl_AcrPag = @Vl_AcrPag")
        SQL.AppendLine("      ,Vl_ComJuros = @Vl_ComJuros")
        SQL.AppendLine("      ,Vl_Debito = @Vl_Debito")
        SQL.AppendLine("      ,Vl_DesPag = @Vl_DesPag")
        SQL.AppendLine("      ,Vl_Pagamentos = @Vl_Pagamentos")
        SQL.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
        ' Both key columns appear only in the WHERE clause and are never set, so an account cannot
        ' be moved to another code or user through this statement. No matching row means zero rows
        ' updated, not an error.
        SQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Removes at most the one account matching both keys. A key pair that matches nothing deletes
    ''' zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ContaAReceber")
        SQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Stores a per-record checksum in No_CheckSumPAF, computed from a fixed leading literal
    ''' followed by the data columns. It leaves out the two key columns and the stored checksum
    ''' column itself.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update ContaAReceber")
        ' BINARY_CHECKSUM depends on the order of its arguments as well as their values. The
        ' literal and the column list here must stay identical, in the same order, to the ones in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or validation will report a difference for every
        ' row.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Agencia")
        SQL.AppendLine("      ,Cd_AgenciaContrapartida")
        SQL.AppendLine("      ,Cd_Banco")
        SQL.AppendLine("      ,Cd_BancoContrapartida")
        SQL.AppendLine("      ,Cd_CarCob")
        SQL.AppendLine("      ,Cd_Cmc7")
        SQL.AppendLine("      ,Cd_Conta")
        SQL.AppendLine("      ,Cd_ContaContrapartida")
        SQL.AppendLine("      ,Cd_Funcionario")
        SQL.AppendLine("      ,Cd_Origem")
        SQL.AppendLine("      ,Cd_Pessoa")
        SQL.AppendLine("      ,Cd_PessoaAvalista")
        SQL.AppendLine("      ,Cd_RecebimentoOrigem")
        SQL.AppendLine("      ,Cd_TipoContaAReceber")
        SQL.AppendLine("      ,Ds_Observacao")
        SQL.AppendLine("      ,Dt_BloqueioCredito")
        SQL.AppendLine("      ,Dt_Emissao")
        SQL.AppendLine("      ,Dt_ExcNegativo")
        SQL.AppendLine("      ,Dt_IncInsoluvel")
        SQL.AppendLine("      ,Dt_IncNegativo")
        SQL.AppendLine("      ,Dt_Lanc")
        SQL.AppendLine("      ,Dt_ProCarCob")
        SQL.AppendLine("      ,Dt_Vencimento")
        SQL.AppendLine("      ,Dt_VencPro")
        SQL.AppendLine("      ,Fl_LiberarXdiasJuros")
        SQL.AppendLine("      ,Ic_Avalista")
        SQL.AppendLine("      ,Ic_EFechamento")
        SQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_IdDocumento")
        SQL.AppendLine("      ,No_LanCcBancaria")
        SQL.AppendLine("      ,No_SituacaoPagamento")
        SQL.AppendLine("      ,No_TipoFaturamento")
        SQL.AppendLine("      ,Qt_DiasAtraso")
        SQL.AppendLine("      ,Qt_DiasPro")
        SQL.AppendLine("      ,Tp_ProCarCob")
        SQL.AppendLine("      ,Tx_Mora")
        SQL.AppendLine("      ,Vl_AcrPag")
        SQL.AppendLine("      ,Vl_ComJuros")
        SQL.AppendLine("      ,Vl_Debito")
        SQL.AppendLine("      ,Vl_DesPag")
        SQL.AppendLine("      ,Vl_Pagamentos")
        SQL.AppendLine("      ,Vl_Saldo)")

        ' Refreshes only the one account given by both keys. It has to run after each insert or
        ' update of that account, or the record check will report it as changed.
        SQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of ContaAReceber, rather than a hash, as the table-level check
    ''' value in the CheckSumTabela row named 'ContaAReceber'. If that row does not exist, nothing
    ''' is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' The count is taken when the statement runs. Any insert or delete made afterwards without
        ' running this again will show up in _selectValidarCheckSumDeTabelaPAFSQL.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaAReceber)")

        SQL.AppendLine("WHERE  Nm_Tabela = 'ContaAReceber'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count. For example, 120 rows with 120 stored
    ''' gives 0, and one insert without a refresh gives 1, while one delete gives -1. If
    ''' CheckSumTabela has no 'ContaAReceber' row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ContaAReceber') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ContaAReceber")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Recomputes the record checksum from the current column values and subtracts it from the
    ''' stored No_ChecksumPAF. Zero means the listed columns still hash to the stored value. For
    ''' example, stored 1500 and current 1500 give 0. A changed column usually, but not always,
    ''' gives a non-zero difference, because a checksum can collide.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        ' The subtraction is NULL when No_ChecksumPAF was never set, as with a row that has been
        ' inserted but not yet refreshed.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Agencia")
        SQL.AppendLine("      ,Cd_AgenciaContrapartida")
        SQL.AppendLine("      ,Cd_Banco")
        SQL.AppendLine("      ,Cd_BancoContrapartida")
        SQL.AppendLine("      ,Cd_CarCob")
        SQL.AppendLine("      ,Cd_Cmc7")
        SQL.AppendLine("      ,Cd_Conta")
        SQL.AppendLine("      ,Cd_ContaContrapartida")
        SQL.AppendLine("      ,Cd_Funcionario")
        SQL.AppendLine("      ,Cd_Origem")
        SQL.AppendLine("      ,Cd_Pessoa")
        SQL.AppendLine("      ,Cd_PessoaAvalista")
        SQL.AppendLine("      ,Cd_RecebimentoOrigem")
        SQL.AppendLine("      ,Cd_TipoContaAReceber")
        SQL.AppendLine("      ,Ds_Observacao")
        SQL.AppendLine("      ,Dt_BloqueioCredito")
        SQL.AppendLine("      ,Dt_Emissao")
        SQL.AppendLine("      ,Dt_ExcNegativo")
        SQL.AppendLine("      ,Dt_IncInsoluvel")
        SQL.AppendLine("      ,Dt_IncNegativo")
        SQL.AppendLine("      ,Dt_Lanc")
        SQL.AppendLine("      ,Dt_ProCarCob")
        SQL.AppendLine("      ,Dt_Vencimento")
        SQL.AppendLine("      ,Dt_VencPro")
        SQL.AppendLine("      ,Fl_LiberarXdiasJuros")
        SQL.AppendLine("      ,Ic_Avalista")
        SQL.AppendLine("      ,Ic_EFechamento")
        SQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_IdDocumento")
        SQL.AppendLine("      ,No_LanCcBancaria")
        SQL.AppendLine("      ,No_SituacaoPagamento")
        SQL.AppendLine("      ,No_TipoFaturamento")
        SQL.AppendLine("      ,Qt_DiasAtraso")
        SQL.AppendLine("      ,Qt_DiasPro")
        SQL.AppendLine("      ,Tp_ProCarCob")
        SQL.AppendLine("      ,Tx_Mora")
        SQL.AppendLine("      ,Vl_AcrPag")
        SQL.AppendLine("      ,Vl_ComJuros")
        SQL.AppendLine("      ,Vl_Debito")
        SQL.AppendLine("      ,Vl_DesPag")
        SQL.AppendLine("      ,Vl_Pagamentos")
        SQL.AppendLine("      ,Vl_Saldo)")
        SQL.AppendLine("FROM   ContaAReceber")
        ' A key pair that matches no account returns no row at all. The caller has to tell that
        ' case apart from a difference of zero.
        SQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function


    Friend Shared Function SelectUpDateConcederPrazoSQL()
        Dim SQL As New StringBuilder
        SQL.AppendLine("UPDATE ContaAReceber")
        SQL.AppendLine("Set    Dt_BloqueioCredito = @DtPrazo")
        SQL.AppendLine("WHERE  Cd_Pessoa = @CdCliente")
        ' Only dates earlier than the new one are moved, so this statement never shortens a block
        ' that already runs later. Rows with a NULL Dt_BloqueioCredito fail the comparison and
        ' stay NULL.
        SQL.AppendLine("       And Dt_BloqueioCredito < @DtPrazo")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns one row holding, for a single account, the number of linked records in each source
    ''' table, with one correlated subquery per count. It returns no row if the account does not
    ''' exist. Every subquery matches on the same user code as well as the account code.
    ''' </summary>
    Friend Shared Function _quantidadeFaturamentoSQL() As String
        Dim SQL As New StringBuilder
        ' Each COUNT(*) returns 0 rather than NULL when nothing is linked, so the caller can test
        ' each column against zero directly.
        SQL.AppendLine("SELECT (SELECT COUNT(*)")
        SQL.AppendLine("        FROM   CupomFiscal")
        SQL.AppendLine("        WHERE  Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("               And Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_FaturamentoCupom,")
        SQL.AppendLine("       (SELECT COUNT(*)")
        SQL.AppendLine("        FROM   NotaSaida")
        SQL.AppendLine("        WHERE  Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        ' This count covers only NotaSaida rows with Cd_TipoNF 104. Rows of other note types
        ' linked to the account are not counted in any column.
        SQL.AppendLine("               And Cd_TipoNF = 104")
        SQL.AppendLine("               And Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_FaturamentoNfce,")
        SQL.AppendLine("       (SELECT COUNT(*)")
        SQL.AppendLine("        FROM   CartaFrete")
        SQL.AppendLine("        WHERE  Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("               And Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_FaturamentoCartaFrete,")
        SQL.AppendLine("       (SELECT COUNT(*)")
        SQL.AppendLine("        FROM   VendaCartao")
        SQL.AppendLine("        WHERE  Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("               And Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_FaturamentoCartaoCredito,")
        SQL.AppendLine("       (SELECT COUNT(*)")
        SQL.AppendLine("        FROM   Vale")
        SQL.AppendLine("        WHERE  Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("               And Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_FaturamentoVale,")
        ' Counts card sales of the account that reach a TransacaoTEF row for the named network
        ' and, through it, a NotaSaida row. A sale missing either link is left out here, though it
        ' is still counted in Qt_FaturamentoCartaoCredito. The alias written inside the subquery
        ' is overridden by the one after it.
        SQL.AppendLine("       (SELECT Count(1) As Qt_FaturamentoSage")
        SQL.AppendLine("        FROM   VendaCartao")
        SQL.AppendLine("               INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And TransacaoTEF.No_Recebimento = VendaCartao.No_Recebimento")
        SQL.AppendLine("               INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And NotaSaida.Cd_TipoNF = TransacaoTEF.Cd_TipoNF")
        SQL.AppendLine("                          And NotaSaida.No_Nota = TransacaoTEF.No_Nota")
        SQL.AppendLine("        WHERE  VendaCartao.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("               And VendaCartao.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        SQL.AppendLine("               And TransacaoTEF.Nm_Rede = 'CALU') As Qt_FaturamentoSage,")
        SQL.AppendLine("       (SELECT COUNT(*)")
        SQL.AppendLine("        FROM   ResgateFidelidadeAdministradora")
        SQL.AppendLine("        WHERE  Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("               And Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_FaturamentoFidelidade,")
        ' Links through ContaAReceberDeReceita and counts the Receita rows tied to this account
        ' under the same user.
        SQL.AppendLine("        (SELECT COUNT(*)")
        SQL.AppendLine("         FROM   Receita")
        SQL.AppendLine("                INNER JOIN ContaAReceberDeReceita ON ContaAReceberDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        SQL.AppendLine("                           And ContaAReceberDeReceita.No_Receita = Receita.No_Receita")
        SQL.AppendLine("         WHERE  Receita.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("                And ContaAReceberDeReceita.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber) As Qt_OutrasReceitas")
        SQL.AppendLine("FROM   ContaAReceber")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ContaAReceber = @CdContaAReceber")
        Return SQL.ToString
    End Function

    Friend Shared Function _existeRecebimentoParaContaAReceberSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT Count(1) As QtRecebimento")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ContaAReceber = @CdContaAReceber")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Sums the open balance of one person's overdue accounts for one user. ISNULL turns the NULL
    ''' sum of an empty set into 0, so the result is always a number.
    ''' </summary>
    Friend Shared Function _consultarValorDasContasVencidaSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ISNULL(Sum(ContaAReceber.Vl_Saldo),0) AS SomaDeVl_Saldo")
        SQL.AppendLine("FROM   ContaAReceber")
        SQL.AppendLine("WHERE  ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       AND ContaAReceber.Cd_Pessoa= @CdPessoa")
        ' Excludes status 3, which the read queries label LIQUIDADO. Every other status, including
        ' codes with no label, adds its balance.
        SQL.AppendLine("       AND ContaAReceber.No_SituacaoPagamento <> 3")
        ' The due date is reduced to a day and compared with the current date and time, so an
        ' account due today already counts after midnight: today at 00:00 is earlier than now.
        ' Rows with a NULL Dt_VencPro are never counted.
        SQL.AppendLine("       AND Convert(Date,ContaAReceber.Dt_VencPro) < GetDate()")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

End Class
