' Builds the SQL text for the payable-accounts table (ContaAPagar): new account numbers, filtered
' listings, single-record reads, insert, update and delete, delete checks, integrity checksums,
' open-balance listings, date fixes and payment totals. Each shared function only returns a
' statement string; it opens no connection and binds no values. The caller must supply every
' @parameter that appears in the text it gets back. The filter builders add a condition only for
' arguments that differ from their default, so the parameter set changes with the arguments. The
' checksum builders work in pairs: one stores a value and the other recomputes it and returns the
' difference, so each pair must keep the same expression.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Text

''' <summary>
''' Holds only stateless shared functions, so each call starts a new StringBuilder and calls can
''' happen in any order or at the same time.
''' </summary>
Friend Class ContaAPagarDALSQL

    ''' <summary>
    ''' Returns a two-statement batch: first a SELECT that reads the current counter, then an UPDATE
    ''' that advances it by one.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' The SELECT runs before the UPDATE, so the number returned is the value held before the
        ' increment. The next call gets the following number.
        Dim sbSQL As New StringBuilder

        ' Builds the number by joining the counter's digits and the Parametro.No_BD digits as
        ' text, then converting the result back to an integer. For example, counter 57 and No_BD 3
        ' give '57' + '3' = '573', which becomes 573. Once the joined digits go past the SQL
        ' integer range, the conversion fails.
        sbSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' The comma join pairs each SequenciadorGeral row with each Parametro row. One row comes
        ' back per Parametro row that passes the attribute filter.
        sbSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sbSQL.AppendLine("WHERE  Nm_Atributo = 'No_ContasAPagar'")
        ' Increments only the counter row named 'No_ContasAPagar'. Other sequencers in the same
        ' table are not touched.
        sbSQL.AppendLine("UPDATE SequenciadorGeral ")
        sbSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sbSQL.AppendLine("WHERE  Nm_Atributo = 'No_ContasAPagar'")

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Builds the listing query. Each argument left at its default (0, Nothing or empty string)
    ''' adds no condition, so a value of zero can never be used as a filter. With every argument at
    ''' its default, the query returns all accounts. The caller must bind a parameter only for each
    ''' filter that was actually added.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFornecedor As Integer = 0, _
                                               Optional ByVal CdFPag As Byte = 0, _
                                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                               Optional ByVal DtLancamentoInicial As Date = Nothing, _
                                               Optional ByVal DtLancamentoFinal As Date = Nothing, _
                                               Optional ByVal DtVencimentoInicial As Date = Nothing, _
                                               Optional ByVal DtVencimentoFinal As Date = Nothing, _
                                               Optional ByVal IdDocumentoFornecedor As String = "", _
                                               Optional ByVal NoContasAPagar As Integer = 0, _
                                               Optional ByVal NoDespesa As Integer = 0, _
                                               Optional ByVal NoSituacao As Byte = 0, _
                                               Optional ByVal NmFornecedor As String = "") As String

        Dim sbSQL As New StringBuilder
        ' Starts False and is set the first time a condition is written. The first condition is
        ' then preceded by WHERE and each later one by And. For example, CdFornecedor=5 and
        ' NoSituacao=1 produce "WHERE Pessoa.Cd_Pessoa=@CdFornecedor And
        ' ContaAPagar.No_Situacao=@NoSituacao".
        Dim iniciouWhere As Boolean

        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       ContaAPagar.Cd_BancoContaAPagar,")
        sbSQL.AppendLine("       ContaAPagar.Cd_Pessoa,")
        sbSQL.AppendLine("       ContaAPagar.Cd_FPag,")
        sbSQL.AppendLine("       ContaAPagar.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("       ContaAPagar.Cd_TipoContaAPagar,")
        sbSQL.AppendLine("       ContaAPagar.Dt_Lancamento,")
        sbSQL.AppendLine("       ContaAPagar.Dt_Vencimento,")
        sbSQL.AppendLine("       ContaAPagar.Ic_LancamentoFeitoPeloSistema,")
        sbSQL.AppendLine("       ContaAPagar.Ic_Sincronizado,")
        sbSQL.AppendLine("       ContaAPagar.Id_DocumentoFornecedor,")
        sbSQL.AppendLine("       ContaAPagar.No_CodigoBarras,")
        sbSQL.AppendLine("       ContaAPagar.No_ContasAPagar,")
        ' The despesa link comes from a LEFT JOIN, so an account with no linked expense still
        ' appears and reports 0 here instead of NULL.
        sbSQL.AppendLine("       ISNULL(ContaAPagarDeDespesa.No_Despesa,0) As No_SeqDespesa,")
        sbSQL.AppendLine("       ContaAPagar.No_Situacao,")
        sbSQL.AppendLine("       ContaAPagar.Qt_DiasProtesto,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Acrescimo,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Debito,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Descontos,")
        sbSQL.AppendLine("       ContaAPagar.Vl_MoraDiaria,")
        sbSQL.AppendLine("       ContaAPagar.Vl_MoraMulta,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Pagamentos,")
        sbSQL.AppendLine("       ContaAPagar.Vl_SaldoDebito,")
        sbSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sbSQL.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        ' Situation codes 1, 2 and 3 map to text. Any other value yields NULL in Ds_Situacao.
        sbSQL.AppendLine("       Case ContaAPagar.No_Situacao When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_Situacao,")
        ' Payment-form codes 1 to 3 map to text. Any other code yields NULL in Ds_FPag.
        sbSQL.AppendLine("       Case Cd_FPag When 1 then 'BALÇÃO' When 2 Then 'CARTEIRA' When 3 then 'BANCARIA' End As Ds_FPag,")
        ' BINARY_CHECKSUM(*) covers the columns of every joined table, not just the columns listed
        ' above. Changing the joins therefore changes this value. It must stay in step with
        ' _obterNoCheckSumSQLSelect for the two results to be comparable.
        sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sbSQL.AppendLine("       INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")
        ' The join key pairs the user code with the account number. If more than one despesa row
        ' matches an account, that account appears once per matching row.
        sbSQL.AppendLine("       LEFT JOIN ContaAPagarDeDespesa ON ContaAPagarDeDespesa.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                 And ContaAPagarDeDespesa.No_ContasAPagar = ContaAPagar.No_ContasAPagar")

        If CdFornecedor <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("Pessoa.Cd_Pessoa=@CdFornecedor")
        End If

        If CdFPag <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Cd_FPag=@CdFPag")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Both dates must be set for the range to apply. If only one is given (the other left as
        ' Nothing), the launch-date filter is left out entirely. Between includes both ends.
        If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Dt_Lancamento Between @DtLancamentoInicial And @DtLancamentoFinal")
        End If

        ' Same rule as the launch range: a one-sided due-date range adds no condition.
        If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Dt_Vencimento Between @DtVencimentoInicial And @DtVencimentoFinal")
        End If

        ' The whitespace check uses the trimmed text, but the bound value is not trimmed here. A
        ' value made only of spaces adds no filter.
        If IdDocumentoFornecedor.Trim <> "" Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so the caller must pass the parameter in upper case
            ' for a match. For example, 'nf-10' never matches a stored 'NF-10'.
            sbSQL.AppendLine("Upper(ContaAPagar.Id_DocumentoFornecedor) =@IdDocumentoFornecedor")
        End If

        If Not NoContasAPagar = 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.No_ContasAPagar=@NoContasAPagar")
        End If

        If NoDespesa <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            ' The filter tests the left-joined column. Accounts without a despesa link have NULL
            ' there and are therefore excluded once NoDespesa is given.
            sbSQL.AppendLine("ContaAPagarDeDespesa.No_Despesa = @NoDespesa")
        End If

        If NoSituacao <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.No_Situacao=@NoSituacao")
        End If

        ' Unlike the document filter, this one is not trimmed, so a name made only of spaces still
        ' adds the LIKE condition.
        If Not NmFornecedor = String.Empty Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            ' LIKE uses only the wildcards the caller puts in the parameter value. Without them,
            ' for example 'ACME' instead of '%ACME%', it behaves as an exact match.
            sbSQL.AppendLine("Pessoa.Nm_Pessoa Like @NmFornecedor")
        End If

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Reads one account by its composite key (user code and account number), using the same
    ''' columns and joins as the listing query, so the result has the same shape. A zero key part
    ''' adds no condition. With both parts zero, every account is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef NoContasAPagar As Integer) As String

        Dim sbSQL As New System.Text.StringBuilder
        ' Same WHERE/And switching as the listing builder, reduced to the two key columns.
        Dim iniciouWhere As Boolean

        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       ContaAPagar.Cd_BancoContaAPagar,")
        sbSQL.AppendLine("       ContaAPagar.Cd_Pessoa,")
        sbSQL.AppendLine("       ContaAPagar.Cd_FPag,")
        sbSQL.AppendLine("       ContaAPagar.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("       ContaAPagar.Cd_TipoContaAPagar,")
        sbSQL.AppendLine("       ContaAPagar.Dt_Lancamento,")
        sbSQL.AppendLine("       ContaAPagar.Dt_Vencimento,")
        sbSQL.AppendLine("       ContaAPagar.Ic_LancamentoFeitoPeloSistema,")
        sbSQL.AppendLine("       ContaAPagar.Ic_Sincronizado,")
        sbSQL.AppendLine("       ContaAPagar.Id_DocumentoFornecedor,")
        sbSQL.AppendLine("       ContaAPagar.No_CodigoBarras,")
        sbSQL.AppendLine("       ContaAPagar.No_ContasAPagar,")
        sbSQL.AppendLine("       ISNULL(ContaAPagarDeDespesa.No_Despesa,0) As No_SeqDespesa,")
        sbSQL.AppendLine("       ContaAPagar.No_Situacao,")
        sbSQL.AppendLine("       ContaAPagar.Qt_DiasProtesto,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Acrescimo,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Debito,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Descontos,")
        sbSQL.AppendLine("       ContaAPagar.Vl_MoraDiaria,")
        sbSQL.AppendLine("       ContaAPagar.Vl_MoraMulta,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Pagamentos,")
        sbSQL.AppendLine("       ContaAPagar.Vl_SaldoDebito,")
        sbSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sbSQL.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        sbSQL.AppendLine("       Case ContaAPagar.No_Situacao When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_Situacao,")
        sbSQL.AppendLine("       Case Cd_FPag When 1 then 'BALÇÃO' When 2 Then 'CARTEIRA' When 3 then 'BANCARIA' End As Ds_FPag,")
        sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sbSQL.AppendLine("       INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")
        sbSQL.AppendLine("       LEFT JOIN ContaAPagarDeDespesa ON ContaAPagarDeDespesa.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                 And ContaAPagarDeDespesa.No_ContasAPagar = ContaAPagar.No_ContasAPagar")

        If CdPessoaUsuaria <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not NoContasAPagar = 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.No_ContasAPagar=@NoContasAPagar")
        End If

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the bare ContaAPagar columns with no joins, so an account whose person or type row
    ''' is missing is still found here. The joined queries would drop it. No_SeqDespesa is read from
    ''' ContaAPagar itself, not from the despesa link table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                            ByRef NoContasAPagar As Integer) As String

        Dim sbSQL As New System.Text.StringBuilder
        ' A zero key part is skipped, so passing 0 widens the search instead of matching nothing.
        Dim iniciouWhere As Boolean

        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       ContaAPagar.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("       ContaAPagar.Cd_BancoContaAPagar,")
        sbSQL.AppendLine("       ContaAPagar.Cd_FPag,")
        sbSQL.AppendLine("       ContaAPagar.Cd_Pessoa,")
        sbSQL.AppendLine("       ContaAPagar.Cd_TipoContaAPagar,")
        sbSQL.AppendLine("       ContaAPagar.Dt_Lancamento,")
        sbSQL.AppendLine("       ContaAPagar.Dt_Vencimento,")
        sbSQL.AppendLine("       ContaAPagar.Ic_LancamentoFeitoPeloSistema,")
        sbSQL.AppendLine("       ContaAPagar.Ic_Sincronizado,")
        sbSQL.AppendLine("       ContaAPagar.Id_DocumentoFornecedor,")
        sbSQL.AppendLine("       ContaAPagar.No_CodigoBarras,")
        sbSQL.AppendLine("       ContaAPagar.No_ContasAPagar,")
        sbSQL.AppendLine("       ContaAPagar.No_SeqDespesa,")
        sbSQL.AppendLine("       ContaAPagar.No_Situacao,")
        sbSQL.AppendLine("       ContaAPagar.Qt_DiasProtesto,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Acrescimo,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Debito,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Descontos,")
        sbSQL.AppendLine("       ContaAPagar.Vl_MoraDiaria,")
        sbSQL.AppendLine("       ContaAPagar.Vl_MoraMulta,")
        sbSQL.AppendLine("       ContaAPagar.Vl_Pagamentos,")
        sbSQL.AppendLine("       ContaAPagar.Vl_SaldoDebito")
        sbSQL.AppendLine("FROM   ContaAPagar")

        If CdPessoaUsuaria <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not NoContasAPagar = 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.No_ContasAPagar=@NoContasAPagar")
        End If

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row checksum for one account. Its FROM clause and joins repeat those of the
    ''' listing and single-record queries, so BINARY_CHECKSUM(*) covers the same columns and can be
    ''' compared with their No_CheckSum for the same key.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef NoContasAPagar As Integer) As String

        Dim sbSQL As New System.Text.StringBuilder
        ' With both keys zero, no WHERE is written and one checksum comes back per joined row of
        ' the table.
        Dim iniciouWhere As Boolean

        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sbSQL.AppendLine("       INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")
        sbSQL.AppendLine("       LEFT JOIN ContaAPagarDeDespesa ON ContaAPagarDeDespesa.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                 And ContaAPagarDeDespesa.No_ContasAPagar = ContaAPagar.No_ContasAPagar")

        If CdPessoaUsuaria <> 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not NoContasAPagar = 0 Then
            If Not iniciouWhere Then
                sbSQL.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("ContaAPagar.No_ContasAPagar=@NoContasAPagar")
        End If

        Return sbSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("INSERT INTO ContaAPagar")
        sbSQL.AppendLine("           (Cd_BancoContaAPagar")
        sbSQL.AppendLine("           ,Cd_FPag")
        sbSQL.AppendLine("           ,Cd_Pessoa")
        sbSQL.AppendLine("           ,Cd_PessoaUsuaria")
        sbSQL.AppendLine("           ,Cd_TipoContaAPagar")
        sbSQL.AppendLine("           ,Dt_Lancamento")
        sbSQL.AppendLine("           ,Dt_Vencimento")
        sbSQL.AppendLine("           ,Ic_LancamentoFeitoPeloSistema")
        sbSQL.AppendLine("           ,Ic_Sincronizado")
        sbSQL.AppendLine("           ,Id_DocumentoFornecedor")
        sbSQL.AppendLine("           ,No_CodigoBarras")
        sbSQL.AppendLine("           ,No_ContasAPagar")
        ' No_CheckSumPAF is not in the column list. A newly inserted row gets only what the
        ' table's own default provides until the record checksum update runs.
        sbSQL.AppendLine("           ,No_SeqDespesa")
        sbSQL.AppendLine("           ,No_Situacao")
        sbSQL.AppendLine("           ,Qt_DiasProtesto")
        sbSQL.AppendLine("           ,Vl_Acrescimo")
        sbSQL.AppendLine("           ,Vl_Debito")
        sbSQL.AppendLine("           ,Vl_Descontos")
        sbSQL.AppendLine("           ,Vl_MoraDiaria")
        sbSQL.AppendLine("           ,Vl_MoraMulta")
        sbSQL.AppendLine("           ,Vl_Pagamentos")
        sbSQL.AppendLine("           ,Vl_SaldoDebito)")
        sbSQL.AppendLine("VALUES")
        sbSQL.AppendLine("           (@Cd_BancoContaAPagar")
        sbSQL.AppendLine("           ,@Cd_FPag")
        sbSQL.AppendLine("           ,@Cd_Pessoa")
        sbSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        sbSQL.AppendLine("           ,@Cd_TipoContaAPagar")
        sbSQL.AppendLine("           ,@Dt_Lancamento")
        sbSQL.AppendLine("           ,@Dt_Vencimento")
        sbSQL.AppendLine("           ,@Ic_LancamentoFeitoPeloSistema")
        sbSQL.AppendLine("           ,@Ic_Sincronizado")
        sbSQL.AppendLine("           ,@Id_DocumentoFornecedor")
        sbSQL.AppendLine("           ,@No_CodigoBarras")
        sbSQL.AppendLine("           ,@No_ContasAPagar")
        sbSQL.AppendLine("           ,@No_SeqDespesa")
        sbSQL.AppendLine("           ,@No_Situacao")
        sbSQL.AppendLine("           ,@Qt_DiasProtesto")
        sbSQL.AppendLine("           ,@Vl_Acrescimo")
        sbSQL.AppendLine("           ,@Vl_Debito")
        sbSQL.AppendLine("           ,@Vl_Descontos")
        sbSQL.AppendLine("           ,@Vl_MoraDiaria")
        sbSQL.AppendLine("           ,@Vl_MoraMulta")
        sbSQL.AppendLine("           ,@Vl_Pagamentos")
        sbSQL.AppendLine("           ,@Vl_SaldoDebito)")

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Overwrites every non-key column of one account, located by user code and account number.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("Update ContaAPagar")
        ' The key columns appear only in WHERE, never in SET, so this statement cannot move a row
        ' to another key.
        sbSQL.AppendLine("SET    Cd_BancoContaAPagar = @Cd_BancoContaAPagar")
        sbSQL.AppendLine("      ,Cd_FPag = @Cd_FPag")
        sbSQL.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        sbSQL.AppendLine("      ,Cd_TipoContaAPagar = @Cd_TipoContaAPagar")
        sbSQL.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
        sbSQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        sbSQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema = @Ic_LancamentoFeitoPeloSistema")
        sbSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sbSQL.AppendLine("      ,Id_DocumentoFornecedor = @Id_DocumentoFornecedor")
        sbSQL.AppendLine("      ,No_CodigoBarras = @No_CodigoBarras")
        sbSQL.AppendLine("      ,No_SeqDespesa = @No_SeqDespesa")
        sbSQL.AppendLine("      ,No_Situacao = @No_Situacao")
        sbSQL.AppendLine("      ,Qt_DiasProtesto = @Qt_DiasProtesto")
        sbSQL.AppendLine("      ,Vl_Acrescimo = @Vl_Acrescimo")
        sbSQL.AppendLine("      ,Vl_Debito = @Vl_Debito")
        sbSQL.AppendLine("      ,Vl_Descontos = @Vl_Descontos")
        sbSQL.AppendLine("      ,Vl_MoraDiaria = @Vl_MoraDiaria")
        sbSQL.AppendLine("      ,Vl_MoraMulta = @Vl_MoraMulta")
        sbSQL.AppendLine("      ,Vl_Pagamentos = @Vl_Pagamentos")
        ' No_CheckSumPAF is not updated here. After this runs, the record checksum validation
        ' differs from zero until _selectUpDateCheckSumDeRegistroPAFSQL is run for the same key.
        sbSQL.AppendLine("      ,Vl_SaldoDebito = @Vl_SaldoDebito")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Deletes exactly the row matching both key parts. The checks below are separate queries and
    ''' are not part of this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("DELETE ")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns one row holding a message when the account already has payments recorded
    ''' (Vl_Pagamentos other than zero), and no rows otherwise. For example, account 120 with
    ''' Vl_Pagamentos = 50 yields 'Já houve pagamento para a conta: 120'.
    ''' </summary>
    Friend Shared Function ValidarExclusaoDaContaAPagar() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("SELECT 'Já houve pagamento para a conta: ' + Convert(Varchar,ContaAPagar.No_ContasAPagar) As Ds_ValidacaoExclusao")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("WHERE  ContaAPagar.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sbSQL.AppendLine("       And ContaAPagar.No_ContasAPagar =@NoContasAPagar")
        sbSQL.AppendLine("       And ContaAPagar.Vl_Pagamentos <> 0")

        Return sbSQL.ToString()

    End Function


    ''' <summary>
    ''' The INNER JOIN keeps the account only when a ContaAPagarDeDespesa row shares its key. Each
    ''' such link returns a message row, and an account with no link returns nothing.
    ''' </summary>
    Friend Shared Function ValidarExclusaoOuAlteracaoDaContaAPagarDeDespesa() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("SELECT 'A conta a pagar ' + Convert(Varchar,ContaAPagar.No_ContasAPagar) + '  esta vinculada a uma despesa ' As Ds_ValidacaoExclusao")
        sbSQL.AppendLine("FROM   ContaAPagar ")
        sbSQL.AppendLine("       INNER JOIN ContaAPagarDeDespesa On ContaAPagarDeDespesa.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria ")
        sbSQL.AppendLine("	                                  And ContaAPagarDeDespesa.No_ContasAPagar  = ContaAPagar.No_ContasAPagar ")
        sbSQL.AppendLine("WHERE  ContaAPagar.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And ContaAPagar.No_ContasAPagar = @NoContasAPagar")

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Same pattern as the despesa check, against ContaAPagarDeNotaEntrada. One message row is
    ''' returned per linked entry note for the account.
    ''' </summary>
    Friend Shared Function ValidarExclusaoOuAlteracaoContaAPagarDeNotaEntrada() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("SELECT 'A conta a pagar ' + Convert(Varchar,ContaAPagar.No_ContasAPagar) + ' esta vinculada a uma nota de entrada '  As Ds_ValidacaoExclusao")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("        INNER JOIN ContaAPagarDeNotaEntrada On ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria ")
        sbSQL.AppendLine("	                                  And ContaAPagarDeNotaEntrada.No_ContasAPagar  = ContaAPagar.No_ContasAPagar ")
        sbSQL.AppendLine("WHERE  ContaAPagar.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And ContaAPagar.No_ContasAPagar = @NoContasAPagar")

        Return sbSQL.ToString()

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal plus the listed columns for one
    ''' account. The literal, the column list and the order must match
    ''' _selectValidarCheckSumDeRegistroPAFSQL exactly, or the validation never returns zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sbSQL As New System.Text.StringBuilder

        sbSQL.AppendLine("Update ContaAPagar")
        ' The key columns and No_CheckSumPAF itself are not in the list, so they are not covered
        ' by this checksum.
        sbSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_BancoContaAPagar")
        sbSQL.AppendLine("      ,Cd_Pessoa")
        sbSQL.AppendLine("      ,Cd_FPag")
        sbSQL.AppendLine("      ,Cd_TipoContaAPagar")
        sbSQL.AppendLine("      ,Dt_Lancamento")
        sbSQL.AppendLine("      ,Dt_Vencimento")
        sbSQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        sbSQL.AppendLine("      ,Ic_Sincronizado")
        sbSQL.AppendLine("      ,Id_DocumentoFornecedor")
        sbSQL.AppendLine("      ,No_CodigoBarras")
        sbSQL.AppendLine("      ,No_SeqDespesa")
        sbSQL.AppendLine("      ,No_Situacao")
        sbSQL.AppendLine("      ,Qt_DiasProtesto")
        sbSQL.AppendLine("      ,Vl_Acrescimo")
        sbSQL.AppendLine("      ,Vl_Debito")
        sbSQL.AppendLine("      ,Vl_Descontos")
        sbSQL.AppendLine("      ,Vl_MoraDiaria")
        sbSQL.AppendLine("      ,Vl_MoraMulta")
        sbSQL.AppendLine("      ,Vl_Pagamentos")
        sbSQL.AppendLine("      ,Vl_SaldoDebito)")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count of ContaAPagar in the CheckSumTabela row named 'ContaAPagar'.
    ''' Only a row that already exists there is updated; none is created.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sbSQL As New System.Text.StringBuilder

        sbSQL.AppendLine("UPDATE CheckSumTabela")
        ' The stored value is a count of rows, not a hash, so it tracks how many rows exist but
        ' not their contents.
        sbSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaAPagar)")
        sbSQL.AppendLine("WHERE  Nm_Tabela = 'ContaAPagar'")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, 41 rows against a stored
    ''' 40 gives 1, and 0 means the count is unchanged since the last refresh. If no 'ContaAPagar'
    ''' row exists in CheckSumTabela, the subquery yields NULL and so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sbSQL As New System.Text.StringBuilder

        sbSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sbSQL.AppendLine("                             FROM   CheckSumTabela")
        sbSQL.AppendLine("                            WHERE  Nm_Tabela = 'ContaAPagar') As Qt_DiferencaCheckSum")
        sbSQL.AppendLine("FROM   ContaAPagar")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the stored record checksum minus a fresh one computed the same way. The result is
    ''' zero while the listed columns are unchanged since the last store. It is NULL when
    ''' No_CheckSumPAF is NULL, and no row comes back when the key does not exist.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sbSQL As New System.Text.StringBuilder

        sbSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_BancoContaAPagar")
        sbSQL.AppendLine("      ,Cd_Pessoa")
        sbSQL.AppendLine("      ,Cd_FPag")
        sbSQL.AppendLine("      ,Cd_TipoContaAPagar")
        sbSQL.AppendLine("      ,Dt_Lancamento")
        sbSQL.AppendLine("      ,Dt_Vencimento")
        sbSQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        sbSQL.AppendLine("      ,Ic_Sincronizado")
        sbSQL.AppendLine("      ,Id_DocumentoFornecedor")
        sbSQL.AppendLine("      ,No_CodigoBarras")
        sbSQL.AppendLine("      ,No_SeqDespesa")
        sbSQL.AppendLine("      ,No_Situacao")
        sbSQL.AppendLine("      ,Qt_DiasProtesto")
        sbSQL.AppendLine("      ,Vl_Acrescimo")
        sbSQL.AppendLine("      ,Vl_Debito")
        sbSQL.AppendLine("      ,Vl_Descontos")
        sbSQL.AppendLine("      ,Vl_MoraDiaria")
        sbSQL.AppendLine("      ,Vl_MoraMulta")
        sbSQL.AppendLine("      ,Vl_Pagamentos")
        sbSQL.AppendLine("      ,Vl_SaldoDebito)")
        sbSQL.AppendLine("FROM   ContaAPagar")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Lists one user's accounts that are not liquidated (situation other than 3) and still have a
    ''' positive balance. Both conditions must hold, so an account with situation 2 and balance 0 is
    ''' left out.
    ''' </summary>
    Friend Shared Function _contaAPagarEmAbertoVencimentoMenorIgualASQL(ByVal DtVencimento As Date) As String

        Dim sbSQL As New System.Text.StringBuilder

        sbSQL.AppendLine("SELECT   ContaAPagar.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("         ContaAPagar.No_ContasAPagar,")
        sbSQL.AppendLine("         Pessoa.Nm_Pessoa,")
        sbSQL.AppendLine("         ContaAPagar.Id_DocumentoFornecedor,")
        sbSQL.AppendLine("         Banco.Cd_Banco,")
        sbSQL.AppendLine("         Banco.Nm_Banco,")
        sbSQL.AppendLine("         ContaAPagar.No_Situacao,")
        sbSQL.AppendLine("         ContaAPagar.Dt_Vencimento,")
        sbSQL.AppendLine("         ContaAPagar.Vl_Debito,")
        sbSQL.AppendLine("         ContaAPagar.Vl_Pagamentos,")
        sbSQL.AppendLine("         ContaAPagar.Vl_SaldoDebito,")
        sbSQL.AppendLine("         Case ContaAPagar.No_Situacao When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_Situacao,")
        sbSQL.AppendLine("         Case Cd_FPag When 1 then 'BALÇÃO' When 2 Then 'CARTEIRA' When 3 then 'BANCARIA' End As Ds_FPag")
        sbSQL.AppendLine("FROM     ContaAPagar ")
        sbSQL.AppendLine("         INNER JOIN Pessoa On ContaAPagar.Cd_Pessoa = Pessoa.Cd_Pessoa")
        ' LEFT JOIN keeps accounts without a bank code. For those, Cd_Banco and Nm_Banco come back
        ' NULL.
        sbSQL.AppendLine("         LEFT JOIN Banco On ContaAPagar.Cd_BancoContaAPagar = Banco.Cd_Banco")
        sbSQL.AppendLine("WHERE    ContaAPagar.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("         And (ContaAPagar.No_Situacao <> 3 And ContaAPagar.Vl_SaldoDebito > 0)")

        ' With DtVencimento left as Nothing, no cutoff is applied and every open account of the
        ' user is returned. Otherwise only accounts due on or before that date are returned,
        ' including the date itself. This condition must be appended before ORDER BY so that it
        ' stays inside the WHERE clause.
        If DtVencimento <> Nothing Then
            sbSQL.AppendLine("         And Dt_Vencimento <= @DtVencimento")
        End If

        ' Sorted by due date first, then by supplier name within the same date.
        sbSQL.AppendLine("ORDER BY ContaAPagar.Dt_Vencimento, ")
        sbSQL.AppendLine("         Pessoa.Nm_Pessoa ")
        sbSQL.AppendLine("")

        Return sbSQL.ToString

    End Function

    Friend Shared Function _atualizarDataLancamentoContaAPagarSQL() As String

        Dim sbSQL As New System.Text.StringBuilder

        sbSQL.AppendLine("Update ContaAPagar")
        ' This correlated subquery runs once per updated account. It must yield one row. If an
        ' account has more than one note link, SQL Server raises an error and nothing is updated.
        sbSQL.AppendLine("SET    Dt_Lancamento = (SELECT Dt_Emissao")
        sbSQL.AppendLine("                        FROM   ContaAPagarDeNotaEntrada")
        sbSQL.AppendLine("                               INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                                          And NotaEntrada.Cd_TipoNF = ContaAPagarDeNotaEntrada.Cd_TipoNF")
        sbSQL.AppendLine("                                          And NotaEntrada.Cd_Fornecedor = ContaAPagarDeNotaEntrada.Cd_Fornecedor")
        sbSQL.AppendLine("                                          And NotaEntrada.No_Nota = ContaAPagarDeNotaEntrada.No_Nota")
        sbSQL.AppendLine("                        WHERE  ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                               And ContaAPagarDeNotaEntrada.No_ContasAPagar = ContaAPagar.No_ContasAPagar)")
        sbSQL.AppendLine("WHERE  ContaAPagar.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Limits the update to accounts linked to the given note. The inner join with NotaEntrada
        ' means that a link row without a matching note selects nothing.
        sbSQL.AppendLine("       And ContaAPagar.No_ContasAPagar In (SELECT No_ContasAPagar")
        sbSQL.AppendLine("                                           FROM   ContaAPagarDeNotaEntrada")
        sbSQL.AppendLine("                                                  INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                                                             And NotaEntrada.Cd_TipoNF = ContaAPagarDeNotaEntrada.Cd_TipoNF")
        sbSQL.AppendLine("                                                             And NotaEntrada.Cd_Fornecedor = ContaAPagarDeNotaEntrada.Cd_Fornecedor")
        sbSQL.AppendLine("                                                             And NotaEntrada.No_Nota = ContaAPagarDeNotaEntrada.No_Nota")
        sbSQL.AppendLine("                                           WHERE  ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("                                                  And ContaAPagarDeNotaEntrada.Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("                                                  And ContaAPagarDeNotaEntrada.Cd_Fornecedor = @CdFornecedor")
        sbSQL.AppendLine("                                                  And ContaAPagarDeNotaEntrada.No_Nota = @NoNota)")
        sbSQL.AppendLine("")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Adds up Vl_Pagamento for every payment linked to the account through PagamentoDeConta. When
    ''' there are no linked payments, Sum returns a single row whose Vl_TotalPagamento is NULL, not
    ''' 0, and the caller must treat that as zero.
    ''' </summary>
    Friend Shared Function _somaDosPagamentosSQL() As String

        Dim sbSQL As New StringBuilder

        sbSQL.AppendLine("SELECT Sum(Vl_Pagamento) As Vl_TotalPagamento")
        sbSQL.AppendLine("FROM   Pagamento")
        ' The join pairs the user code and the payment code, so payments of other users with the
        ' same Cd_Pagamento are not counted.
        sbSQL.AppendLine("       INNER JOIN PagamentoDeConta On Pagamento.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                  And Pagamento.Cd_Pagamento =  PagamentoDeConta.Cd_Pagamento")
        sbSQL.AppendLine("WHERE  PagamentoDeConta.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And  PagamentoDeConta.No_ContasAPagar = @NoContasAPagar")

        Return sbSQL.ToString

    End Function

End Class
