' Builds the T-SQL text for the reads, writes and repair statements run against the Abastecimento
' table and returns it as a string, leaving execution and parameter binding to the caller. Each
' shared method assembles one statement, or a short batch, in a StringBuilder. Most emit named
' parameters such as @CdPessoaUsuaria, and the caller must bind a value for every name that
' appears in the returned text. The optional arguments of the filtering builders only decide which
' predicates are written: 0, -1, an empty string or the default date mean "no filter". Several
' methods work in pairs on the same columns: POS marking and its timeout reset, computer marking
' and the pending-list checksum, and the per-record checksum write and its validation.
Imports System.Text

''' <summary>
''' Holds no fields or instance state; every member is a Shared function that only builds text.
''' Calls can come in any order, and nothing carries over from one call to the next.
''' </summary>
Friend Class AbastecimentoDALSQL

    ''' <summary>
    ''' Returns a batch that reads and advances the 'Cd_Abastecimento' counter in SequenciadorGeral.
    ''' The single result set holds the value before the increment, and that value is the new
    ''' identifier.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        ' The read and the update sit in one transaction so the locks taken by the SELECT are held
        ' until the increment is committed.
        sql.AppendLine("BEGIN TRAN")
        sql.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        ' UPDLOCK with HOLDLOCK makes a second caller running the same batch wait at this SELECT
        ' until the first commits. Without them, two callers could read the same number before
        ' either increments it, and both would get the same identifier.
        sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        sql.AppendLine("WHERE   Nm_Atributo = 'Cd_Abastecimento'")

        ' The increment runs after the value was returned. For example, if No_Sequencial holds 41,
        ' the caller reads 41 and the stored counter becomes 42 for the next caller.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Abastecimento'")
        sql.AppendLine("COMMIT TRAN")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Builds the main search over fuelings, joined to the cashier session, the three person roles
    ''' and the product. Each optional argument adds one AND-ed predicate only when it differs from
    ''' its "no filter" value. The argument values are never written into the text: each added
    ''' predicate names its own parameter, so the caller binds only the parameters whose filters
    ''' were switched on. The default date #12:00:00 AM# is DateTime's minimum value, midnight of 1
    ''' January of year 1.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLSelect(Optional ByVal CdAbastecimento As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtTerminoInicial As DateTime = #12:00:00 AM#, Optional DtTerminoFinal As DateTime = #12:00:00 AM#, Optional ByVal NmFuncionarioAbasteceu As String = "", Optional ByVal NmFuncionarioFezAfericao As String = "", Optional ByVal NmProduto As String = "", Optional ByVal NoContador As Int32 = 0, Optional ByVal IcBaixado As Int32 = -1, Optional ByVal IcAcertado As Int32 = -1, Optional CdBico As Int32 = 0, Optional CdFuncionarioAbasteceu As Int32 = 0, Optional CdFuncionarioCaixa As Int32 = 0, Optional CdCaixa As Int32 = 0, Optional VlAbastecimento As Decimal = 0, Optional IcAbastecimentoParaVendaPOS As Boolean = False, Optional DsIdentificadorTerminalTEF As String = "", Optional NmComputadorMarcou As String = "", Optional IcAbastecimentoQuePodemSerBaixadoComoAfericao As Boolean = False, Optional IcOrdenarDescrescente As Boolean = False) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        ' TOP is placed only for the POS listing. The same flag adds the POS predicates further
        ' down, so the POS list holds at most eight rows in the order chosen at the end.
        If IcAbastecimentoParaVendaPOS Then sql.AppendLine("       Top 8")
        sql.AppendLine("       Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Abastecimento.Cd_Agencia,")
        sql.AppendLine("       Abastecimento.Cd_Banco,")
        sql.AppendLine("       Abastecimento.Cd_Bico,")
        sql.AppendLine("       Abastecimento.Cd_Caixa,")
        sql.AppendLine("       Abastecimento.Cd_Cmc7,")
        sql.AppendLine("       Abastecimento.Cd_Conta,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioAbasteceu,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioFezAfericao,")
        sql.AppendLine("       Abastecimento.Cd_Kardex,")
        sql.AppendLine("       Abastecimento.Cd_Produto,")
        sql.AppendLine("       Abastecimento.Cd_SisTubulacao,")
        sql.AppendLine("       Abastecimento.Cd_Veiculo,")
        sql.AppendLine("       Abastecimento.De_EnderecoLogicoBico,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorCartao,")
        sql.AppendLine("       Abastecimento.Ds_PosicaoDosDadosDeIdentificacao,")
        sql.AppendLine("       Abastecimento.Dt_Termino,")
        sql.AppendLine("       Abastecimento.Fl_TipoPedidoFeitoAutomacao,")
        sql.AppendLine("       Abastecimento.Ic_Afericao,")
        sql.AppendLine("       Abastecimento.Ic_BaixaAutomatica,")
        sql.AppendLine("       Abastecimento.Ic_Baixado,")
        sql.AppendLine("       Abastecimento.Ic_Marcado,")
        sql.AppendLine("       Abastecimento.Ic_Acertado,")
        sql.AppendLine("       Abastecimento.Ic_Sincronizado,")
        sql.AppendLine("       Abastecimento.Nm_IdDocumento,")
        sql.AppendLine("       Abastecimento.No_Bomba,")
        sql.AppendLine("       Abastecimento.No_AcertoAbastecimento,")
        sql.AppendLine("       Abastecimento.No_ChecksumPAF,")
        sql.AppendLine("       Abastecimento.No_Contador,")
        sql.AppendLine("       Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("       Abastecimento.No_EncerranteInicial,")
        sql.AppendLine("       Abastecimento.No_Hodometro,")
        sql.AppendLine("       Abastecimento.No_Mangueira,")
        sql.AppendLine("       Abastecimento.No_SequenciaDeEncerrante,")
        sql.AppendLine("       Abastecimento.No_Tanque,")
        sql.AppendLine("       Abastecimento.No_TipoPagamento,")
        sql.AppendLine("       Abastecimento.No_TipoVencimento,")
        sql.AppendLine("       Abastecimento.Qt_Litros,")
        sql.AppendLine("       Abastecimento.Qt_LitrosAutomacao,")
        sql.AppendLine("       Abastecimento.Qt_TempoSegundos,")
        sql.AppendLine("       Abastecimento.Tp_OrigemRegistro,")
        sql.AppendLine("       Abastecimento.Tx_DescontoAbastecimento,")
        sql.AppendLine("       Abastecimento.Vl_Preco,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       Abastecimento.Cd_CaixaOrigem,")
        sql.AppendLine("       Abastecimento.Ic_MarcadoPOS,")
        sql.AppendLine("       Abastecimento.Dt_TimeOutMarcadoPOS,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioRecebeu,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorTerminalTEF,")
        sql.AppendLine("       Abastecimento.No_Recebimento,")
        sql.AppendLine("       Abastecimento.Nm_ComputadorMarcou,")
        sql.AppendLine("       Abastecimento.Dt_Afericao,")
        sql.AppendLine("       Abastecimento.Cd_DesbloqueioBico,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorRfidCliente,")
        sql.AppendLine("       Abastecimento.Cd_ClienteFidelidade,")
        sql.AppendLine("       Abastecimento.Vl_UnitTabela,")
        ' Turns the numeric origin code into a label: 1 AUTOMACAO, 2 GERADO DIF, 3 DIGITADO, 4
        ' REMANESCENTE, and any other value an empty string.
        sql.AppendLine("       Case When Tp_OrigemRegistro = 1 Then 'AUTOMACAO' When Tp_OrigemRegistro = 2 Then 'GERADO DIF' When Tp_OrigemRegistro = 3 Then 'DIGITADO' When Tp_OrigemRegistro = 4 Then 'REMANESCENTE' Else '' End As DsOrigemRegistro,")
        sql.AppendLine("       FuncionarioAbasteceu.Nm_Pessoa As NmFuncionarioAbasteceu,")
        sql.AppendLine("       FuncionarioFezAfericao.Nm_Pessoa As NmFuncionarioFezAfericao,")
        ' Style 103 of CONVERT gives the cashier opening date as dd/mm/yyyy text rather than a
        ' datetime. The column is NULL when the fueling has no matching Caixa row.
        sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) As Dt_Abertura,")
        sql.AppendLine("       FuncionarioCaixa.Nm_Pessoa As Nm_FuncionarioCaixa,")
        sql.AppendLine("       Caixa.No_Sequencial,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Produto.Cd_Unidade,")
        sql.AppendLine("       Produto.Ds_SiglaProduto,")
        sql.AppendLine("       Produto.Cd_GrupoProdutoTef,")
        ' BINARY_CHECKSUM(*) is computed over every column of every table in the FROM clause for
        ' each row. A change in the fueling or in any joined row usually changes No_CheckSum, but
        ' equal values do not prove the rows are equal.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Abastecimento")
        ' All joins are LEFT so a fueling with no cashier session, employee or product still
        ' appears, with NULLs in the joined columns. Caixa and Produto are matched on both the
        ' user code and their own code.
        sql.AppendLine("       LEFT JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioCaixa ON FuncionarioCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioAbasteceu ON FuncionarioAbasteceu.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioFezAfericao ON FuncionarioFezAfericao.Cd_Pessoa = Abastecimento.Cd_FuncionarioFezAfericao")
        sql.AppendLine("       LEFT JOIN Produto ON Produto.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                         And Produto.Cd_Produto = Abastecimento.Cd_Produto")

        ' blnCriterio records whether a WHERE has been written yet. The first active filter writes
        ' "WHERE" and each later one writes "And". For example, CdPessoaUsuaria 5 with NmProduto
        ' "GAS" gives "WHERE Abastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' Produto.Nm_Produto Like @NmProduto". With no active filter, no WHERE appears and ORDER
        ' BY follows the joins directly.
        Dim blnCriterio As Boolean
        If CdAbastecimento <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_Abastecimento=@CdAbastecimento")

        End If

        If CdPessoaUsuaria <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' The date filter is added only when both bounds are set; if only one is set, no date
        ' filter is applied. BETWEEN includes both ends, so rows ending exactly at @DtTerminoFinal
        ' are kept.
        If DtTerminoInicial <> #12:00:00 AM# And DtTerminoFinal <> #12:00:00 AM# Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Dt_Termino Between @DtTerminoInicial AND @DtTerminoFinal")

        End If


        ' The SQL adds no wildcards around the parameter, so any % or _ must already be in the
        ' bound value. A value without wildcards behaves like an exact match.
        If NmFuncionarioAbasteceu <> String.Empty Then


            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("FuncionarioAbasteceu.Nm_Pessoa Like @NmFuncionarioAbasteceu")

        End If

        If NmFuncionarioFezAfericao <> String.Empty Then


            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("FuncionarioFezAfericao.Nm_Pessoa Like @NmFuncionarioFezAfericao")

        End If

        If NmProduto <> String.Empty Then


            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Produto.Nm_Produto Like @NmProduto")

        End If

        If NoContador <> 0 Then


            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.No_Contador=@NoContador")

        End If

        ' Here -1 is the "no filter" value, because 0 is a real state to search for. Any other
        ' value compares Ic_Baixado directly with @IcBaixado.
        If IcBaixado <> -1 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            sql.AppendLine("Abastecimento.Ic_Baixado = @IcBaixado")

        End If

        If IcAcertado <> -1 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            ' IsNull maps a NULL Ic_Acertado to 0, so searching with 0 also returns rows where the
            ' flag was never set.
            sql.AppendLine("IsNull(Abastecimento.Ic_Acertado,0) = @IcAcertado")

        End If

        If CdBico <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            sql.AppendLine("Abastecimento.Cd_Bico = @CdBico")

        End If

        If CdFuncionarioAbasteceu <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            sql.AppendLine("Abastecimento.Cd_FuncionarioAbasteceu = @CdFuncionarioAbasteceu")

        End If

        If CdFuncionarioCaixa <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            ' Caixa comes from a LEFT JOIN, but this predicate is false when Caixa is NULL.
            ' Fuelings without a cashier session therefore drop out whenever this filter is
            ' active.
            sql.AppendLine("Caixa.Cd_Funcionario = @CdFuncionarioCaixa")

        End If

        If CdCaixa <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            sql.AppendLine("Abastecimento.Cd_Caixa = @CdCaixa")

        End If

        ' The value is compared for exact equality with Vl_Total. A search value of 0 cannot
        ' filter for zero-value fuelings, because 0 means no filter.
        If VlAbastecimento <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            sql.AppendLine("Abastecimento.Vl_Total = @VlAbastecimento")

        End If

        If NmComputadorMarcou <> String.Empty Then


            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            ' Keeps rows that no computer has marked plus those marked by the given computer, so
            ' each station sees free fuelings and its own selections.
            sql.AppendLine("(Abastecimento.Nm_ComputadorMarcou Is NULL Or Abastecimento.Nm_ComputadorMarcou = @NmComputadorMarcou)")

        End If

        ' The POS listing keeps fuelings that no employee has received, that are not origin 4,
        ' that have no receipt number, that finished recently, and that are either free or already
        ' reserved by the same TEF terminal. @DsIdentificadorTerminalTEF must be bound whenever
        ' this flag is set.
        If IcAbastecimentoParaVendaPOS Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            sql.AppendLine("IsNull(Abastecimento.Cd_FuncionarioRecebeu,0) = 0 ")
            sql.AppendLine("And Abastecimento.Tp_OrigemRegistro <> 4")
            sql.AppendLine("And Abastecimento.No_Recebimento Is NULL")
            ' DATEDIFF counts minute boundaries crossed between the end time and the server clock.
            ' A fueling that ended at 10:00 counts as 15 at 10:15:59 and is kept; at 10:16:00 it
            ' counts as 16 and leaves the list.
            sql.AppendLine("And DATEDIFF(MINUTE ,Dt_Termino , GetDate()) <= 15")
            ' A row reserved by _atualizarAndamentoAbastecimentoParaVendaPOSAtualSQL stays visible
            ' only to the terminal that reserved it, until the timeout reset clears Ic_MarcadoPOS.
            sql.AppendLine("And (IsNull(Abastecimento.Ic_MarcadoPOS,0) = 0 Or Ds_IdentificadorTerminalTEF = @DsIdentificadorTerminalTEF)")

        End If

        If IcAbastecimentoQuePodemSerBaixadoComoAfericao Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE   ")
                blnCriterio = True

            Else
                sql.AppendLine("        And ")

            End If

            ' Restricts the list to fuelings not yet tied to a receipt number.
            sql.AppendLine("Abastecimento.No_Recebimento Is NULL")
        End If

        ' With descending order, the newest identifiers come first. Otherwise rows follow the pump
        ' counter, and rows with equal counters have no fixed order.
        If IcOrdenarDescrescente Then
            sql.AppendLine("Order By Abastecimento.Cd_Abastecimento desc")
        Else
            sql.AppendLine("Order By Abastecimento.No_Contador")
        End If


        Return sql.ToString()

    End Function

    Friend Overloads Shared Function _consultarAbastecimentoAgrupadoPorFuncionarioSQL(Optional CdFuncionarioCaixa As Int32 = 0) As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Cd_FuncionarioAbasteceu,")
        sql.AppendLine("       Nm_Pessoa As Nm_FuncionarioAbasteceu,")
        ' A NULL Ic_Marcado counts as unmarked. For example, rows with Ic_Marcado NULL, 0 and 1
        ' and values 10, 20 and 30 give Qt_NaoMarcado 2, Vl_NaoMarcado 30, Qt_Marcado 1 and
        ' Vl_Marcado 30.
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) = 0 Then 1")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Qt_NaoMarcado,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) = 0 Then Abastecimento.Vl_Total")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Vl_NaoMarcado,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) <> 0 Then 1")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Qt_Marcado,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) <> 0 Then Abastecimento.Vl_Total")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Vl_Marcado")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu ")
        sql.AppendLine("       LEFT JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("Where  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Ic_Baixado = 0")

        ' When the cashier filter is active, the LEFT JOINed Caixa must match. Fuelings without a
        ' cashier session are then excluded from the counts.
        If CdFuncionarioCaixa <> 0 Then
            sql.AppendLine("And Caixa.Cd_Funcionario = @CdFuncionarioCaixa")
        End If

        sql.AppendLine("Group By Cd_FuncionarioAbasteceu,")
        sql.AppendLine("         Nm_Pessoa")
        sql.AppendLine("")
        ' The second SELECT has no GROUP BY, so it always returns exactly one row. When no fueling
        ' qualifies, its sums come back NULL rather than 0.
        sql.AppendLine("UNION ALL")
        sql.AppendLine("")
        sql.AppendLine("Select 0 As Cd_FuncionarioAbasteceu,")
        sql.AppendLine("       'TODOS' As Nm_FuncionarioAbasteceu,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) = 0 Then 1")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Qt_NaoMarcado,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) = 0 Then Abastecimento.Vl_Total")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Vl_NaoMarcado,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) <> 0 Then 1")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Qt_Marcado,")
        sql.AppendLine("	   Sum(Case When IsNull(Abastecimento.Ic_Marcado,0) <> 0 Then Abastecimento.Vl_Total")
        sql.AppendLine("	        Else 0")
        sql.AppendLine("	       End) As Vl_Marcado")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu ")
        sql.AppendLine("       LEFT JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("Where  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Ic_Baixado = 0")

        ' The cashier filter is repeated here so the total row covers the same fuelings as the
        ' grouped rows above it.
        If CdFuncionarioCaixa <> 0 Then
            sql.AppendLine("And Caixa.Cd_Funcionario = @CdFuncionarioCaixa")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Builds the same column list and joins as the main search, but filters only by identifier and
    ''' user, for loading a single record. ByRef makes no difference here because the arguments are
    ''' only read.
    ''' </summary>
    Friend Overloads Shared Function _obterSQLSelect(ByRef CdAbastecimento As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Abastecimento.Cd_Agencia,")
        sql.AppendLine("       Abastecimento.Cd_Banco,")
        sql.AppendLine("       Abastecimento.Cd_Bico,")
        sql.AppendLine("       Abastecimento.Cd_Caixa,")
        sql.AppendLine("       Abastecimento.Cd_Cmc7,")
        sql.AppendLine("       Abastecimento.Cd_Conta,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioAbasteceu,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioFezAfericao,")
        sql.AppendLine("       Abastecimento.Cd_Kardex,")
        sql.AppendLine("       Abastecimento.Cd_Produto,")
        sql.AppendLine("       Abastecimento.Cd_SisTubulacao,")
        sql.AppendLine("       Abastecimento.Cd_Veiculo,")
        sql.AppendLine("       Abastecimento.De_EnderecoLogicoBico,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorCartao,")
        sql.AppendLine("       Abastecimento.Ds_PosicaoDosDadosDeIdentificacao,")
        sql.AppendLine("       Abastecimento.Dt_Termino,")
        sql.AppendLine("       Abastecimento.Fl_TipoPedidoFeitoAutomacao,")
        sql.AppendLine("       Abastecimento.Ic_Afericao,")
        sql.AppendLine("       Abastecimento.Ic_BaixaAutomatica,")
        sql.AppendLine("       Abastecimento.Ic_Baixado,")
        sql.AppendLine("       Abastecimento.Ic_Marcado,")
        sql.AppendLine("       Abastecimento.Ic_Acertado,")
        sql.AppendLine("       Abastecimento.Ic_Sincronizado,")
        sql.AppendLine("       Abastecimento.Nm_IdDocumento,")
        sql.AppendLine("       Abastecimento.No_Bomba,")
        sql.AppendLine("       Abastecimento.No_AcertoAbastecimento,")
        sql.AppendLine("       Abastecimento.No_ChecksumPAF,")
        sql.AppendLine("       Abastecimento.No_Contador,")
        sql.AppendLine("       Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("       Abastecimento.No_EncerranteInicial,")
        sql.AppendLine("       Abastecimento.No_Hodometro,")
        sql.AppendLine("       Abastecimento.No_Mangueira,")
        sql.AppendLine("       Abastecimento.No_SequenciaDeEncerrante,")
        sql.AppendLine("       Abastecimento.No_Tanque,")
        sql.AppendLine("       Abastecimento.No_TipoPagamento,")
        sql.AppendLine("       Abastecimento.No_TipoVencimento,")
        sql.AppendLine("       Abastecimento.Qt_Litros,")
        sql.AppendLine("       Abastecimento.Qt_LitrosAutomacao,")
        sql.AppendLine("       Abastecimento.Qt_TempoSegundos,")
        sql.AppendLine("       Abastecimento.Tp_OrigemRegistro,")
        sql.AppendLine("       Abastecimento.Tx_DescontoAbastecimento,")
        sql.AppendLine("       Abastecimento.Vl_Preco,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       Abastecimento.Cd_CaixaOrigem,")
        sql.AppendLine("       Abastecimento.Ic_MarcadoPOS,")
        sql.AppendLine("       Abastecimento.Dt_TimeOutMarcadoPOS,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioRecebeu,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorTerminalTEF,")
        sql.AppendLine("       Abastecimento.No_Recebimento,")
        sql.AppendLine("       Abastecimento.Nm_ComputadorMarcou,")
        sql.AppendLine("       Abastecimento.Dt_Afericao,")
        sql.AppendLine("       Abastecimento.Cd_DesbloqueioBico,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorRfidCliente,")
        sql.AppendLine("       Abastecimento.Cd_ClienteFidelidade,")
        sql.AppendLine("       Abastecimento.Vl_UnitTabela,")
        sql.AppendLine("       Case When Tp_OrigemRegistro = 1 Then 'AUTOMACAO' When Tp_OrigemRegistro = 2 Then 'GERADO DIF' When Tp_OrigemRegistro = 3 Then 'DIGITADO' When Tp_OrigemRegistro = 4 Then 'REMANESCENTE' Else '' End As DsOrigemRegistro,")
        sql.AppendLine("       FuncionarioAbasteceu.Nm_Pessoa As NmFuncionarioAbasteceu,")
        sql.AppendLine("       FuncionarioFezAfericao.Nm_Pessoa As NmFuncionarioFezAfericao,")
        sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) As Dt_Abertura,")
        sql.AppendLine("       FuncionarioCaixa.Nm_Pessoa As Nm_FuncionarioCaixa,")
        sql.AppendLine("       Caixa.No_Sequencial,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Produto.Cd_Unidade,")
        sql.AppendLine("       Produto.Ds_SiglaProduto,")
        sql.AppendLine("       Produto.Cd_GrupoProdutoTef,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       LEFT JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioCaixa ON FuncionarioCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioAbasteceu ON FuncionarioAbasteceu.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioFezAfericao ON FuncionarioFezAfericao.Cd_Pessoa = Abastecimento.Cd_FuncionarioFezAfericao")
        sql.AppendLine("       LEFT JOIN Produto ON Produto.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Produto.Cd_Produto = Abastecimento.Cd_Produto")

        ' Follows the same WHERE/And rule as the main search. If both arguments are 0, the text
        ' has no WHERE and returns every fueling.
        Dim blnCriterio As Boolean
        If CdAbastecimento <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_Abastecimento=@CdAbastecimento")

        End If

        If CdPessoaUsuaria <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns the raw Abastecimento columns with no joins, no origin label and no checksum column,
    ''' filtered by identifier and user. The zero-means-no-filter rule is the same as in the other
    ''' key lookups.
    ''' </summary>
    Friend Overloads Shared Function _existeSQLSelect(ByRef CdAbastecimento As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Abastecimento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Cd_Agencia,")
        sql.AppendLine("       Abastecimento.Cd_Banco,")
        sql.AppendLine("       Abastecimento.Cd_Bico,")
        sql.AppendLine("       Abastecimento.Cd_Caixa,")
        sql.AppendLine("       Abastecimento.Cd_Cmc7,")
        sql.AppendLine("       Abastecimento.Cd_Conta,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioAbasteceu,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioFezAfericao,")
        sql.AppendLine("       Abastecimento.Cd_Kardex,")
        sql.AppendLine("       Abastecimento.Cd_Produto,")
        sql.AppendLine("       Abastecimento.Cd_SisTubulacao,")
        sql.AppendLine("       Abastecimento.Cd_Veiculo,")
        sql.AppendLine("       Abastecimento.De_EnderecoLogicoBico,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorCartao,")
        sql.AppendLine("       Abastecimento.Ds_PosicaoDosDadosDeIdentificacao,")
        sql.AppendLine("       Abastecimento.Dt_Termino,")
        sql.AppendLine("       Abastecimento.Fl_TipoPedidoFeitoAutomacao,")
        sql.AppendLine("       Abastecimento.Ic_Afericao,")
        sql.AppendLine("       Abastecimento.Ic_BaixaAutomatica,")
        sql.AppendLine("       Abastecimento.Ic_Baixado,")
        sql.AppendLine("       Abastecimento.Ic_Marcado,")
        sql.AppendLine("       Abastecimento.Ic_Acertado,")
        sql.AppendLine("       Abastecimento.Ic_Sincronizado,")
        sql.AppendLine("       Abastecimento.Nm_IdDocumento,")
        sql.AppendLine("       Abastecimento.No_AcertoAbastecimento,")
        sql.AppendLine("       Abastecimento.No_Bomba,")
        sql.AppendLine("       Abastecimento.No_ChecksumPAF,")
        sql.AppendLine("       Abastecimento.No_Contador,")
        sql.AppendLine("       Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("       Abastecimento.No_EncerranteInicial,")
        sql.AppendLine("       Abastecimento.No_Hodometro,")
        sql.AppendLine("       Abastecimento.No_Mangueira,")
        sql.AppendLine("       Abastecimento.No_SequenciaDeEncerrante,")
        sql.AppendLine("       Abastecimento.No_Tanque,")
        sql.AppendLine("       Abastecimento.No_TipoPagamento,")
        sql.AppendLine("       Abastecimento.No_TipoVencimento,")
        sql.AppendLine("       Abastecimento.Qt_Litros,")
        sql.AppendLine("       Abastecimento.Qt_LitrosAutomacao,")
        sql.AppendLine("       Abastecimento.Qt_TempoSegundos,")
        sql.AppendLine("       Abastecimento.Tp_OrigemRegistro,")
        sql.AppendLine("       Abastecimento.Tx_DescontoAbastecimento,")
        sql.AppendLine("       Abastecimento.Vl_Preco,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       Abastecimento.Cd_CaixaOrigem,")
        sql.AppendLine("       Abastecimento.Ic_MarcadoPOS,")
        sql.AppendLine("       Abastecimento.Dt_TimeOutMarcadoPOS,")
        sql.AppendLine("       Abastecimento.Cd_FuncionarioRecebeu,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorTerminalTEF,")
        sql.AppendLine("       Abastecimento.No_Recebimento,")
        sql.AppendLine("       Abastecimento.Nm_ComputadorMarcou,")
        sql.AppendLine("       Abastecimento.Dt_Afericao,")
        sql.AppendLine("       Abastecimento.Cd_DesbloqueioBico,")
        sql.AppendLine("       Abastecimento.Ds_IdentificadorRfidCliente,")
        sql.AppendLine("       Abastecimento.Cd_ClienteFidelidade,")
        sql.AppendLine("       Abastecimento.Vl_UnitTabela")
        sql.AppendLine("FROM   Abastecimento")

        Dim blnCriterio As Boolean
        If CdAbastecimento <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_Abastecimento=@CdAbastecimento")

        End If

        If CdPessoaUsuaria <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row checksum, for comparing against a value read earlier. It joins Caixa,
    ''' the two employee aliases and Produto, but not the cashier Pessoa alias that the full selects
    ''' use. Its input columns therefore differ from those behind No_CheckSum in _obterSQLSelect.
    ''' </summary>
    Friend Overloads Shared Function _obterNoCheckSumSQLSelect(ByRef CdAbastecimento As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       LEFT JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioAbasteceu ON FuncionarioAbasteceu.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioFezAfericao ON FuncionarioFezAfericao.Cd_Pessoa = Abastecimento.Cd_FuncionarioFezAfericao")
        sql.AppendLine("       LEFT JOIN Produto ON Produto.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Produto.Cd_Produto = Abastecimento.Cd_Produto")

        Dim blnCriterio As Boolean
        If CdAbastecimento <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_Abastecimento=@CdAbastecimento")

        End If

        If CdPessoaUsuaria <> 0 Then

            If blnCriterio = False Then

                sql.AppendLine("WHERE    ")
                blnCriterio = True

            Else
                sql.AppendLine("         And ")

            End If

            sql.AppendLine("Abastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString()

    End Function

    Friend Overloads Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO Abastecimento")
        sql.AppendLine("           (Cd_Abastecimento")
        sql.AppendLine("           ,Cd_Agencia")
        sql.AppendLine("           ,Cd_Banco")
        sql.AppendLine("           ,Cd_Bico")
        sql.AppendLine("           ,Cd_Caixa")
        sql.AppendLine("           ,Cd_Cmc7")
        sql.AppendLine("           ,Cd_Conta")
        sql.AppendLine("           ,Cd_FuncionarioAbasteceu")
        sql.AppendLine("           ,Cd_FuncionarioFezAfericao")
        sql.AppendLine("           ,Cd_Kardex")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_SisTubulacao")
        sql.AppendLine("           ,Cd_Veiculo")
        sql.AppendLine("           ,De_EnderecoLogicoBico")
        sql.AppendLine("           ,Ds_IdentificadorCartao")
        sql.AppendLine("           ,Ds_PosicaoDosDadosDeIdentificacao")
        sql.AppendLine("           ,Dt_Termino")
        sql.AppendLine("           ,Fl_TipoPedidoFeitoAutomacao")
        sql.AppendLine("           ,Ic_Afericao")
        sql.AppendLine("           ,Ic_BaixaAutomatica")
        sql.AppendLine("           ,Ic_Baixado")
        sql.AppendLine("           ,Ic_Marcado")
        sql.AppendLine("           ,Ic_Acertado")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_IdDocumento")
        sql.AppendLine("           ,No_AcertoAbastecimento")
        sql.AppendLine("           ,No_Bomba")
        sql.AppendLine("           ,No_ChecksumPAF")
        sql.AppendLine("           ,No_Contador")
        sql.AppendLine("           ,No_EncerranteFechamento")
        sql.AppendLine("           ,No_EncerranteInicial")
        sql.AppendLine("           ,No_Hodometro")
        sql.AppendLine("           ,No_Mangueira")
        sql.AppendLine("           ,No_SequenciaDeEncerrante")
        sql.AppendLine("           ,No_Tanque")
        sql.AppendLine("           ,No_TipoPagamento")
        sql.AppendLine("           ,No_TipoVencimento")
        sql.AppendLine("           ,Qt_Litros")
        sql.AppendLine("           ,Qt_LitrosAutomacao")
        sql.AppendLine("           ,Qt_TempoSegundos")
        sql.AppendLine("           ,Tp_OrigemRegistro")
        sql.AppendLine("           ,Tx_DescontoAbastecimento")
        sql.AppendLine("           ,Vl_Preco")
        sql.AppendLine("           ,Vl_Total")
        sql.AppendLine("           ,Cd_CaixaOrigem")
        sql.AppendLine("           ,Ic_MarcadoPOS")
        sql.AppendLine("           ,Dt_TimeOutMarcadoPOS")
        sql.AppendLine("           ,Cd_FuncionarioRecebeu")
        sql.AppendLine("           ,Ds_IdentificadorTerminalTEF")
        sql.AppendLine("           ,No_Recebimento")
        sql.AppendLine("           ,Nm_ComputadorMarcou")
        sql.AppendLine("           ,Dt_Afericao")
        sql.AppendLine("           ,Cd_DesbloqueioBico")
        sql.AppendLine("           ,Ds_IdentificadorRfidCliente")
        sql.AppendLine("           ,Cd_ClienteFidelidade")
        sql.AppendLine("           ,Vl_UnitTabela)")
        sql.AppendLine("VALUES")
        ' The write statements use underscore parameter names such as @Cd_Abastecimento, while the
        ' search builders use names such as @CdAbastecimento. The caller's parameter collection
        ' must match the style of each statement.
        sql.AppendLine("           (@Cd_Abastecimento")
        sql.AppendLine("           ,@Cd_Agencia")
        sql.AppendLine("           ,@Cd_Banco")
        sql.AppendLine("           ,@Cd_Bico")
        sql.AppendLine("           ,@Cd_Caixa")
        sql.AppendLine("           ,@Cd_Cmc7")
        sql.AppendLine("           ,@Cd_Conta")
        sql.AppendLine("           ,@Cd_FuncionarioAbasteceu")
        sql.AppendLine("           ,@Cd_FuncionarioFezAfericao")
        sql.AppendLine("           ,@Cd_Kardex")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_SisTubulacao")
        sql.AppendLine("           ,@Cd_Veiculo")
        sql.AppendLine("           ,@De_EnderecoLogicoBico")
        sql.AppendLine("           ,@Ds_IdentificadorCartao")
        sql.AppendLine("           ,@Ds_PosicaoDosDadosDeIdentificacao")
        sql.AppendLine("           ,@Dt_Termino")
        sql.AppendLine("           ,@Fl_TipoPedidoFeitoAutomacao")
        sql.AppendLine("           ,@Ic_Afericao")
        sql.AppendLine("           ,@Ic_BaixaAutomatica")
        sql.AppendLine("           ,@Ic_Baixado")
        sql.AppendLine("           ,@Ic_Marcado")
        sql.AppendLine("           ,@Ic_Acertado")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_IdDocumento")
        sql.AppendLine("           ,@No_AcertoAbastecimento")
        sql.AppendLine("           ,@No_Bomba")
        sql.AppendLine("           ,@No_ChecksumPAF")
        sql.AppendLine("           ,@No_Contador")
        sql.AppendLine("           ,@No_EncerranteFechamento")
        sql.AppendLine("           ,@No_EncerranteInicial")
        sql.AppendLine("           ,@No_Hodometro")
        sql.AppendLine("           ,@No_Mangueira")
        sql.AppendLine("           ,@No_SequenciaDeEncerrante")
        sql.AppendLine("           ,@No_Tanque")
        sql.AppendLine("           ,@No_TipoPagamento")
        sql.AppendLine("           ,@No_TipoVencimento")
        sql.AppendLine("           ,@Qt_Litros")
        sql.AppendLine("           ,@Qt_LitrosAutomacao")
        sql.AppendLine("           ,@Qt_TempoSegundos")
        sql.AppendLine("           ,@Tp_OrigemRegistro")
        sql.AppendLine("           ,@Tx_DescontoAbastecimento")
        sql.AppendLine("           ,@Vl_Preco")
        sql.AppendLine("           ,@Vl_Total")
        sql.AppendLine("           ,@Cd_CaixaOrigem")
        sql.AppendLine("           ,@Ic_MarcadoPOS")
        sql.AppendLine("           ,@Dt_TimeOutMarcadoPOS")
        sql.AppendLine("           ,@Cd_FuncionarioRecebeu")
        sql.AppendLine("           ,@Ds_IdentificadorTerminalTEF")
        sql.AppendLine("           ,@No_Recebimento")
        sql.AppendLine("           ,@Nm_ComputadorMarcou")
        sql.AppendLine("           ,@Dt_Afericao")
        sql.AppendLine("           ,@Cd_DesbloqueioBico")
        sql.AppendLine("           ,@Ds_IdentificadorRfidCliente")
        sql.AppendLine("           ,@Cd_ClienteFidelidade")
        sql.AppendLine("           ,@Vl_UnitTabela)")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Overwrites every non-key column from parameters, so the caller must bind all of them,
    ''' passing the current value for any column that should stay unchanged.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update Abastecimento")
        sql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        sql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        sql.AppendLine("      ,Cd_Bico = @Cd_Bico")
        sql.AppendLine("      ,Cd_Caixa = @Cd_Caixa")
        sql.AppendLine("      ,Cd_Cmc7 = @Cd_Cmc7")
        sql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        sql.AppendLine("      ,Cd_FuncionarioAbasteceu = @Cd_FuncionarioAbasteceu")
        sql.AppendLine("      ,Cd_FuncionarioFezAfericao = @Cd_FuncionarioFezAfericao")
        sql.AppendLine("      ,Cd_Kardex = @Cd_Kardex")
        sql.AppendLine("      ,Cd_Produto = @Cd_Produto")
        sql.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
        sql.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        sql.AppendLine("      ,De_EnderecoLogicoBico = @De_EnderecoLogicoBico")
        sql.AppendLine("      ,Ds_IdentificadorCartao = @Ds_IdentificadorCartao")
        sql.AppendLine("      ,Ds_PosicaoDosDadosDeIdentificacao = @Ds_PosicaoDosDadosDeIdentificacao")
        sql.AppendLine("      ,Dt_Termino = @Dt_Termino")
        sql.AppendLine("      ,Fl_TipoPedidoFeitoAutomacao = @Fl_TipoPedidoFeitoAutomacao")
        sql.AppendLine("      ,Ic_Afericao = @Ic_Afericao")
        sql.AppendLine("      ,Ic_BaixaAutomatica = @Ic_BaixaAutomatica")
        sql.AppendLine("      ,Ic_Baixado = @Ic_Baixado")
        sql.AppendLine("      ,Ic_Marcado = @Ic_Marcado")
        sql.AppendLine("      ,Ic_Acertado = @Ic_Acertado")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_IdDocumento = @Nm_IdDocumento")
        sql.AppendLine("      ,No_AcertoAbastecimento = @No_AcertoAbastecimento")
        sql.AppendLine("      ,No_Bomba = @No_Bomba")
        sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sql.AppendLine("      ,No_Contador = @No_Contador")
        sql.AppendLine("      ,No_EncerranteFechamento = @No_EncerranteFechamento")
        sql.AppendLine("      ,No_EncerranteInicial = @No_EncerranteInicial")
        sql.AppendLine("      ,No_Hodometro = @No_Hodometro")
        sql.AppendLine("      ,No_Mangueira = @No_Mangueira")
        sql.AppendLine("      ,No_SequenciaDeEncerrante = @No_SequenciaDeEncerrante")
        sql.AppendLine("      ,No_Tanque = @No_Tanque")
        sql.AppendLine("      ,No_TipoPagamento = @No_TipoPagamento")
        sql.AppendLine("      ,No_TipoVencimento = @No_TipoVencimento")
        sql.AppendLine("      ,Qt_Litros = @Qt_Litros")
        sql.AppendLine("      ,Qt_LitrosAutomacao = @Qt_LitrosAutomacao")
        sql.AppendLine("      ,Qt_TempoSegundos = @Qt_TempoSegundos")
        sql.AppendLine("      ,Tp_OrigemRegistro = @Tp_OrigemRegistro")
        sql.AppendLine("      ,Tx_DescontoAbastecimento = @Tx_DescontoAbastecimento")
        sql.AppendLine("      ,Vl_Preco = @Vl_Preco")
        sql.AppendLine("      ,Vl_Total = @Vl_Total")
        sql.AppendLine("      ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
        sql.AppendLine("      ,Ic_MarcadoPOS =@Ic_MarcadoPOS")
        sql.AppendLine("      ,Dt_TimeOutMarcadoPOS =@Dt_TimeOutMarcadoPOS")
        sql.AppendLine("      ,Cd_FuncionarioRecebeu =@Cd_FuncionarioRecebeu")
        sql.AppendLine("      ,Ds_IdentificadorTerminalTEF =@Ds_IdentificadorTerminalTEF")
        sql.AppendLine("      ,No_Recebimento =@No_Recebimento")
        sql.AppendLine("      ,Nm_ComputadorMarcou =@Nm_ComputadorMarcou")
        sql.AppendLine("      ,Dt_Afericao =@Dt_Afericao")
        sql.AppendLine("      ,Cd_DesbloqueioBico =@Cd_DesbloqueioBico")
        sql.AppendLine("      ,Ds_IdentificadorRfidCliente =@Ds_IdentificadorRfidCliente")
        sql.AppendLine("      ,Cd_ClienteFidelidade = @Cd_ClienteFidelidade")
        sql.AppendLine("      ,Vl_UnitTabela =@Vl_UnitTabela")
        ' The pair of identifier and user is the key for the update and the delete, so each
        ' statement touches at most the one matching record.
        sql.AppendLine("WHERE  Cd_Abastecimento = @Cd_Abastecimento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Removes a single fueling identified by the same key pair as the update.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("WHERE  Cd_Abastecimento = @Cd_Abastecimento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the closing meter reading of the most recent fueling on a nozzle, choosing the
    ''' latest by highest identifier rather than by end time. When the nozzle has no qualifying
    ''' fueling, the result set is empty.
    ''' </summary>
    Friend Overloads Shared Function SelectEncerranteAbastecimentoAnteriorSql() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   TOP 1")
        sql.AppendLine("         AbastecimentoAnterior.No_EncerranteFechamento")
        sql.AppendLine("FROM     Abastecimento AbastecimentoAnterior")
        sql.AppendLine("WHERE    AbastecimentoAnterior.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("         And AbastecimentoAnterior.Cd_Bico = @Cd_Bico")
        ' The integer 4 is appended after the line break, so it begins the next line of text. Rows
        ' of origin 4, labeled REMANESCENTE elsewhere in this class, are skipped when looking for
        ' the previous reading.
        sql.AppendLine("         And AbastecimentoAnterior.Tp_OrigemRegistro <>").Append(4)
        sql.AppendLine("ORDER BY AbastecimentoAnterior.Cd_Abastecimento Desc")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Stores a per-record checksum over a fixed string literal followed by a chosen list of
    ''' columns. Changes to columns outside that list do not alter the stored value.
    ''' </summary>
    Friend Overloads Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update Abastecimento")
        ' The literal and the column list here must stay identical, in order, to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or every validated record would report a
        ' difference.
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Abastecimento,Dt_Termino,Ic_Afericao,Ic_Baixado,No_EncerranteFechamento,No_EncerranteInicial,Qt_Litros,Qt_LitrosAutomacao,Tp_OrigemRegistro,Cd_Bico,Cd_SisTubulacao)")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Abastecimento = @Cd_Abastecimento")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' The table "checksum" is the row count of all of Abastecimento, across every user, stored
    ''' under Nm_Tabela 'Abastecimento'. Count never returns NULL, so IsNull leaves it unchanged.
    ''' </summary>
    Friend Overloads Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Abastecimento),0) FROM Abastecimento)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Abastecimento'")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Subtracts the stored count from the current count; 0 means they agree. For example, 120 rows
    ''' against a stored 118 gives 2. A missing CheckSumTabela row is read as 0, giving the full row
    ''' count.
    ''' </summary>
    Friend Overloads Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ABS(IsNull(Count(Cd_Abastecimento),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                                                            FROM   CheckSumTabela")
        sql.AppendLine("                                                            WHERE  CheckSumTabela.Nm_Tabela = 'Abastecimento'),0)) As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM Abastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Recomputes the record checksum and subtracts it from the stored No_ChecksumPAF after taking
    ''' absolute values. A NULL stored value counts as 0, and 0 means they match. No row comes back
    ''' when the key does not exist.
    ''' </summary>
    Friend Overloads Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Abastecimento,Dt_Termino,Ic_Afericao,Ic_Baixado,No_EncerranteFechamento,No_EncerranteInicial,Qt_Litros,Qt_LitrosAutomacao,Tp_OrigemRegistro,Cd_Bico,Cd_SisTubulacao)) As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento = @Cd_Abastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Marks one fueling as settled (Ic_Baixado 1) without touching any other column.
    ''' </summary>
    Friend Overloads Shared Function _baixarAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set   Ic_Baixado = 1")
        sql.AppendLine("Where Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Settles a fueling as a meter calibration: it sets the settled and calibration flags, records
    ''' who did it and when, and clears the stock link.
    ''' </summary>
    Friend Overloads Shared Function _baixarAbastecimentoComoAfericaoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Ic_Baixado = 1")
        sql.AppendLine("      ,Ic_Afericao = 1")
        ' Clearing Cd_Kardex detaches the fueling from any stock entry.
        sql.AppendLine("      ,Cd_Kardex = NULL")
        sql.AppendLine("      ,Cd_FuncionarioFezAfericao = @CdFuncionario")
        ' GetDate uses the database server clock, not the client's, for the calibration time.
        sql.AppendLine("      ,Dt_Afericao = GetDate()")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns a fueling to pending and clears the computer mark at the same time, so any station
    ''' can select it again.
    ''' </summary>
    Friend Overloads Shared Function _voltarAbastecimentoParaPendenteSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set   Ic_Baixado = 0")
        sql.AppendLine("     ,Nm_ComputadorMarcou = NULL")
        sql.AppendLine("Where Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Reads only the settled flag. An empty result means the key was not found, which differs from
    ''' a returned 0.
    ''' </summary>
    Friend Overloads Shared Function _verificarSeAbastecimentoFoiBaixadoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Ic_Baixado")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("Where Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _funcionarioCaixaComAbastecimentoPendenteSQL(ByVal CdPessoaUsuaria As Int32, ByVal CdFuncionario As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Distinct")
        sql.AppendLine("       Pessoa.Cd_Pessoa As Cd_FuncionarioAbasteceu,")
        ' The label joins the name and the code, for example "Name - 12". If the name is NULL, the
        ' whole label becomes NULL under default concatenation rules. The alias names the cashier
        ' employee even though it reads Abasteceu.
        sql.AppendLine("       Pessoa.Nm_Pessoa + ' - ' + Convert(Varchar,Pessoa.Cd_Pessoa) As Nm_FuncionarioAbasteceu")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Ic_Baixado = 0")
        sql.AppendLine("       And IsNull(Abastecimento.Ic_Acertado,0) = 0")
        ' INNER JOINs drop fuelings without a cashier session or whose cashier has no Pessoa row.
        sql.AppendLine("       And Caixa.Cd_Funcionario <> @CdFuncionario")
        sql.AppendLine("ORDER BY Nm_FuncionarioAbasteceu")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Moves a fueling to another cashier session in a batch of two updates: first the fueling
    ''' itself, then any Recebimento row linked through the fueling's No_Recebimento.
    ''' </summary>
    Friend Overloads Shared Function _transfererirAbasteimentoParaEsseCaixaSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update Abastecimento")
        sql.AppendLine("SET    Cd_Caixa = @CdCaixa")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("And Abastecimento.Cd_Abastecimento = @CdAbastecimento")
        ' When the fueling has no receipt number, the join finds nothing and only the first update
        ' has an effect. The batch opens no transaction of its own, so the caller decides whether
        ' both updates commit together.
        sql.AppendLine("Update Recebimento")
        sql.AppendLine("SET    Cd_Caixa = @CdCaixa")
        sql.AppendLine("From   Recebimento")
        sql.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("	                           AND Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       AND Abastecimento.Cd_Abastecimento = @CdAbastecimento")
        sql.AppendLine("")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Finds the end time of the latest fueling on a nozzle whose closing reading equals a given
    ''' value, on or before the reference day.
    ''' </summary>
    Friend Overloads Shared Function _obterHorarioAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT   TOP 1")
        sql.AppendLine("         Dt_Termino")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Cd_Bico = @CdBico")
        sql.AppendLine("         And No_EncerranteFechamento = @NoEncerranteAntesDescontinuidade")
        ' Converting both sides to Date drops the time, so any fueling on the reference day
        ' qualifies whatever its hour.
        sql.AppendLine("         And Convert(Date,Dt_Termino) <= Convert(Date,@DtReferencia)")
        sql.AppendLine("Order By Dt_Termino Desc")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the computed opening reading (closing reading minus liters rounded to two places) of
    ''' the latest fueling on a nozzle from the reference day on.
    ''' </summary>
    Friend Overloads Shared Function _conferirEncerranteAbastecimentoAposDescontinuidadeSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT   TOP 1")
        ' For example, a closing reading of 1050.37 with 20.374 liters gives 1050.37 - 20.37 =
        ' 1030.00.
        sql.AppendLine("         No_EncerranteFechamento - (Round (Qt_Litros,2))")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Cd_Bico = @CdBico")
        sql.AppendLine("         And Convert(Date,Dt_Termino) >= Convert(Date,@DtReferencia)")
        sql.AppendLine("ORDER BY Dt_Termino Desc")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Sets the encerrante sequence on the same row that
    ''' _conferirEncerranteAbastecimentoAposDescontinuidadeSQL selects, because the subquery repeats
    ''' its filter and ordering.
    ''' </summary>
    Friend Overloads Shared Function _corrigirQtLitrosESequenciaDeEncerranteSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update Abastecimento")
        sql.AppendLine("Set    No_SequenciaDeEncerrante = @NoSequenciaDeEncerrante")
        ' Only the subquery filters by user and nozzle. The outer WHERE matches on
        ' Cd_Abastecimento alone, using the one identifier the subquery returns.
        sql.AppendLine("Where  Cd_Abastecimento = (Select Top 1")
        sql.AppendLine("                                  Cd_Abastecimento")
        sql.AppendLine("                           From Abastecimento")
        sql.AppendLine("                           WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                                  And Cd_Bico = @CdBico")
        sql.AppendLine("                                  And Convert(Date,Dt_Termino) >= Convert(Date,@DtReferencia)")
        sql.AppendLine("                           ORDER BY Dt_Termino Desc)")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the identifier only while the fueling is still free: not settled, not received and
    ''' not reserved by a POS terminal, with NULLs counted as 0. An empty result means the fueling
    ''' is taken or does not exist.
    ''' </summary>
    Friend Overloads Shared Function _verificaSeAbastecimentoEstaPendenteSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Cd_Abastecimento")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento = @CdAbastecimento")
        sql.AppendLine("       And IsNull(Ic_Baixado,0) = 0")
        sql.AppendLine("       And IsNull(Cd_FuncionarioRecebeu,0) = 0")
        sql.AppendLine("       And IsNull(Ic_MarcadoPOS,0) = 0")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _atualizarAndamentoAbastecimentoParaVendaPOSAtualSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Ic_MarcadoPOS = 1")
        sql.AppendLine("      ,Ds_IdentificadorTerminalTEF = @DsIdentificadorTerminalTEF")
        ' For example, a sale time of 10:00 gives a timeout of 10:04. After that,
        ' _atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOSSQL may release the row.
        sql.AppendLine("      ,Dt_TimeOutMarcadoPOS = DATEADD(MINUTE,4,@DtVendaPOS)")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _obterValorTotalDoAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select  Vl_Total")
        sql.AppendLine("From    Abastecimento")
        sql.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOSSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Ic_MarcadoPOS = 0")
        sql.AppendLine("      ,Dt_TimeOutMarcadoPOS = NULL")
        sql.AppendLine("      ,Ds_IdentificadorTerminalTEF = NULL")
        sql.AppendLine("      ,No_Recebimento = NULL")
        sql.AppendLine("      ,Ic_Baixado = 0")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' A NULL timeout makes this comparison unknown, so rows never reserved are not touched.
        sql.AppendLine("       And Dt_TimeOutMarcadoPOS < @DtAtual")
        sql.AppendLine("       And IsNull(Cd_FuncionarioRecebeu,0) = 0")
        sql.AppendLine("       And IsNULL(Ic_MarcadoPOS,0) = 1")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the pump employee code, with NULL turned into 0. An empty result still means the key
    ''' was not found.
    ''' </summary>
    Friend Overloads Shared Function _obterCdFuncionarioDoAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select  IsNULL(Cd_FuncionarioAbasteceu,0) As Cd_FuncionarioAbasteceu")
        sql.AppendLine("From    Abastecimento")
        sql.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the stock entry code, with NULL turned into 0. A calibration settlement clears this
    ''' column, so it reads 0 afterwards.
    ''' </summary>
    Friend Overloads Shared Function _obterKardexDoAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select  IsNULL(Cd_Kardex,0) As Cd_Kardex")
        sql.AppendLine("From    Abastecimento")
        sql.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Abastecimento.Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Ties a fueling to a receipt and the employee who received it. Once Cd_FuncionarioRecebeu is
    ''' set, the POS listing, the pending check and the timeout release all skip the row.
    ''' </summary>
    Friend Overloads Shared Function _atualizarAbastecimentoComRecebimentoEFuncionarioRecebeuSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    No_Recebimento = @NoRecebimento")
        sql.AppendLine("      ,Cd_FuncionarioRecebeu = @CdFuncionarioRecebeu")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento = @CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Finds a fueling on a nozzle by exact opening and closing readings. Several rows can match
    ''' when readings repeat, and none when any value differs even slightly.
    ''' </summary>
    Friend Overloads Shared Function _obterCodigoAbastecimentoPeloEncerranteSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select  IsNull(Cd_Abastecimento,0) As Cd_Abastecimento")
        sql.AppendLine("From    Abastecimento")
        sql.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Abastecimento.Cd_Bico = @CdBico")
        sql.AppendLine("        And Abastecimento.No_EncerranteInicial = @NoEncerranteInicial")
        sql.AppendLine("        And Abastecimento.No_EncerranteFechamento = @NoEncerranteFinal")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists calibration fuelings from a comma-separated list of identifiers, with nozzle, product
    ''' and the previous closing reading on the same logical nozzle address. Unlike the other
    ''' builders, it places the user code and the list directly into the text instead of using
    ''' parameters.
    ''' </summary>
    Friend Overloads Shared Function _obterAbatecimentoQueForamBaixadoComoAfericaoSQL(ByVal CdPessoaUsuaria As Int32, ByVal DsListAbastecimento As String) As String
        Dim sql As New StringBuilder

        Dim dsListaSegura As New StringBuilder
        ' Only digits and commas are copied, and Nothing counts as empty. For example, "12, 15;x"
        ' becomes "12,15" before it is placed inside IN (...).
        For Each caractere As Char In If(DsListAbastecimento, String.Empty)
            If (caractere >= "0"c AndAlso caractere <= "9"c) OrElse caractere = ","c Then dsListaSegura.Append(caractere)
        Next

        sql.AppendLine("Select  Bico.Cd_Bico,")
        sql.AppendLine("        Bico.Cd_SisTubulacao,")
        sql.AppendLine("        Bico.Ds_Bico,")
        sql.AppendLine("        Bico.Ds_Bico,")
        sql.AppendLine("        Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("        (SELECT TOP 1")
        sql.AppendLine("                AbastecimentoAnterior.No_EncerranteFechamento")
        sql.AppendLine("         From   Abastecimento As AbastecimentoAnterior")
        sql.AppendLine("                Where AbastecimentoAnterior.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        ' The previous reading comes from the latest earlier fueling at the same logical nozzle
        ' address, of any origin. It is NULL when there is no earlier fueling.
        sql.AppendLine("                      And AbastecimentoAnterior.De_EnderecoLogicoBico = Abastecimento.De_EnderecoLogicoBico")
        sql.AppendLine("                      And AbastecimentoAnterior.Dt_Termino < Abastecimento.Dt_Termino")
        sql.AppendLine("        ORDER BY AbastecimentoAnterior.Dt_Termino Desc) As No_EncerranteAnterior,")
        sql.AppendLine("        Abastecimento.Qt_Litros,")
        sql.AppendLine("        Abastecimento.Vl_Preco,")
        sql.AppendLine("        Abastecimento.Vl_Total,")
        sql.AppendLine("        Produto.Cd_Produto,")
        sql.AppendLine("        Produto.Nm_Produto,")
        sql.AppendLine("        Produto.Cd_Unidade,")
        sql.AppendLine("        Abastecimento.Dt_Termino")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("         INNER Join Bico On Bico.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Bico.Cd_Bico = Abastecimento.Cd_Bico")
        ' Produto is reached through the nozzle's product, not the fueling's Cd_Produto, so the
        ' nozzle's current product is shown.
        sql.AppendLine("         INNER Join Produto On Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = Bico.Cd_Produto")
        ' Append after AppendLine writes the Int32 at the start of the next line, just before the
        ' following AppendLine's text.
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = ").Append(CdPessoaUsuaria)
        sql.AppendLine("         And Abastecimento.Cd_Abastecimento IN (").Append(dsListaSegura.ToString()).Append(")")
        ' Only rows flagged as calibration are returned, even if the list contains other
        ' identifiers.
        sql.AppendLine("         And Abastecimento.Ic_Afericao = 1")
        sql.AppendLine("ORDER BY Bico.Cd_Bico,")
        sql.AppendLine("         Abastecimento.Dt_Termino")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Sets Ic_Marcado to the bound value for a single fueling, used both to mark and to unmark.
    ''' This is the flag the per-employee summary splits on.
    ''' </summary>
    Friend Overloads Shared Function _marcarOuDesmarcarAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Ic_Marcado =@IcMarcar")
        sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento =@CdAbastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Clears the computer mark on all pending fuelings held by one computer. Settled fuelings keep
    ''' their mark.
    ''' </summary>
    Friend Overloads Shared Function _desmarcarTodosAbastecimentoDoNmComputadorSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Nm_ComputadorMarcou = NULL")
        sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And Ic_Baixado = 0")
        sql.AppendLine("       And Nm_ComputadorMarcou =@NmComputadorMarcou")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Writes the given computer name on one fueling. The main search and the pending checksum then
    ''' show that row only to this computer or to unmarked views.
    ''' </summary>
    Friend Overloads Shared Function _marcarOuDesmarcarAbastecimentoComNmComputadorSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Nm_ComputadorMarcou =@NmComputadorMarcou")
        sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento =@CdAbastecimento")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _consultarChecksumDaTabelaDeAbastecimento(ByVal CdFuncionarioCaixa As Int32, ByVal CdFuncionarioAbasteceu As Int32, ByVal CdBico As Int32) As String
        Dim sql As New StringBuilder

        ' CHECKSUM_AGG combines the per-row BINARY_CHECKSUM values, and IsNull turns the NULL
        ' result for an empty set into 0. A change in the visible rows usually changes the value,
        ' but equal values do not prove nothing changed.
        sql.AppendLine("Select IsNull(CHECKSUM_AGG(BINARY_CHECKSUM(*)), 0)")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("       LEFT JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        sql.AppendLine("Where  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Ic_Baixado = 0 ")
        ' This matches the computer rule used by the main search, so the checksum covers the same
        ' rows that search shows.
        sql.AppendLine("       And (Nm_ComputadorMarcou Is NULL Or Nm_ComputadorMarcou = @NmComputadorMarcou)")

        ' Each optional filter is appended without a separator keyword of its own because it
        ' starts with "And". A 0 argument omits that filter.
        If CdFuncionarioCaixa <> 0 Then sql.AppendLine("And Caixa.Cd_Funcionario = @CdFuncionarioCaixa")

        If CdFuncionarioAbasteceu <> 0 Then sql.AppendLine("And Abastecimento.Cd_FuncionarioAbasteceu = @CdFuncionarioAbasteceu")
        If CdFuncionarioAbasteceu <> 0 Then sql.AppendLine("And Abastecimento.Cd_FuncionarioAbasteceu = @CdFuncionarioAbasteceu")

        If CdBico <> 0 Then sql.AppendLine("And Abastecimento.Cd_Bico = @CdBico")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Marks as settled the pending fuelings of the bound user that appear on an outgoing invoice
    ''' item whose invoice has status 0, 1 or 4 and was issued on the server's current date.
    ''' </summary>
    Friend Overloads Shared Function _corrigirAbastecimentoBaixadoQueContinuarPendenteSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE Abastecimento")
        sql.AppendLine("SET    Ic_Baixado = 1")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Ic_Baixado = 0")
        sql.AppendLine("       And NotaSaida.No_StatusNFe IN(0,1,4)")
        ' Dt_Emissao is compared by date only, so invoices from earlier days are not used here.
        sql.AppendLine("       And Convert(Date,Dt_Emissao) = Convert(Date,GetDAte())")


        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Within one cashier session, returns settled fuelings to pending when they are not
    ''' calibrations, have a positive total and appear on neither an invoice item nor a receipt
    ''' item.
    ''' </summary>
    Friend Overloads Shared Function _corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupomSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("--Corrige abastecimento baixado que não esta nem em nota e nem em cupom")
        sql.AppendLine("UpDate  Abastecimento")
        sql.AppendLine("SET     Ic_Baixado = 0")
        sql.AppendLine("FROM    Abastecimento")
        sql.AppendLine("        LEFT JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("        LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Abastecimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("        And IsNull(Abastecimento.Ic_Baixado,0) = 1")
        sql.AppendLine("        And IsNull(Abastecimento.Ic_Afericao,0) = 0")
        sql.AppendLine("        And Abastecimento.Vl_Total > 0")
        ' These IS NULL tests on the LEFT JOINed keys keep only fuelings with no matching row in
        ' either item table.
        sql.AppendLine("        And ItemNotaSaida.Cd_Abastecimento Is NULL")
        sql.AppendLine("        And ItemCupomFiscal.Cd_Abastecimento Is NULL")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' A batch of two updates for one cashier session. The first marks pending fuelings as settled
    ''' when they sit on a receipt item where both item and receipt are not excluded; the second
    ''' does the same for invoice items whose invoice has status 0, 1 or 4.
    ''' </summary>
    Friend Overloads Shared Function _corrigeAbastecimentoBaixadoComoPendente() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE Abastecimento")
        sql.AppendLine("Set    Ic_Baixado = 1")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And Ic_Baixado = 0")
        ' Both exclusion flags must be 0; a fueling whose only receipt item or receipt is excluded
        ' stays pending.
        sql.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("")
        ' The second update runs after the first, so fuelings already settled through a receipt no
        ' longer match Ic_Baixado = 0 here.
        sql.AppendLine("Update Abastecimento")
        sql.AppendLine("Set    Ic_Baixado = 1")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And Ic_Baixado = 0")
        sql.AppendLine("       And NotaSaida.No_StatusNFe IN (0,1,4)")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Sums the totals of pending fuelings in one cashier session. IsNull returns 0 instead of NULL
    ''' when there are none.
    ''' </summary>
    Friend Overloads Shared Function _valorAbastecimentoPendenteSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNULL(Sum(Abastecimento.Vl_Total),0) As Vl_AbastecimentosPendentes")
        sql.AppendLine("FROM   Abastecimento ")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And Abastecimento.Ic_Baixado = 0")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Looks up loyalty client codes by RFID tag across every fueling. It does not filter by user
    ''' and can return one row for each fueling that carries the tag.
    ''' </summary>
    Friend Overloads Shared Function _obterClienteFidelidadeNoAbastecimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Cd_ClienteFidelidade")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("Where  Ds_IdentificadorRfidCliente = @DsIdentificadorRfidCliente")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the closing reading of the last automated or generated fueling (origins 1 and 2) on
    ''' a nozzle before the verification day, so it can serve as that day's starting reading.
    ''' </summary>
    Friend Overloads Shared Function _encerranteAnteriorAoDiaSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("--Consulta os abastecimentos pendentes")
        sql.AppendLine("SELECT   TOP 1 No_EncerranteFechamento")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Cd_Bico = @CdBico")
        sql.AppendLine("         And Convert(Date,Dt_Termino) < @DtVerificacao")
        ' Among fuelings with the same end time, the higher pump counter wins.
        sql.AppendLine("         And Tp_OrigemRegistro IN (1,2)")
        sql.AppendLine("ORDER BY Dt_Termino Desc,")
        sql.AppendLine("         No_Contador Desc")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns every column of a logical nozzle's automated and generated fuelings on one day, plus
    ''' any meter jump recorded as starting at that fueling's encerrante sequence.
    ''' </summary>
    Friend Overloads Shared Function _abastecimentosDoBicoNoDiaSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT   Abastecimento.*,")
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Qt_VariacaoEncerrante, 0) As Qt_VariacaoEncerrante")
        sql.AppendLine("FROM     Abastecimento")
        ' When no discontinuity matches, IsNull gives a variation of 0. If several discontinuity
        ' rows share the same later sequence, the fueling appears once for each of them.
        sql.AppendLine("         LEFT JOIN  DescontinuidadeEncerranteBico ON DescontinuidadeEncerranteBico.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And DescontinuidadeEncerranteBico.No_SequenciaDeEncerrantePosterior = Abastecimento.No_SequenciaDeEncerrante")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Abastecimento.De_EnderecoLogicoBico = @DeEnderecoLogicoBico")
        sql.AppendLine("         And Convert(Date,Abastecimento.Dt_Termino) = @DtVerificacao")
        sql.AppendLine("         And Abastecimento.Tp_OrigemRegistro IN (1,2)")
        ' The three sort keys give a stable order for the day even when end times or counters
        ' repeat.
        sql.AppendLine("ORDER BY Abastecimento.Dt_Termino,")
        sql.AppendLine("         Abastecimento.No_Contador,")
        sql.AppendLine("         Abastecimento.Cd_Abastecimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists fuelings that appear on more than one invoice item among invoices issued up to the
    ''' closing date, with how many items each has.
    ''' </summary>
    Friend Overloads Shared Function _baixaAbastecimentoDuplicidadeSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT   Cd_Abastecimento,")
        sql.AppendLine("         Count(Cd_Abastecimento) As Qt_BaixasDoAbastecimento")
        sql.AppendLine("FROM     ItemNotaSaida")
        sql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		                     AND NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("							 AND NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) <= @DtFechamento")
        sql.AppendLine("         And (Not ItemNotaSaida.Cd_Abastecimento Is Null)")
        sql.AppendLine("GROUP BY Cd_Abastecimento")
        ' HAVING keeps only the counts above 1. A fueling billed once, or never, is not listed.
        sql.AppendLine("HAVING   Count(Cd_Abastecimento) > 1")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Marks as settled every pending fueling of the user that sits on an invoice with status 0, 1
    ''' or 4, with no date or cashier limit.
    ''' </summary>
    Friend Overloads Shared Function _seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixadoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE Abastecimento")
        sql.AppendLine("SET    Ic_Baixado = 1")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Ic_Baixado = 0")
        sql.AppendLine("       And NotaSaida.No_StatusNFe IN(0,1,4)")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function QuantidadeAbastecimentoPendenteSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   IsNull(Sum(Abastecimento.Qt_Litros),0) As Qt_Litros")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Between with the same bound on both sides keeps a single calendar day, because the end
        ' time is first cut to a date.
        sql.AppendLine("         And Convert(Date,Dt_Termino) Between @DtLmc And @DtLmc")
        sql.AppendLine("         And Abastecimento.Ic_Baixado = 0")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _vendaDoBicoNoDiaSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   No_EncerranteFechamento,")
        sql.AppendLine("         Qt_Litros")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("         INNER JOIN Bico ON Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                        AND Abastecimento.Cd_Bico = Bico.Cd_Bico")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         AND Convert(Date,Dt_Termino) Between @DtLmc And @DtLmc")
        sql.AppendLine("         AND Abastecimento.Cd_Bico = @CdBico")
        sql.AppendLine("         AND Abastecimento.Cd_Produto = @CdProduto")
        sql.AppendLine("         AND Abastecimento.Tp_OrigemRegistro IN (1,2)")
        sql.AppendLine("ORDER BY Dt_Termino")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Sums the calibration liters on a nozzle for the day, with no origin or product filter.
    ''' Together with _somaDasVendasDoBicoNoDiaSQL it splits the day's volume into calibrations and
    ''' sales.
    ''' </summary>
    Friend Overloads Shared Function _somaDasAfericoesDoBicoNoDiaSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT IsNULL(Sum(Qt_Litros),0) As SomaQt_Litros")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN Bico On Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Convert(Date,Dt_Termino) Between @DtLmc And @DtLmc")
        sql.AppendLine("       And Bico.Cd_Bico = @CdBico")
        sql.AppendLine("       And Ic_Afericao <> 0")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Sums the liters sold (non-calibration, origins 1 and 2) for one nozzle and product on the
    ''' day, with 0 when nothing matches.
    ''' </summary>
    Friend Overloads Shared Function _somaDasVendasDoBicoNoDiaSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   IsNULL(Sum(Qt_Litros),0) As SomaQt_Litros")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("         INNER JOIN Bico On Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Convert(Date,Dt_Termino) Between @DtLmc And @DtLmc")
        sql.AppendLine("         And Abastecimento.Cd_Bico = @CdBico")
        sql.AppendLine("         And Abastecimento.Cd_Produto = @CdProduto")
        sql.AppendLine("         And Abastecimento.Tp_OrigemRegistro IN (1,2)")
        sql.AppendLine("         And Abastecimento.Ic_Afericao = 0")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists the distinct unit prices used on the day for a product, taking the product from the
    ''' nozzle rather than from the fueling.
    ''' </summary>
    Friend Overloads Shared Function _precosCombustivelSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   Abastecimento.Vl_Preco")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("         INNER JOIN Bico ON Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                        AND Abastecimento.Cd_Bico = Bico.Cd_Bico")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Convert(Date,Abastecimento.Dt_Termino) Between @DtLmc And @DtLmc")
        sql.AppendLine("         And Bico.Cd_Produto = @CdProduto")
        ' GROUP BY on the single selected column returns each price once, in no guaranteed order.
        sql.AppendLine("GROUP BY Abastecimento.Vl_Preco")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Sums the sales value of a product on one day, leaving out calibrations. With no qualifying
    ''' row the sum is NULL, not 0, because no IsNull is applied.
    ''' </summary>
    Friend Overloads Shared Function _somaDosValoresVendidosDoProdutoNoDiaEmMoedaSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT Sum(Abastecimento.Vl_Total) As SomaDeVl_Venda")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Convert(Date,Abastecimento.Dt_Termino) Between @DtLmc And @DtLmc")
        sql.AppendLine("       And Abastecimento.Cd_Produto = @CdProduto")
        sql.AppendLine("       And Abastecimento.Ic_Afericao = 0")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    Friend Overloads Shared Function _somaDosValoresVendidosDoProdutoNoMesEmMoedaSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT Sum(Abastecimento.Vl_Total) As SomaDeVl_Venda")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Produto = @CdProduto")
        sql.AppendLine("       And Convert(Date,Abastecimento.Dt_Termino) Between @DtInicial And @DtFinal")
        sql.AppendLine("       And Abastecimento.Ic_Afericao = 0")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the list price stored on the fueling, falling back to the pump price when the list
    ''' price is NULL.
    ''' </summary>
    Friend Overloads Shared Function _obterVlUnitTabelaNoAbastecimentoSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT IsNull(Vl_UnitTabela, Vl_Preco) As Vl_UnitTabela")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento = @CdAbastecimento")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

End Class
