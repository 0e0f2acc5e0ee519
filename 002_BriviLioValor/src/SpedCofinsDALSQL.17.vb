' Builds SQL batch text for three queries: the card-sales totals per card administrator, the
' consolidated sales rows grouped by CST, CFOP and account, and the ICMS base and tax for a single
' entry or exit invoice. Each function only assembles a string with StringBuilder and returns it
' without running anything. The caller must bind @CdPessoaUsuaria and, depending on the query,
' @DtInicio and @DtFinal or @CdSequencialNota. Two of the batches create session temp tables
' (#VendasCartao, #1900) and then read them back in a final SELECT, so each batch must run as one
' unit on one connection.
Imports System.Text

Partial Class SpedCofinsDALSQL
    ''' <summary>
    ''' Picks one of two SQL shapes from the company's card-sales control mode. One shape gathers
    ''' receipts into #VendasCartao and pivots them. The other reads card closing batches directly.
    ''' Both end in a result set with QtRegistroRetornado, the administrator code, VlCartaoDebito
    ''' and VlCartaoCredito.
    ''' </summary>
    Friend Shared Function _registroSped1600SQL() As String

        ' Mode value that, like the detailed mode below, selects the receipt-based #VendasCartao
        ' path.
        Const CteControleVendaTotal As Integer = 3
        ' Never assigned, so by Visual Basic default it holds 0, and mode 0 also takes the
        ' receipt-based path.
        Dim CteControleVendaDetalhado As Integer

        Dim VarLinha As New StringBuilder
        ' The mode is read from the shared context when the SQL is built, so the text reflects the
        ' company configuration at call time.
        Dim VarControleVendaCartao As Integer = Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao
        ' Never assigned, so it is False and the Else branch below always emits the DELETE.
        Dim VarAinda_Restam_Pisar_Nessa_Forma_Antiga As Boolean

        ' Modes 0 and 3 take the receipt path; any other mode falls to the FechamentoCartao query
        ' in the Else branch.
        If VarControleVendaCartao = CteControleVendaDetalhado OrElse VarControleVendaCartao = CteControleVendaTotal Then
            VarLinha.AppendLine("")
            VarLinha.AppendLine("CREATE TABLE #VendasCartao(")
            VarLinha.AppendLine("       Cd_Pessoa int, ")
            VarLinha.AppendLine("       No_Recebimento int, ")
            VarLinha.AppendLine("       No_TipoBandeiraCartao int, ")
            VarLinha.AppendLine("       Vl_Recebimento money)")

            ' With the flag False, the DELETE runs right after CREATE TABLE, so #VendasCartao is
            ' empty before the three inserts fill it.
            If VarAinda_Restam_Pisar_Nessa_Forma_Antiga Then
            Else
                VarLinha.AppendLine("")
                VarLinha.AppendLine("DELETE FROM #VendasCartao")
            End If

            ' First source is receipts tied to fiscal coupons, filtered by the coupon movement
            ' date. The sum collapses duplicate rows per administrator, receipt and card type that
            ' the coupon joins can produce when one receipt covers several coupons.
            VarLinha.AppendLine("")
            VarLinha.AppendLine("INSERT INTO #VendasCartao")
            VarLinha.AppendLine("SELECT   Pessoa.Cd_Pessoa as CdPessoa,")
            VarLinha.AppendLine("         Recebimento.No_Recebimento,")
            VarLinha.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao,")
            VarLinha.AppendLine("         Sum(Recebimento.Vl_Recebimento) As Vlrecebimento")
            VarLinha.AppendLine("FROM     TipoRecebimento")
            VarLinha.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            VarLinha.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            VarLinha.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            VarLinha.AppendLine("         INNER JOIN RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
            VarLinha.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora")
            VarLinha.AppendLine("                    And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal")
            VarLinha.AppendLine("                    And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao")
            VarLinha.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' Between is inclusive at both ends, so coupons on @DtInicio and on @DtFinal are both
            ' included.
            VarLinha.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
            VarLinha.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
            VarLinha.AppendLine("         Recebimento.No_Recebimento,")
            VarLinha.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao")

            ' Second source is the same receipts reached through exit invoices instead of coupons.
            ' Inner joins drop receipts with no invoice link.
            VarLinha.AppendLine("")
            VarLinha.AppendLine("INSERT INTO #VendasCartao")
            VarLinha.AppendLine("Select   Pessoa.Cd_Pessoa As CdPessoa,")
            VarLinha.AppendLine("         Recebimento.No_Recebimento,")
            VarLinha.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao,")
            VarLinha.AppendLine("         Sum(Recebimento.Vl_Recebimento) As VlRecebimento")
            VarLinha.AppendLine("FROM     TipoRecebimento")
            VarLinha.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            VarLinha.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            VarLinha.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            VarLinha.AppendLine("         INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
            VarLinha.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
            VarLinha.AppendLine("                    And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
            VarLinha.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' Convert(Date, …) drops the time part, so an invoice issued at 15:00 on @DtFinal
            ' still falls inside the range.
            VarLinha.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
            VarLinha.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
            VarLinha.AppendLine("         Recebimento.No_Recebimento,")
            VarLinha.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao")
            VarLinha.AppendLine("")
            ' Third source reads Recebimento directly, with no coupon or invoice join, filtered by
            ' posting date and Tp_DocDebito = 10. Distinct keeps one row per administrator,
            ' receipt, card type and value.
            VarLinha.AppendLine("INSERT INTO #VendasCartao")
            VarLinha.AppendLine("Select   Distinct")
            VarLinha.AppendLine("         Pessoa.Cd_Pessoa As CdPessoa,")
            VarLinha.AppendLine("         Recebimento.No_Recebimento,")
            VarLinha.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao,")
            VarLinha.AppendLine("         Recebimento.Vl_Recebimento")
            VarLinha.AppendLine("FROM     TipoRecebimento")
            VarLinha.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            VarLinha.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            VarLinha.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            VarLinha.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            VarLinha.AppendLine("         And Recebimento.Dt_Lancamento Between  @DtInicio And @DtFinal")
            VarLinha.AppendLine("         And Recebimento.Tp_DocDebito = 10")
            VarLinha.AppendLine("")
            ' Final pivot: one row per administrator, with card type 1 summed into VlCartaoDebito
            ' and card type 2 into VlCartaoCredito. Rows of any other type add 0 to both.
            VarLinha.AppendLine("Select   Distinct")
            ' The uncorrelated subquery counts every row in #VendasCartao, so each output row
            ' repeats the same total. A zero count means no receipts were found in the period.
            VarLinha.AppendLine("        (Select  Count(*) As QtRegistroRetornado")
            VarLinha.AppendLine("         From    #VendasCartao) As QtRegistroRetornado,")
            VarLinha.AppendLine("         #VendasCartao.Cd_Pessoa,")
            ' Example: for one administrator with rows (type 1, 100.00), (type 2, 250.00) and
            ' (type 2, 50.00), the result is VlCartaoDebito 100.00 and VlCartaoCredito 300.00.
            VarLinha.AppendLine("         Sum(Case When #VendasCartao.No_TipoBandeiraCartao = 1 Then #VendasCartao.Vl_Recebimento")
            VarLinha.AppendLine("                  Else 0")
            VarLinha.AppendLine("             End) As VlCartaoDebito,")
            VarLinha.AppendLine("         Sum(Case When #VendasCartao.No_TipoBandeiraCartao = 2 Then #VendasCartao.Vl_Recebimento")
            VarLinha.AppendLine("                  Else 0")
            VarLinha.AppendLine("             End) As VlCartaoCredito")
            VarLinha.AppendLine("FROM     #VendasCartao")
            VarLinha.AppendLine("GROUP BY #VendasCartao.Cd_Pessoa")
        Else
            ' Other modes read closed card batches instead of receipts and return the same column
            ' names, so callers can read either shape the same way.
            VarLinha.AppendLine("")
            VarLinha.AppendLine("Select   Distinct")
            ' This count covers every FechamentoCartao row in the table, without the company and
            ' date filters of the outer WHERE.
            VarLinha.AppendLine("        (Select  Count(*) As QtRegistroRetornado")
            VarLinha.AppendLine("         From    FechamentoCartao) As QtRegistroRetornado,")
            VarLinha.AppendLine("         Pessoa.Cd_Pessoa As CdPessoa,")
            ' Amounts come from Vl_Venda on the batch installment per card brand, split into debit
            ' and credit by card type, as in the first branch.
            VarLinha.AppendLine("         Sum(Case When BandeiraCartao.No_TipoBandeiraCartao = 1 Then ParcelaFechamentoCartaoBandeira.Vl_Venda")
            VarLinha.AppendLine("                  Else 0")
            VarLinha.AppendLine("             End) As VlCartaoDebito,")
            VarLinha.AppendLine("         Sum(Case When BandeiraCartao.No_TipoBandeiraCartao = 2 Then ParcelaFechamentoCartaoBandeira.Vl_Venda")
            VarLinha.AppendLine("                  Else 0")
            VarLinha.AppendLine("             End) As VlCartaoCredito")
            VarLinha.AppendLine("FROM     FechamentoCartao")
            VarLinha.AppendLine("         INNER JOIN ParcelaFechamentoCartaoBandeira On ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
            VarLinha.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
            VarLinha.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
            VarLinha.AppendLine("WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' Filters on the batch closing date, not the sale date. Both ends of the range are
            ' inclusive.
            VarLinha.AppendLine("         And FechamentoCartao.Dt_FechamentoCartao Between  @DtInicio And @DtFinal")
            VarLinha.AppendLine("GROUP BY Pessoa.Cd_Pessoa")
        End If


        ' Returns the assembled text. Nothing is executed here.
        Return VarLinha.ToString

    End Function
    ''' <summary>
    ''' Builds a batch that first loads fiscal-coupon item totals into #1900 with SELECT INTO, then
    ''' appends exit-invoice item totals, and finally merges both by identical key columns. #1900
    ''' must not already exist on the connection when the batch starts, because SELECT INTO creates
    ''' it.
    ''' </summary>
    Friend Shared Function _registroSped1900SQL() As String

        Dim VarLinha As New StringBuilder

        VarLinha.AppendLine("")
        VarLinha.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        ' These fixed values become the coupon rows' model, series, sub-series and situation.
        ' SELECT INTO takes its column types from these expressions; the empty TipoNF subqueries
        ' give the first three TipoNF's types and allow NULL, so the invoice insert below fits.
        VarLinha.AppendLine("         Coalesce((Select Top 0 TipoNF.Ds_ModeloNF From TipoNF),'2D') As Cd_Modelo,")
        VarLinha.AppendLine("         Coalesce((Select Top 0 TipoNF.Ds_Serie From TipoNF),'') As Cd_Serie,")
        VarLinha.AppendLine("         Coalesce((Select Top 0 Convert(Varchar(11), TipoNF.Cd_SubSerie) From TipoNF),'') As Cd_SubSerie,")
        VarLinha.AppendLine("         '00' As Cd_Situacao,")
        ' Each item's net value is rounded to 2 places before summing, then the sum is rounded
        ' again. Example: Qt_Unidade 3, Vl_UnitVenda 10.00 and Vl_AltFinalCupom 0.50 give round(3
        ' × 9.50, 2) = 28.50. IsNull turns a NULL sum into 0.
        VarLinha.AppendLine("         IsNull(Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2),0) As Vl_Total,")
        ' Counts distinct coupons (printer, number and issue date) within each group, not item rows.
        VarLinha.AppendLine("         Count(Distinct Convert(Varchar(Max), CupomFiscal.No_Impressora) + '|' + Convert(Varchar(Max), Cupomfiscal.No_Cupomfiscal) + '|' + Convert(Varchar(Max), CupomFiscal.Dt_Emissao, 121)) As Qt_Documentos,")
        VarLinha.AppendLine("         ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
        VarLinha.AppendLine("         ItemCupomFiscal.Cd_CFOP As Cd_CFOP,")
        VarLinha.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        ' SELECT INTO creates #1900 with column types inferred from the expressions above. The
        ' INSERT below must supply compatible values in the same column order.
        VarLinha.AppendLine("INTO     #1900")
        VarLinha.AppendLine("FROM     EmpresaUsuaria")
        VarLinha.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        VarLinha.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        VarLinha.AppendLine("         INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        VarLinha.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria= ItemCupomFiscal.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        VarLinha.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        VarLinha.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        VarLinha.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' LEFT JOIN keeps items whose CFOP has no parameter row; for those, the account column
        ' becomes '' through IsNull.
        VarLinha.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemCupomFiscal.Cd_Cfop")
        VarLinha.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        VarLinha.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
        ' Only coupons and coupon items both flagged Ic_Excluido = 0 are totaled.
        VarLinha.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        VarLinha.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        VarLinha.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        VarLinha.AppendLine("         ItemCupomFiscal.No_CstPisCofins,")
        VarLinha.AppendLine("         ItemCupomFiscal.Cd_CFOP,")
        VarLinha.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")
        VarLinha.AppendLine("")
        ' Appends invoice totals. Here model, series and subseries come from each invoice's
        ' TipoNF, and they are part of the grouping.
        VarLinha.AppendLine("INSERT INTO #1900")
        VarLinha.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        VarLinha.AppendLine("         TipoNF.Ds_ModeloNF As Cd_Modelo,")
        VarLinha.AppendLine("         TipoNF.Ds_Serie As Cd_Serie,")
        VarLinha.AppendLine("         TipoNF.Cd_SubSerie,")
        VarLinha.AppendLine("         '00' As Cd_Situacao,")
        ' Invoice items use quantity times unit price with no adjustment column. Each item is
        ' rounded to 2 places, the sum is rounded again, and NULL becomes 0.
        VarLinha.AppendLine("         IsNull(Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),2),0) As Vl_Total,")
        ' Counts distinct invoice numbers within each group, so an invoice with several items of
        ' the same CST and CFOP counts once.
        VarLinha.AppendLine("         COUNT(Distinct NotaSaida.No_Nota) As Qt_Documentos,")
        VarLinha.AppendLine("         ItemNotaSaida.No_CstPisCofins AS No_CstSaida,")
        VarLinha.AppendLine("         ItemNotaSaida.Cd_CfopItem As Cd_Cfop,")
        VarLinha.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        VarLinha.AppendLine("FROM     EmpresaUsuaria")
        VarLinha.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        VarLinha.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        VarLinha.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        VarLinha.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        VarLinha.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        VarLinha.AppendLine("         INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VarLinha.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        VarLinha.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        VarLinha.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        VarLinha.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Date-only comparison, as in the card-sales query, so issue times on @DtFinal stay in
        ' range.
        VarLinha.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        VarLinha.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        ' Excludes status 2 and 5. A NULL No_StatusNFe makes the NOT IN test unknown, so those
        ' invoices are excluded too.
        VarLinha.AppendLine("         And (NOT NotaSaida.No_StatusNFe IN (2,5))")
        VarLinha.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        VarLinha.AppendLine("         TipoNF.Ds_ModeloNF,")
        VarLinha.AppendLine("         TipoNF.Ds_Serie,")
        VarLinha.AppendLine("         TipoNF.Cd_SubSerie,")
        VarLinha.AppendLine("         ItemNotaSaida.No_CstPisCofins,")
        VarLinha.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        VarLinha.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")
        VarLinha.AppendLine("")
        ' Merges coupon and invoice rows only when company document, model, series, subseries,
        ' situation, CST, CFOP and account all match. Otherwise they stay separate output rows.
        VarLinha.AppendLine("SELECT   Cd_CgcCpf   as CdCgcCpf  ,")
        VarLinha.AppendLine("         Cd_Modelo   as CdModelo  ,")
        VarLinha.AppendLine("         Cd_Serie    as CdSerie    ,")
        VarLinha.AppendLine("         Cd_SubSerie as CdSubSerie ,")
        VarLinha.AppendLine("         Cd_Situacao as CdSituacao ,")
        ' Sums the already-rounded per-source totals and document counts. Example: a coupon row of
        ' 28.50 with 4 documents and an invoice row with the same keys of 71.50 with 2 documents
        ' give 100.00 and 6.
        VarLinha.AppendLine("         SUM(Vl_Total) As VlTotal,")
        VarLinha.AppendLine("         SUM(Qt_Documentos) As QtDocumentos,")
        VarLinha.AppendLine("         No_CstSaida as NoCstSaida,")
        VarLinha.AppendLine("         Cd_Cfop as CdCfop,")
        VarLinha.AppendLine("         Ds_IdentificacaoContaContabil as DsIdentificacaoContaContabil")
        VarLinha.AppendLine("FROM     #1900")
        VarLinha.AppendLine("GROUP BY Cd_CgcCpf,")
        VarLinha.AppendLine("         Cd_Modelo,")
        VarLinha.AppendLine("         Cd_Serie,")
        VarLinha.AppendLine("         Cd_SubSerie,")
        VarLinha.AppendLine("         Cd_Situacao,")
        VarLinha.AppendLine("         No_CstSaida,")
        VarLinha.AppendLine("         Cd_Cfop,")
        VarLinha.AppendLine("         Ds_IdentificacaoContaContabil")
        VarLinha.AppendLine("")
        ' Dropping #1900 lets the same connection run this batch again, since SELECT INTO fails if
        ' the table already exists.
        VarLinha.AppendLine("DROP TABLE #1900")

        Return VarLinha.ToString

    End Function

    Friend Shared Function _ICMSNormalSQL(ByVal NoOperacao As Integer) As String

        Dim VarLinha As New StringBuilder

        ' Entry invoices take the base and rate already stored on each item for the entry
        ' register.
        If NoOperacao = 0 Then
            VarLinha.AppendLine("")
            VarLinha.AppendLine("SELECT   Sum(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada) As VlBaseCalculoIcms,")
            ' The tax is rounded per item before summing. Example: base 150.00 at rate 18 gives
            ' round(150.00 × 18 / 100, 2) = 27.00. With no matching items, both sums return NULL
            ' and the count returns 0.
            VarLinha.AppendLine("         Sum(Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100, 2)) As VlIcms,")
            VarLinha.AppendLine("         Count(*) as QtICMSCont")
            VarLinha.AppendLine("FROM     NotaEntrada")
            VarLinha.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            VarLinha.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            VarLinha.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            VarLinha.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            VarLinha.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            VarLinha.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            VarLinha.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")

        ElseIf NoOperacao = 1 Then
            VarLinha.AppendLine("")
            ' Operations 90 to 93 contribute 0 to both sums; all other operations go through the
            ' rate check below.
            VarLinha.AppendLine("SELECT   Sum(CASE Cd_Operacao")
            VarLinha.AppendLine("          When 90 then 0")
            VarLinha.AppendLine("          When 91 then 0")
            VarLinha.AppendLine("          When 92 then 0")
            VarLinha.AppendLine("          When 93 then 0")
            ' A NULL or zero rate contributes 0. Such items still count in QtICMSCont, because
            ' count(*) covers every joined item row.
            VarLinha.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            VarLinha.AppendLine("                    When 0 Then 0")
            VarLinha.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            VarLinha.AppendLine("               End")
            VarLinha.AppendLine("          End) As VlBaseCalculoIcms,")
            VarLinha.AppendLine("         Sum(CASE Cd_Operacao")
            VarLinha.AppendLine("          When 90 then 0")
            VarLinha.AppendLine("          When 91 then 0")
            VarLinha.AppendLine("          When 92 then 0")
            VarLinha.AppendLine("          When 93 then 0")
            VarLinha.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            VarLinha.AppendLine("                    When 0 Then 0")
            ' The tax comes from the unrounded product, not from the rounded base. Example:
            ' quantity 2, unit price 50.00 and rate 12 give base 100.00 and ICMS round(2 × 50 × 12
            ' / 100, 2) = 12.00.
            VarLinha.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2)")
            VarLinha.AppendLine("               End")
            VarLinha.AppendLine("          End) As VlIcms,")
            ' Counts joined item rows. Items whose product or TipoNF has no match are dropped by
            ' the inner joins and are not counted.
            VarLinha.AppendLine("           count(*) as QtICMSCont")
            VarLinha.AppendLine("FROM     NotaSaida")
            VarLinha.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            VarLinha.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            VarLinha.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            VarLinha.AppendLine("            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            VarLinha.AppendLine("             And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            VarLinha.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            VarLinha.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            VarLinha.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' For exit invoices, @CdSequencialNota is compared with Cd_SequencialNota rather than
            ' No_Nota.
            VarLinha.AppendLine("         And NotaSaida.Cd_SequencialNota = @CdSequencialNota")

        End If

        ' Returns the text for the chosen operation, or an empty string when NoOperacao was
        ' neither 0 nor 1.
        Return VarLinha.ToString

    End Function

End Class
