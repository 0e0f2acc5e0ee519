' Builds the T-SQL text that keeps a cash register (Caixa) row's totals up to date and checks
' them. The SQL runs as stored sums first, then a difference, then a read of those stored values,
' then checks that list what stops the register from closing, and finally a recount of each total
' from the source tables that is compared with the stored value. Every statement uses the
' @CdPessoaUsuaria and @CdCaixa parameters, which the caller must bind. The difference statement
' reads Vl_TotCreditos and Vl_TotDebitos, so it reflects current values only after the totals
' update has run.
Imports System.Text

Partial Friend Class CaixaDALSQL

    ''' <summary>
    ''' Returns an UPDATE that stores the credit and debit sums on the one Caixa row matched by the
    ''' two key parameters. Each operand is wrapped in IsNULL, so a NULL component counts as 0 and
    ''' the totals themselves are never NULL. For example, Recebimentos 100, Vales 20, VendaCredito
    ''' 30 and a NULL OutrosCreditos give Vl_TotCreditos = 150.
    ''' </summary>
    Friend Shared Function _atualizaSomaDebitosECreditosSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("UPDATE Caixa")
        _SQL.AppendLine("SET    Vl_TotCreditos = IsNULL(Vl_Recebimentos,0) + IsNULL(Vl_Vales,0) + IsNULL(Vl_VendaCredito,0) + IsNULL(Vl_OutrosCreditos,0),")
        ' Vl_DescontoCF is the only component that is subtracted. Example: Produtos 50 + Servicos
        ' 10 + Combustiveis 80 + Pendentes 5 - Desconto 5, with the other components at 0, gives
        ' Vl_TotDebitos = 140.
        _SQL.AppendLine("       Vl_TotDebitos = IsNULL(Vl_TotProdutosVend,0) + IsNULL(Vl_TotServicos,0) + IsNULL(Vl_TotCombustiveisVend,0) + IsNULL(Vl_TotContasRec,0) + IsNULL(Vl_AbastecimentosPendentes,0) + IsNULL(Vl_Suprimento,0) + IsNULL(Vl_TotalEntrega,0) - IsNULL(Vl_DescontoCF,0) + IsNULL(Vl_OutrosDebitos,0)")
        _SQL.AppendLine("FROM   Caixa")
        _SQL.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns an UPDATE that stores Vl_Diferenca from the totals written by
    ''' _atualizaSomaDebitosECreditosSQL. No operand is wrapped in IsNULL here, so if any referenced
    ''' column is NULL, the standard SQL arithmetic makes Vl_Diferenca NULL.
    ''' </summary>
    Friend Shared Function _calcularDiferencaSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("UPDATE Caixa")
        ' The mode is read per row from the Caixa column. In mode 2 the surplus and shortage of
        ' the withdrawals are left out. With credits 150 and debits 140, mode 2 gives 10. Any
        ' other mode with Vl_SobraSangria 3 and Vl_FaltaSangria 1 gives 150 - 140 + 3 - 1 = 12.
        _SQL.AppendLine("SET    Vl_Diferenca =  (CASE WHEN No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 THEN  (Vl_TotCreditos - Vl_TotDebitos)")
        _SQL.AppendLine(vbTab & "                    ELSE (Vl_TotCreditos - Vl_TotDebitos + Vl_SobraSangria - Vl_FaltaSangria)")
        _SQL.AppendLine("                        END)")
        _SQL.AppendLine("FROM   Caixa")
        _SQL.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns a SELECT of the stored component and total columns for one Caixa row. It also
    ''' returns one computed column, Vl_AjusteSangria.
    ''' </summary>
    Friend Shared Function _obterTotalRecebidoPorCaixaSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Select")
        _SQL.AppendLine("       Vl_TotServicos")
        _SQL.AppendLine("      ,Vl_TotCombustiveisVend")
        _SQL.AppendLine("      ,Vl_TotProdutosVend")
        _SQL.AppendLine("      ,Vl_DescontoCF")
        _SQL.AppendLine("      ,Vl_Suprimento")
        _SQL.AppendLine("      ,Vl_TotContasRec")
        _SQL.AppendLine("      ,Vl_Recebimentos ")
        _SQL.AppendLine("      ,Vl_Vales")
        _SQL.AppendLine("      ,Vl_VendaCredito")
        _SQL.AppendLine("      ,Vl_AbastecimentosPendentes")
        _SQL.AppendLine("      ,Vl_OutrosDebitos")
        _SQL.AppendLine("      ,Vl_OutrosCreditos")
        _SQL.AppendLine("      ,Vl_TotCreditos")
        _SQL.AppendLine("      ,Vl_TotDebitos")
        _SQL.AppendLine("      ,Vl_Diferenca")
        ' Vl_AjusteSangria adds up the conferred amount minus the recorded amount for each
        ' withdrawal, then adds the unregistered withdrawals. Both sums default to 0 when no rows
        ' match. Example: 95 conferred against 100 recorded gives -5, and 20 unregistered then
        ' brings the result to 15. A withdrawal row with a NULL in either value produces NULL,
        ' which SUM skips.
        _SQL.AppendLine("      ,(SELECT IsNull(SUM(Vl_ConferenciaDeSangria - Vl_Sangria),0) FROM Sangria WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And Sangria.Cd_Caixa = Caixa.Cd_Caixa) +")
        _SQL.AppendLine("       (SELECT IsNull(SUM(Vl_Sangria),0) FROM SangriaNaoRegistrada WHERE SangriaNaoRegistrada.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And SangriaNaoRegistrada.Cd_Caixa = Caixa.Cd_Caixa) As Vl_AjusteSangria")
        _SQL.AppendLine("      ,Vl_TotalEntrega")
        _SQL.AppendLine("FROM   Caixa")
        _SQL.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns three SELECTs joined by UNION, each of which yields Ds_Erro message rows. An empty
    ''' result means none of the three conditions holds. UNION also removes duplicate messages.
    ''' </summary>
    Friend Shared Function _impedemFechamentoDoCaixaEInicioDeTurnoSQL(CdEmpresaUsuaria As Integer, CdCaixa As Integer) As String
        Dim _SQL As New StringBuilder
        ' The CASE branches are tested in order, so the seconds test wins first. Example: 45 s
        ' elapsed gives "... 45 segundos". DATEDIFF counts unit boundaries crossed, so 90 s can
        ' show as 1 or 2 minutes, and 59 elapsed minutes can already read as 1 hour.
        _SQL.AppendLine("SELECT Case When DATEDIFF(second,Dt_UltimoVerificacaoSemAbastecimento,GetDate()) < 60 Then 'GAB não está sendo executado ou existem abastecimentos pendentes para serem lidos, último leitura completa a ' + Convert(Varchar,DATEDIFF(second,Dt_UltimoVerificacaoSemAbastecimento,GetDate())) + ' segundos'")
        _SQL.AppendLine("            When DATEDIFF(minute,Dt_UltimoVerificacaoSemAbastecimento,GetDate()) = 1 Then 'GAB não está sendo executado ou existem abastecimentos pendentes para serem lidos, último leitura completa a ' + Convert(Varchar,DATEDIFF(MINUTE,Dt_UltimoVerificacaoSemAbastecimento,GetDate())) + ' minuto'")
        _SQL.AppendLine("            When DATEDIFF(minute,Dt_UltimoVerificacaoSemAbastecimento,GetDate()) < 60 Then 'GAB não está sendo executado ou existem abastecimentos pendentes para serem lidos, último leitura completa a ' + Convert(Varchar,DATEDIFF(MINUTE,Dt_UltimoVerificacaoSemAbastecimento,GetDate())) + ' minutos'")
        _SQL.AppendLine("            When DATEDIFF(hour,Dt_UltimoVerificacaoSemAbastecimento,GetDate()) = 1 Then 'GAB não está sendo executado ou existem abastecimentos pendentes para serem lidos, último leitura completa a ' + Convert(Varchar,DATEDIFF(hour,Dt_UltimoVerificacaoSemAbastecimento,GetDate())) + ' hora'")
        _SQL.AppendLine("            Else 'GAB não está sendo executado ou existem abastecimentos pendentes para serem lidos, último leitura completa a ' + Convert(Varchar,DATEDIFF(hour,Dt_UltimoVerificacaoSemAbastecimento,GetDate())) + ' horas'")
        _SQL.AppendLine("       End As Ds_Erro")
        _SQL.AppendLine("FROM   EmpresaUsuaria")
        _SQL.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And AutomacaoBomba.Ic_VerificarGabAntesFecharCaixa <> 0")
        ' A row appears only where pump automation has the check flag set and the last full read
        ' is more than 40 s old. A NULL Dt_UltimoVerificacaoSemAbastecimento makes DATEDIFF NULL,
        ' so that row is not returned.
        _SQL.AppendLine("       And DATEDIFF(second,Dt_UltimoVerificacaoSemAbastecimento,GetDate()) > 40")
        _SQL.AppendLine("")
        _SQL.AppendLine("UNION ")
        _SQL.AppendLine("")
        ' The second branch reports nozzles still fueling ('A') on this register, but only for
        ' control type 1 (shift change). Its CASE also covers 'L' and 'P', but the WHERE clause
        ' admits only 'A'.
        _SQL.AppendLine("SELECT Case Bico.De_Status")
        _SQL.AppendLine("            When 'L' Then 'Bico ' + Convert(Varchar,Cd_Bico) + ' livre'")
        _SQL.AppendLine("            When 'P' Then 'Bico ' + Convert(Varchar,Cd_Bico) + ' pronta'")
        _SQL.AppendLine("            When 'A' Then 'Bico ' + Convert(Varchar,Cd_Bico) + ' abastecendo'")
        _SQL.AppendLine("       End As Ds_Erro")
        _SQL.AppendLine("FROM   EmpresaUsuaria")
        _SQL.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        _SQL.AppendLine("                  And AutomacaoBomba.Cd_AutomacaoBomba = Bico.Cd_AutomacaoBomba")
        _SQL.AppendLine("WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And AutomacaoBomba.Ic_VerificarGabAntesFecharCaixa <> 0")
        _SQL.AppendLine("       And (Bico.De_Status IN ('A') And Bico.Cd_Caixa = @CdCaixa)")
        _SQL.AppendLine("       And Bico.No_TipoControleResponsabilidade = 1 -- Troca de turno")
        _SQL.AppendLine("")
        _SQL.AppendLine("UNION")
        _SQL.AppendLine("")
        _SQL.AppendLine("SELECT Case Bico.De_Status")
        _SQL.AppendLine("            When 'L' Then 'Bico ' + Convert(Varchar,Cd_Bico) + ' livre'")
        _SQL.AppendLine("            When 'P' Then 'Bico ' + Convert(Varchar,Cd_Bico) + ' pronta'")
        _SQL.AppendLine("            When 'A' Then 'Bico ' + Convert(Varchar,Cd_Bico) + ' abastecendo'")
        _SQL.AppendLine("       End As Ds_Erro")
        _SQL.AppendLine("FROM   EmpresaUsuaria")
        _SQL.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        _SQL.AppendLine("                  And AutomacaoBomba.Cd_AutomacaoBomba = Bico.Cd_AutomacaoBomba")
        _SQL.AppendLine("WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And AutomacaoBomba.Ic_VerificarGabAntesFecharCaixa <> 0")
        ' The third branch has no Cd_Caixa filter. For control type 2 (per fueling), any nozzle of
        ' the user company in state L, P or A produces a message, whichever register it belongs
        ' to.
        _SQL.AppendLine("       And Bico.De_Status IN ('L','P','A')")
        _SQL.AppendLine("       And Bico.No_TipoControleResponsabilidade = 2 -- A cada abastecimento")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns a batch that recounts each Caixa total from its source tables into the "2" columns,
    ''' next to the stored value, inside #ConferenciaCaixa. It then selects that row only if at
    ''' least one pair differs. NoModoCalculoDinheiroNoCaixaVendasRecebimentos changes only how
    ''' Vl_Recebimentos2 is built.
    ''' </summary>
    Friend Shared Function _verificaSeExisteErroTotalizacaoDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As String
        Dim _SQL As New StringBuilder
        ' The temp table is dropped first so that the later SELECT ... INTO can create it even
        ' when the same connection still holds one from an earlier run.
        _SQL.AppendLine("IF OBJECT_ID('tempdb..#ConferenciaCaixa') IS NOT NULL")
        _SQL.AppendLine("DROP TABLE #ConferenciaCaixa")
        _SQL.AppendLine("")
        ' Service total: lines whose product has No_Tipo 2. Each line is rounded to 2 places
        ' before summing, so 3 × 1.333 = 3.999 counts as 4.00. The LEFT JOIN leaves No_Tipo NULL
        ' for items with no Produto row, and those lines fall to Else 0. Only coupons and items
        ' not flagged Ic_Excluido are counted.
        _SQL.AppendLine("SELECT IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 2 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
        _SQL.AppendLine("                                      Else 0")
        _SQL.AppendLine("                                 End),0) ")
        _SQL.AppendLine("               FROM   ItemCupomFiscal")
        _SQL.AppendLine("                      INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _SQL.AppendLine("                                             And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        _SQL.AppendLine("                                             And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _SQL.AppendLine("                      LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        _SQL.AppendLine("               WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
        _SQL.AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0),0) +")
        ' The invoice part of the service total keeps notes that are not canceled and have
        ' No_StatusNFe 0, 1 or 4. Unlike the fuel and product parts, it has no Cd_Operacao filter.
        _SQL.AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 2 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        _SQL.AppendLine("                                      Else 0")
        _SQL.AppendLine("                                 End),0) ")
        _SQL.AppendLine("               FROM   ItemNotaSaida")
        _SQL.AppendLine("                      INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                 And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        _SQL.AppendLine("                                 And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        _SQL.AppendLine("                      LEFT JOIN  Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        _SQL.AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And NotaSaida.Ic_Cancelada = 0")
        _SQL.AppendLine("                      And NotaSaida.No_StatusNFe In (0,1,4)),0) As Vl_TotServicos2,")
        _SQL.AppendLine("       Caixa.Vl_TotServicos,")
        ' Fuel total: product type 1 with Fl_VendBomba nonzero. The product total below uses the
        ' same type with Fl_VendBomba = 0, so every type 1 line lands in exactly one of the two
        ' totals.
        _SQL.AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba <> 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
        _SQL.AppendLine("                                       Else 0")
        _SQL.AppendLine("                                  End),0)")
        _SQL.AppendLine("                FROM  ItemCupomFiscal")
        _SQL.AppendLine("                      INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                 And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _SQL.AppendLine("                                 And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        _SQL.AppendLine("                                 And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _SQL.AppendLine("                      LEFT JOIN  Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                 And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        _SQL.AppendLine("                WHERE CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
        _SQL.AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0),0) +")

        _SQL.AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba <> 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        _SQL.AppendLine("                                       Else 0")
        _SQL.AppendLine("                                  End),0)")
        _SQL.AppendLine("               FROM   ItemNotaSaida")
        _SQL.AppendLine("                      INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                 And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        _SQL.AppendLine("                                 And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        _SQL.AppendLine("                      LEFT JOIN  Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                 And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        _SQL.AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        ' AppendLine puts a newline before the appended 10, and the Append on the next statement
        ' does the same with 104. SQL Server treats a newline as whitespace, so the text still
        ' reads Cd_Operacao = 10 and Cd_TipoNF = 104.
        _SQL.AppendLine("                      And NotaSaida.Cd_Operacao =").Append(10)
        _SQL.AppendLine("")
        _SQL.Append("                          And NotaSaida.Cd_TipoNF =").Append(104)
        _SQL.AppendLine("")
        _SQL.AppendLine("                      And NotaSaida.Ic_Cancelada = 0")
        _SQL.AppendLine("                      And NotaSaida.No_StatusNFe In (0,1,4)),0) As Vl_TotCombustiveisVend2,")
        _SQL.AppendLine("       Caixa.Vl_TotCombustiveisVend,")

        _SQL.AppendLine("       -- Valor dos produtos vendidos")
        ' Product total, built from coupon lines and invoice lines with the same rounding and
        ' exclusion rules as the fuel total. The invoice part filters Cd_Operacao = 10 but has no
        ' Cd_TipoNF filter.
        _SQL.AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba = 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
        _SQL.AppendLine("                                       Else 0")
        _SQL.AppendLine("                                 End),0)")
        _SQL.AppendLine("               FROM   ItemCupomFiscal")
        _SQL.AppendLine("                      INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _SQL.AppendLine("                                             And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        _SQL.AppendLine("                                             And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _SQL.AppendLine("                      LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        _SQL.AppendLine("               WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
        _SQL.AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0),0) +")

        _SQL.AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba = 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        _SQL.AppendLine("                                       Else 0")
        _SQL.AppendLine("                                 End),0)")
        _SQL.AppendLine("               FROM   ItemNotaSaida")
        _SQL.AppendLine("                      INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _SQL.AppendLine("                                             And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _SQL.AppendLine("                      LEFT JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        _SQL.AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And NotaSaida.Cd_Operacao  = 10")
        _SQL.AppendLine("                      And NotaSaida.Ic_Cancelada = 0")
        _SQL.AppendLine("                      And NotaSaida.No_StatusNFe IN(0,1,4)),0) As Vl_TotProdutosVend2,")
        _SQL.AppendLine("       Caixa.Vl_TotProdutosVend,")

        ' The coupon discount sum defaults to 0 when no coupon matches.
        _SQL.AppendLine("       IsNull((SELECT Sum(Vl_DescontoCF) ")
        _SQL.AppendLine("               FROM   CupomFiscal")
        _SQL.AppendLine("               WHERE  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And Ic_Excluido = 0),0) As Vl_DescontoCF2,")

        ' The supply total sums receipts flagged Ic_Suprimento. The accounts-receivable total
        ' below sums receipts with Tp_DocDebito 10.
        _SQL.AppendLine("       IsNull((SELECT Sum(Vl_Recebimento)")
        _SQL.AppendLine("               FROM   Recebimento")
        _SQL.AppendLine("               WHERE  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And Ic_Suprimento <> 0),0) As Vl_Suprimento2,")
        _SQL.AppendLine("       Caixa.Vl_Suprimento,")

        _SQL.AppendLine("       IsNull((SELECT Sum(Vl_Recebimento) ")
        _SQL.AppendLine("               FROM   Recebimento")
        _SQL.AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And Tp_DocDebito = 10),0) As Vl_TotContasRec2,")
        _SQL.AppendLine("       Caixa.Vl_TotContasRec,")

        ' This mode test happens in VB when the text is built, whereas _calcularDiferencaSQL tests
        ' the same mode per row in SQL. In mode 2, receipts of type 5 are replaced by withdrawals
        ' of type 5. For example, receipts 200 (of which 30 are type 5) plus type-5 withdrawals of
        ' 25 give 195.
        If NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then
            _SQL.AppendLine("       IsNull((SELECT Sum(Vl_Recebimento)")
            _SQL.AppendLine("               FROM   Recebimento")
            _SQL.AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
            _SQL.AppendLine("                      And Cd_TipoRecebimento <> 5),0) +")
            _SQL.AppendLine("       IsNull((SELECT Sum(Sangria.Vl_Sangria)")
            _SQL.AppendLine("               FROM   Sangria")
            _SQL.AppendLine("               WHERE  Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            _SQL.AppendLine("                      And Sangria.Cd_TipoRecebimento = 5")
            _SQL.AppendLine("                      And Sangria.Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_Recebimentos2,")
        Else
            ' Every other mode value sums all receipts of the register, whatever their type.
            _SQL.AppendLine("       IsNull((SELECT Sum(Vl_Recebimento)")
            _SQL.AppendLine("               FROM   Recebimento")
            _SQL.AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_Recebimentos2,")
        End If
        _SQL.AppendLine("       Caixa.Vl_Recebimentos,")

        _SQL.AppendLine("       IsNull((SELECT SUM(Vl_Vale) ")
        _SQL.AppendLine("               FROM   Vale")
        _SQL.AppendLine("               WHERE  Vale.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_Vales2,")
        _SQL.AppendLine("       Caixa.Vl_Vales,")

        ' Credit sales are coupons and invoices with Cd_TipoVenda from 10 to 20 inclusive. The
        ' invoice part checks only Ic_Cancelada and has no No_StatusNFe filter.
        _SQL.AppendLine("       IsNull((SELECT Sum(Vl_TotalLiquido)")
        _SQL.AppendLine("               FROM   CupomFiscal ")
        _SQL.AppendLine("               WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And Cd_TipoVenda BETWEEN 10 And 20 ")
        _SQL.AppendLine("                      And Ic_Excluido = 0),0) +")
        _SQL.AppendLine("       IsNull((SELECT Sum(Vl_TotalLiquido)")
        _SQL.AppendLine("               FROM   NotaSaida")
        _SQL.AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And Cd_TipoVenda BETWEEN 10 And 20 ")
        _SQL.AppendLine("                      And Ic_Cancelada = 0),0) As Vl_VendaCredito2,")
        _SQL.AppendLine("       Caixa.Vl_VendaCredito,")

        ' The pending total counts fuelings on this register that are not yet marked Ic_Baixado.
        _SQL.AppendLine("       IsNull((SELECT Sum(Abastecimento.Vl_Total) ")
        _SQL.AppendLine("               FROM   Abastecimento ")
        _SQL.AppendLine("               WHERE  Abastecimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                      And Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And Abastecimento.Ic_Baixado = 0),0) As Vl_AbastecimentosPendentes2,")
        _SQL.AppendLine("       Caixa.Vl_AbastecimentosPendentes,")

        ' The other-debits and other-credits sums split DivergenciaCaixa by the nature of its type
        ' (2 for debits, 1 for credits). Both match on Cd_Caixa alone.
        _SQL.AppendLine("       IsNull((SELECT Sum(Vl_Divergencia) ")
        _SQL.AppendLine("               FROM   DivergenciaCaixa")
        _SQL.AppendLine("                      INNER JOIN TipoDivergenciaCaixa On DivergenciaCaixa.Cd_TipoDivergenciaCaixa = TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        _SQL.AppendLine("               WHERE  DivergenciaCaixa.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And TipoDivergenciaCaixa.No_NaturezaDivergencia = 2),0) As Vl_OutrosDebitos2,")
        _SQL.AppendLine("       Caixa.Vl_OutrosDebitos,")

        _SQL.AppendLine("       IsNull((SELECT Sum(DivergenciaCaixa.Vl_Divergencia) As SomaDeVl_Divergencia2")
        _SQL.AppendLine("               FROM   DivergenciaCaixa")
        _SQL.AppendLine("                      INNER JOIN TipoDivergenciaCaixa On DivergenciaCaixa.Cd_TipoDivergenciaCaixa = TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        _SQL.AppendLine("               WHERE  Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("                      And TipoDivergenciaCaixa.No_NaturezaDivergencia = 1),0) As Vl_OutrosCreditos2,")
        _SQL.AppendLine("       Caixa.Vl_OutrosCreditos")
        ' The SELECT ... INTO creates the temp table with one column per alias above. Renaming an
        ' alias means updating the comparison list below.
        _SQL.AppendLine("INTO   #ConferenciaCaixa")
        _SQL.AppendLine("FROM   Caixa")
        ' Because of the INNER JOIN on Pessoa, a register whose Cd_Funcionario has no Pessoa row
        ' gives an empty table, and so no discrepancy row.
        _SQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        _SQL.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        _SQL.AppendLine("")
        _SQL.AppendLine("SELECT *")
        _SQL.AppendLine("FROM   #ConferenciaCaixa")
        ' Both sides are converted to Money (4 decimal places) before comparing. Each recomputed
        ' side is wrapped in IsNull, but a NULL stored side makes <> unknown, so that pair does
        ' not flag the row.
        _SQL.AppendLine("WHERE  Convert(Money,Vl_TotServicos2)                <> Convert(Money,Vl_TotServicos)")
        _SQL.AppendLine("       Or Convert(Money,Vl_TotCombustiveisVend2)     <> Convert(Money,Vl_TotCombustiveisVend)")
        _SQL.AppendLine("       Or Convert(Money,Vl_TotProdutosVend2)         <> Convert(Money,Vl_TotProdutosVend)")
        _SQL.AppendLine("       Or Convert(Money,Vl_Suprimento2)              <> Convert(Money,Vl_Suprimento)")
        _SQL.AppendLine("       Or Convert(money,Vl_TotContasRec2)            <> Convert(Money,Vl_TotContasRec)")
        _SQL.AppendLine("       Or Convert(money,Vl_Recebimentos2)            <> Convert(Money,Vl_Recebimentos)")
        _SQL.AppendLine("       Or Convert(money,Vl_Vales2)                   <> Convert(Money,Vl_Vales)")
        _SQL.AppendLine("       Or Convert(money,Vl_VendaCredito2)            <> Convert(Money,Vl_VendaCredito)")
        _SQL.AppendLine("       Or Convert(money,Vl_AbastecimentosPendentes2) <> Convert(Money,Vl_AbastecimentosPendentes)")
        _SQL.AppendLine("       Or Convert(money,Vl_OutrosDebitos2)           <> Convert(Money,Vl_OutrosDebitos)")
        _SQL.AppendLine("       Or Convert(money,Vl_OutrosCreditos2)          <> Convert(Money,Vl_OutrosCreditos)")
        _SQL.AppendLine("")
        ' SQL Server stores local temp tables in tempdb under a padded, suffixed name, so the
        ' check compares the first 17 characters, which is the length of '#ConferenciaCaixa'.
        _SQL.AppendLine("If Exists(Select * from Tempdb..SysObjects Where Substring(name,1,17) = '#ConferenciaCaixa' And Xtype='U')")
        _SQL.AppendLine("DROP TABLE #ConferenciaCaixa")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

End Class
