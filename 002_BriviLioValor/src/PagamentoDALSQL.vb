' Builds the SQL text for the Pagamento table and returns it as strings; none of these functions
' opens a connection or runs a command. The identifier batch hands out the next Cd_Pagamento
' before the row is written with the INSERT text, and the caller must bind every @ parameter that
' appears in the returned text. The search builders add a WHERE filter only for non-zero key
' arguments, and they select BINARY_CHECKSUM values that are matched by the separate checksum
' query. The PAF-ECF pair stores row and table checksums and later reads them back as differences.
' The remaining builders serve expense, accounts-payable and payroll CNAB240 listings, plus a
' count of payments that share one bank entry.
Imports System.Text

Friend Class PagamentoDALSQL

#Region "SQL From"
    ''' <summary>
    ''' Returns one batch that selects first and increments second, so the caller receives the
    ''' sequence value before it is advanced. The number is the text of No_Sequencial with the text
    ''' of No_BD appended, converted back to an integer. For example, No_Sequencial 15 and No_BD 3
    ''' give '15' + '3' = '153', so the result is 153, and the stored sequence then becomes 16. The
    ''' FROM clause has no join condition, so it relies on Parametro returning a single row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select  Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE   Nm_Atributo = 'Cd_Pagamento'")
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pagamento'")

        Return sql.ToString()
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPagamento As Integer = Nothing,
        Optional ByVal CdPessoaUsuaria As Integer = Nothing) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Pagamento.Cd_Pagamento,")
        sql.AppendLine("       Pagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Pagamento.Dt_Pagamento,")
        sql.AppendLine("       Pagamento.Ic_Sincronizado,")
        sql.AppendLine("       Pagamento.No_PagamentoDe,")
        sql.AppendLine("       Pagamento.No_PagamentoPor,")
        sql.AppendLine("       Pagamento.Vl_MoraOuMulta,")
        sql.AppendLine("       Pagamento.Vl_Pagamento,")
        sql.AppendLine("       Pagamento.Vl_Principal,")
        ' Turns the numeric codes into labels. For example, No_PagamentoPor 3 gives 'PAGAMENTO POR
        ' CAIXA', and a code outside 0 to 3 (or 0 to 2 for No_PagamentoDe) gives an empty string,
        ' not NULL.
        sql.AppendLine("       Case Pagamento.No_PagamentoPor When 0 Then 'OMITIDO PAGAMENTO POR' When 1 Then 'PAGAMENTO POR CC BANCARIA' When 2 Then 'PAGAMENTO POR CC PESSOA' When 3 Then 'PAGAMENTO POR CAIXA' Else '' End As Ds_PagamentoPor,")
        sql.AppendLine("       Case Pagamento.No_PagamentoDe When 0 Then 'OMITIDO PAGAMENTO DE' When 1 Then 'PAGAMENTO DE CONTA' When 2 Then 'PAGAMENTO DE DESPESA' Else '' End As Ds_PagamentoDe,")
        sql.AppendLine("       Pessoa.Cd_Pessoa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       FolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        sql.AppendLine("       PagamentoDeConta.No_ContasAPagar,")
        sql.AppendLine("       LanCcBancaria.Cd_Banco,")
        sql.AppendLine("       LanCcBancaria.Cd_Agencia,")
        sql.AppendLine("       ConBan.Dv_Agencia,")
        sql.AppendLine("       LanCcBancaria.Cd_Conta,")
        sql.AppendLine("       ConBan.Dv_Conta,")
        sql.AppendLine("       ConBan.Ds_ConvenioNoBanco,")
        sql.AppendLine("       Funcionario.Cd_Banco As FuncionarioCd_Banco,")
        sql.AppendLine("       Funcionario.Cd_Agencia As FuncionarioCd_Agencia,")
        sql.AppendLine("       Funcionario.Dv_Agencia As FuncionarioDv_Agencia,")
        sql.AppendLine("       Funcionario.Cd_Conta As FuncionarioCd_Conta,")
        sql.AppendLine("       Funcionario.Dv_Conta As FuncionarioDv_Conta,")
        ' The join list here is repeated exactly in _obterNoCheckSumSQLSelect so both queries
        ' checksum the same row shape. Changing a join or table in one without the other makes the
        ' two No_CheckSum values disagree for unchanged data.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Pagamento")
        ' Every join is LEFT, so a payment with no bank entry, no account-payable link or no
        ' payroll link still comes back, with NULL in those columns. The payroll and employee
        ' columns are reached only through PagamentoDeConta.
        sql.AppendLine("       LEFT JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                                        And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                            And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                     And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        sql.AppendLine("	                     And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        sql.AppendLine("	                     And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        sql.AppendLine("       LEFT JOIN PagamentoDeConta On PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                               And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("	                                          And FolhaDePagamentoFuncionario.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Funcionario On Funcionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN  PagamentoporCNAB240 ON PagamentoporCNAB240.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("       	                              And PagamentoporCNAB240.Cd_Pagamento = Pagamento.Cd_Pagamento")

        ' aux records whether WHERE has already been written, so the first active filter opens the
        ' clause and each later filter is joined with And. For example, CdPagamento 5 and
        ' CdPessoaUsuaria 0 give only "WHERE Pagamento.Cd_Pagamento=@CdPagamento", while both
        ' non-zero add "And Pagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria".
        Dim aux As Boolean
        If CdPagamento <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pagamento.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("Pagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, including the columns, joins and filter
    ''' rules. The two differ only in their parameters, which are required and ByRef here, so any
    ''' change to the column list or joins must be made in both.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPagamento As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Pagamento.Cd_Pagamento,")
        sql.AppendLine("       Pagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Pagamento.Dt_Pagamento,")
        sql.AppendLine("       Pagamento.Ic_Sincronizado,")
        sql.AppendLine("       Pagamento.No_PagamentoDe,")
        sql.AppendLine("       Pagamento.No_PagamentoPor,")
        sql.AppendLine("       Pagamento.Vl_MoraOuMulta,")
        sql.AppendLine("       Pagamento.Vl_Pagamento,")
        sql.AppendLine("       Pagamento.Vl_Principal,")
        sql.AppendLine("       Case Pagamento.No_PagamentoPor When 0 Then 'OMITIDO PAGAMENTO POR' When 1 Then 'PAGAMENTO POR CC BANCARIA' When 2 Then 'PAGAMENTO POR CC PESSOA' When 3 Then 'PAGAMENTO POR CAIXA' Else '' End As Ds_PagamentoPor,")
        sql.AppendLine("       Case Pagamento.No_PagamentoDe When 0 Then 'OMITIDO PAGAMENTO DE' When 1 Then 'PAGAMENTO DE CONTA' When 2 Then 'PAGAMENTO DE DESPESA' Else '' End As Ds_PagamentoDe,")
        sql.AppendLine("       Pessoa.Cd_Pessoa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       FolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        sql.AppendLine("       PagamentoDeConta.No_ContasAPagar,")
        sql.AppendLine("       LanCcBancaria.Cd_Banco,")
        sql.AppendLine("       LanCcBancaria.Cd_Agencia,")
        sql.AppendLine("       ConBan.Dv_Agencia,")
        sql.AppendLine("       LanCcBancaria.Cd_Conta,")
        sql.AppendLine("       ConBan.Dv_Conta,")
        sql.AppendLine("       ConBan.Ds_ConvenioNoBanco,")
        sql.AppendLine("       Funcionario.Cd_Banco As FuncionarioCd_Banco,")
        sql.AppendLine("       Funcionario.Cd_Agencia As FuncionarioCd_Agencia,")
        sql.AppendLine("       Funcionario.Dv_Agencia As FuncionarioDv_Agencia,")
        sql.AppendLine("       Funcionario.Cd_Conta As FuncionarioCd_Conta,")
        sql.AppendLine("       Funcionario.Dv_Conta As FuncionarioDv_Conta,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("       LEFT JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                                        And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                            And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                     And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        sql.AppendLine("	                     And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        sql.AppendLine("	                     And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        sql.AppendLine("       LEFT JOIN PagamentoDeConta On PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                               And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("	                                          And FolhaDePagamentoFuncionario.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Funcionario On Funcionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN  PagamentoporCNAB240 ON PagamentoporCNAB240.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("       	                              And PagamentoporCNAB240.Cd_Pagamento = Pagamento.Cd_Pagamento")

        Dim aux As Boolean
        ' A zero key again drops its filter, so calling this with both keys zero returns all
        ' payments rather than one.
        If CdPagamento <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pagamento.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("Pagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Lists expense payments. The INNER JOIN keeps only payments that have a PagamentoDeDespesa
    ''' row, so one payment can appear once per linked expense when NoDespesa is 0. The filter
    ''' values are written into the SQL as literal numbers rather than @ parameters, so the caller
    ''' binds nothing for this text.
    ''' </summary>
    Friend Shared Function _consultarPagamentoDeDespesaSQL(ByRef CdPessoaUsuaria As Int32, ByRef CdPagamento As Int32, ByRef NoDespesa As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("      ,Pagamento.Cd_Pagamento")
        sql.AppendLine("      ,Pagamento.No_PagamentoPor")
        sql.AppendLine("	  ,Pagamento.Vl_Principal")
        sql.AppendLine("	  ,Pagamento.Vl_Pagamento")
        ' The CASE reads from the bank entry only when No_PagamentoPor is 1. Any other code,
        ' including 2, reads from LanCaixaGeral, which is NULL when the payment has no
        ' PagamentoPorCaixa row.
        sql.AppendLine("	  ,Case Pagamento.No_PagamentoPor When 1 Then LanCcBancaria.Dt_LanPrevisto Else LanCaixaGeral.Dt_Lancamento End As Dt_Lancamento")
        sql.AppendLine("	  ,PC.No_LancamentoCaixaGeral")
        sql.AppendLine("	  ,PB.No_LanCcBancaria")
        sql.AppendLine("	  ,Case Pagamento.No_PagamentoPor When 1 Then LanCcBancaria.Ds_Historico Else LanCaixaGeral.Ds_Historico End As Ds_Historico")
        sql.AppendLine("	  ,Case Pagamento.No_PagamentoPor When 1 Then LanCcBancaria.Ic_Conciliado Else LanCaixaGeral.Ic_Conciliado End As Ic_Conciliado")
        sql.AppendLine("	  ,LanCcBancaria.Cd_Banco")
        sql.AppendLine("	  ,LanCcBancaria.Cd_Agencia")
        sql.AppendLine("	  ,LanCcBancaria.Cd_Conta")
        sql.AppendLine("	  ,LanCcBancaria.Cd_TipoLanCCBancaria")
        sql.AppendLine("	  ,LanCcBancaria.Id_Lancamento")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeDespesa PD ON PD.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	              And PD.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN PagamentoPorCaixa PC ON PC.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	             And PC.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = PC.Cd_PessoaUsuaria")
        sql.AppendLine("	             And LanCaixaGeral.No_LancamentoCaixaGeral = PC.No_LancamentoCaixaGeral")
        sql.AppendLine("       LEFT JOIN PagamentoPorLanCcBancaria PB ON PB.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	             And PB.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PB.Cd_PessoaUsuaria")
        sql.AppendLine("	             And LanCcBancaria.No_LanCcBancaria = PB.No_LanCcBancaria")

        ' Filters are tested in the order user, payment, expense, and a zero value skips its
        ' filter. Each value is converted to its decimal text by Append/AppendLine. For example,
        ' user 7 and expense 12 give "WHERE Pagamento.Cd_PessoaUsuaria = 7" and then "And
        ' PD.No_Despesa = 12".
        Dim aux As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If aux = False Then
                sql.Append("WHERE    ")
                aux = True
            Else
                sql.Append("         And ")
            End If

            sql.Append(" Pagamento.Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        End If

        If CdPagamento <> Nothing Then
            If aux = False Then
                sql.Append("WHERE    ")
                aux = True
            Else
                sql.Append("         And ")
            End If

            sql.Append(" Pagamento.Cd_Pagamento= ").AppendLine(CdPagamento)
        End If

        If NoDespesa <> Nothing Then
            If aux = False Then
                sql.Append("WHERE    ")
                aux = True
            Else
                sql.Append("         And ")
            End If

            sql.Append(" PD.No_Despesa = ").AppendLine(NoDespesa)
        End If

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Reads only the Pagamento columns, with no joins and no checksum, so at most the payment rows
    ''' themselves are returned. The caller can judge existence by whether any row comes back. The
    ''' WHERE rules and parameter names are the same as in _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPagamento As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Pagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Pagamento.Cd_Pagamento,")
        sql.AppendLine("       Pagamento.Dt_Pagamento,")
        sql.AppendLine("       Pagamento.Ic_Sincronizado,")
        sql.AppendLine("       Pagamento.No_PagamentoDe,")
        sql.AppendLine("       Pagamento.No_PagamentoPor,")
        sql.AppendLine("       Pagamento.Vl_MoraOuMulta,")
        sql.AppendLine("       Pagamento.Vl_Pagamento,")
        sql.AppendLine("       Pagamento.Vl_Principal")
        sql.AppendLine("FROM   Pagamento")

        Dim aux As Boolean
        If CdPagamento <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pagamento.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Returns only the checksum over the same joins and filters as _consultarSQLSelect. Comparing
    ''' this value with the No_CheckSum read earlier shows whether the payment or any joined row has
    ''' changed since that read.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPagamento As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("       LEFT JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                                        And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                            And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                     And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        sql.AppendLine("	                     And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        sql.AppendLine("	                     And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        sql.AppendLine("       LEFT JOIN PagamentoDeConta On PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                               And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("	                                          And FolhaDePagamentoFuncionario.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Funcionario On Funcionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN  PagamentoporCNAB240 ON PagamentoporCNAB240.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("       	                              And PagamentoporCNAB240.Cd_Pagamento = Pagamento.Cd_Pagamento")

        ' The parameter names match those of _consultarSQLSelect, so the same bound values can be
        ' reused for both texts.
        Dim aux As Boolean
        If CdPagamento <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pagamento.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If aux = False Then
                sql.AppendLine("WHERE    ")
                aux = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Writes all nine columns. Cd_Pagamento is not generated by this statement, so the caller must
    ''' supply a key value that is not already in use.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO Pagamento")
        sql.AppendLine("           (Cd_Pagamento")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_Pagamento")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_PagamentoDe")
        sql.AppendLine("           ,No_PagamentoPor")
        sql.AppendLine("           ,Vl_MoraOuMulta")
        sql.AppendLine("           ,Vl_Pagamento")
        sql.AppendLine("           ,Vl_Principal)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Pagamento")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_Pagamento")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_PagamentoDe")
        sql.AppendLine("           ,@No_PagamentoPor")
        sql.AppendLine("           ,@Vl_MoraOuMulta")
        sql.AppendLine("           ,@Vl_Pagamento")
        sql.AppendLine("           ,@Vl_Principal)")

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' The two keys appear only in the WHERE clause, so this statement cannot change a payment's
    ''' identity. A key pair that matches no row updates nothing without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update Pagamento")
        sql.AppendLine("SET    Dt_Pagamento = @Dt_Pagamento")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_PagamentoDe = @No_PagamentoDe")
        sql.AppendLine("      ,No_PagamentoPor = @No_PagamentoPor")
        sql.AppendLine("      ,Vl_MoraOuMulta = @Vl_MoraOuMulta")
        sql.AppendLine("      ,Vl_Pagamento = @Vl_Pagamento")
        sql.AppendLine("      ,Vl_Principal = @Vl_Principal")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Both keys are required in the WHERE clause. Deleting a payment with this text does not touch
    ''' the link tables used in the joins above.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

#End Region

#Region "SQL Controle PAF-ECF"
    ''' <summary>
    ''' Stores a BINARY_CHECKSUM over a fixed leading string and the payment's data columns in
    ''' No_CheckSumPAF. The key columns are not part of the checksum. The argument list must stay
    ''' identical to the one in _selectValidarCheckSumDeRegistroPAFSQL, otherwise every validation
    ''' gives a non-zero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update Pagamento")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Dt_Pagamento")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_PagamentoDe")
        sql.AppendLine("      ,No_PagamentoPor")
        sql.AppendLine("      ,Vl_MoraOuMulta")
        sql.AppendLine("      ,Vl_Pagamento")
        sql.AppendLine("      ,Vl_Principal)")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Saves the current row count of Pagamento as the table checksum. If CheckSumTabela has no
    ''' 'Pagamento' row, the UPDATE affects no rows and nothing is recorded.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Pagamento)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Pagamento'")

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, 121 rows against a stored
    ''' 120 give 1, and 0 means the count matches the last _selectUpDateCheckSumDeTabelaPAFSQL call.
    ''' With no stored row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'Pagamento') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Pagamento")

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Recomputes the row checksum with the same leading string and columns and subtracts it from
    ''' the stored value. 0 means the columns are unchanged since the last update call, and a NULL
    ''' stored value gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Dt_Pagamento")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_PagamentoDe")
        sql.AppendLine("      ,No_PagamentoPor")
        sql.AppendLine("      ,Vl_MoraOuMulta")
        sql.AppendLine("      ,Vl_Pagamento")
        sql.AppendLine("      ,Vl_Principal)")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

#End Region

#Region "CNAB240 Folha de Pagamento"
    ''' <summary>
    ''' Lists the user's payroll payments made through a bank entry of type 255 that have no
    ''' PagamentoporCNAB240 row yet. The LEFT JOIN combined with "IS NULL" keeps only unmatched
    ''' payments. The INNER JOINs drop any payment missing its bank entry, account-payable link,
    ''' payroll line or person.
    ''' </summary>
    Friend Shared Function _consultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamentoSQL(ByVal CdPessoaUsuaria As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT Pagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Pessoa.Cd_Pessoa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       FolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        sql.AppendLine("       PagamentoDeConta.No_ContasAPagar,")
        sql.AppendLine("       Pagamento.Cd_Pagamento,")
        sql.AppendLine("       Pagamento.Dt_Pagamento,")
        ' Flips the sign of the amount, so a stored -1500.00 is returned as 1500.00 and a positive
        ' value becomes negative.
        sql.AppendLine("       (Pagamento.Vl_Pagamento * -1) As Vl_Pagamento")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                                        And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	                            And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN PagamentoDeConta On PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("	                               And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("	                                          And FolhaDePagamentoFuncionario.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN  PagamentoporCNAB240 ON PagamentoporCNAB240.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("       	                              And PagamentoporCNAB240.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("WHERE  Pagamento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Cd_TipoLanCCBancaria = 255")
        sql.AppendLine("       And PagamentoporCNAB240.Cd_Pagamento IS NULL")
        ' Rows are ordered by payment date only, so payments with the same date come back in no
        ' fixed order.
        sql.AppendLine("Order By Pagamento.Dt_Pagamento")

        Return sql.ToString()

    End Function
#End Region

#Region "SQL From Teste"
    ''' <summary>
    ''' Lists payments of accounts payable. The INNER JOIN keeps only payments with a
    ''' PagamentoDeConta row, and the person name comes from that row's Cd_Funcionario, NULL when
    ''' none matches. Filters follow the same literal-value, zero-skips pattern as
    ''' _consultarPagamentoDeDespesaSQL, in the order user, payment, account payable.
    ''' </summary>
    Friend Shared Function _consultarPagamentoDeContasAPagarSQL(ByRef CdPessoaUsuaria As Int32, ByRef CdPagamento As Int32, ByRef NoContaAPagar As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT  Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("       ,Pagamento.Cd_Pagamento")
        sql.AppendLine("       ,Pagamento.No_PagamentoPor")
        sql.AppendLine("       ,Pagamento.Vl_Principal")
        sql.AppendLine("       ,Pagamento.Vl_Pagamento")
        ' As in the expense query, code 1 selects the bank-entry date, history and reconciliation
        ' flag, and every other code selects the cash-entry fields.
        sql.AppendLine("       ,Case Pagamento.No_PagamentoPor When 1 Then LanCcBancaria.Dt_LanPrevisto Else LanCaixaGeral.Dt_Lancamento End As Dt_Lancamento")
        sql.AppendLine("       ,PagamentoPorCaixa.No_LancamentoCaixaGeral")
        sql.AppendLine("       ,PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       ,Case Pagamento.No_PagamentoPor When 1 Then LanCcBancaria.Ds_Historico Else LanCaixaGeral.Ds_Historico End As Ds_Historico")
        sql.AppendLine("       ,Case Pagamento.No_PagamentoPor When 1 Then LanCcBancaria.Ic_Conciliado Else LanCaixaGeral.Ic_Conciliado End As Ic_Conciliado")
        sql.AppendLine("       ,LanCcBancaria.Cd_Banco")
        sql.AppendLine("       ,LanCcBancaria.Cd_Agencia")
        sql.AppendLine("       ,LanCcBancaria.Cd_Conta")
        sql.AppendLine("       ,LanCcBancaria.Cd_TipoLanCCBancaria")
        sql.AppendLine("       ,LanCcBancaria.Id_Lancamento")
        sql.AppendLine("	   ,Pessoa.Nm_Pessoa")
        sql.AppendLine("FROM   Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeConta  ON PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("               And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN Pessoa on Pessoa.Cd_Pessoa  = PagamentoDeConta.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN PagamentoPorCaixa PagamentoPorCaixa ON PagamentoPorCaixa.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("              And PagamentoPorCaixa.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("              And LanCaixaGeral.No_LancamentoCaixaGeral = PagamentoPorCaixa.No_LancamentoCaixaGeral")
        sql.AppendLine("       LEFT JOIN PagamentoPorLanCcBancaria PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("              And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       LEFT JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("              And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")

        ' aux again decides between WHERE and And, so any subset of the three filters produces
        ' valid SQL, and all zeros returns every linked payment.
        Dim aux As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If aux = False Then
                sql.Append("WHERE    ")
                aux = True
            Else
                sql.Append("         And ")
            End If

            sql.Append(" Pagamento.Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        End If

        If CdPagamento <> Nothing Then
            If aux = False Then
                sql.Append("WHERE    ")
                aux = True
            Else
                sql.Append("         And ")
            End If

            sql.Append(" Pagamento.Cd_Pagamento= ").AppendLine(CdPagamento)
        End If

        If NoContaAPagar <> Nothing Then
            If aux = False Then
                sql.Append("WHERE    ")
                aux = True
            Else
                sql.Append("         And ")
            End If

            sql.Append(" PagamentoDeConta.No_ContasAPagar = ").AppendLine(NoContaAPagar)
        End If

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Counts PagamentoPorLanCcBancaria rows whose No_LanCcBancaria equals the one linked to the
    ''' given payment, and the given payment itself is included in the count. For example, three
    ''' payments tied to one bank entry give 3, and a payment with no bank link gives 0, because
    ''' comparing with NULL matches no row.
    ''' </summary>
    Friend Shared Function _obterQuantidadePagamentoMesmoLancamentoBancarioSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT Isnull(COUNT(*),0) As Qt_PagamentoMesmoLancamentoBancario")
        sql.AppendLine("FROM   PagamentoPorLanCcBancaria")
        ' The subquery must yield at most one row for the key pair. More than one row makes SQL
        ' Server raise an error instead of returning a count.
        sql.AppendLine("WHERE  No_LanCcBancaria = (SELECT No_LanCcBancaria")
        sql.AppendLine("                           FROM PagamentoPorLanCcBancaria")
        sql.AppendLine("                           WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                                 And Cd_Pagamento = @CdPagamento)")

        Return sql.ToString()
    End Function
#End Region

End Class
