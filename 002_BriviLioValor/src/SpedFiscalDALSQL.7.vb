' Builds and returns T-SQL SELECT statements as text through StringBuilder; none of the functions
' opens a connection or runs anything. The caller executes each string and must bind the named
' parameters it contains: @CdPessoaUsuaria and @CdSequencialNota in the first query,
' @CdPessoaUsuaria, @DtInicio, @DtFinal and @Cd_Produto in the second, and @Cd_PessoaUsuaria in
' the later ones. One query prices ICMS ST restitution or complement per item of a single sale
' note. The others sum sale or entry note items of model '55' per product, CST, CFOP and rate.
Imports System.Text

Partial Class SpedFiscalDALSQL

    Friend Shared Function _registroSpedC185Ate2020SQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT   ItemNotaSaida.No_Item As NUM_ITEM,")
        strSQL.AppendLine("         ItemNotaSaida.Cd_Produto As COD_ITEM,")
        strSQL.AppendLine("         ItemNotaSaida.No_SitTributaria As CST_ICMS,")
        strSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem As CFOP,")
        ' Example: Qt_Unidade 10, Vl_UnitVenda 5.00, rate 18 and stock ST of 0.50 per unit. Stock
        ' ST is Round(10*0.50,2)=5.00 and operation ICMS is Round(50.00*0.18,2)=9.00. Since 5.00
        ' is not greater than 9.00, the code is 'MG300'. On a tie both sides are equal, so the
        ' result is also 'MG300'.
        strSQL.AppendLine("         Case When Round(ItemNotaSaida.Qt_Unidade * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) > Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) Then ")
        strSQL.AppendLine("                   'MG100'")
        strSQL.AppendLine("              Else 'MG300'")
        strSQL.AppendLine("         End As COD_MOT_REST_COMPL,")
        strSQL.AppendLine("         ItemNotaSaida.Qt_Unidade As QUANT_CONV,")
        strSQL.AppendLine("         Produto.Cd_Unidade As UNID,")
        strSQL.AppendLine("         ItemNotaSaida.Vl_UnitVenda As VL_UNIT_CONV,")
        ' The rate fraction is rounded to two places here, so 17.5 becomes 0.18. The CASE tests
        ' divide by 100 without rounding and use 0.175. In the example this gives
        ' 5.00*0.18=0.900000.
        strSQL.AppendLine("         Round(ItemNotaSaida.Vl_UnitVenda * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2),6) As VL_UNIT_ICMS_NA_OPERACAO_CONV,")
        ' Average unit cost minus the unit ST already in stock, taxed at the same rounded rate.
        ' With Vl_CustoMedioFinal 2.50 in the example this gives (2.50-0.50)*0.18=0.360000.
        strSQL.AppendLine("         Round((Estoque.Vl_CustoMedioFinal - IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade) * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2),6) As VL_UNIT_ICMS_OP_ESTOQUE_CONV,")
        strSQL.AppendLine("         IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade As VL_UNIT_ICMS_ST_ESTOQUE_CONV,")
        strSQL.AppendLine("         0 As VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV,")
        ' The test must stay identical to the one that picks 'MG100', so that the restitution
        ' value is non-zero exactly when that code is emitted. The value is stock-operation ICMS
        ' plus stock ST minus sale ICMS, all per unit.
        strSQL.AppendLine("         Case When Round(ItemNotaSaida.Qt_Unidade * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) > Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) Then ")
        strSQL.AppendLine("                   Round(((Estoque.Vl_CustoMedioFinal - IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade) * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2)) + IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade - (ItemNotaSaida.Vl_UnitVenda * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2)),6)")
        strSQL.AppendLine("              Else 0")
        strSQL.AppendLine("         End As VL_UNIT_ICMS_ST_CONV_REST,")
        strSQL.AppendLine("         0 As VL_UNIT_FCP_ST_CONV_REST,")
        ' This is the mirror test, and strict '>' on both sides means equal values give zero for
        ' restitution and complement alike. In the example 9.00 > 5.00, so the complement is
        ' 0.900000-0.360000-0.500000=0.040000 per unit.
        strSQL.AppendLine("         Case When Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) > Round(ItemNotaSaida.Qt_Unidade * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2)   Then ")
        strSQL.AppendLine("          		   Round(Round(ItemNotaSaida.Vl_UnitVenda * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2), 6) - Round((Estoque.Vl_CustoMedioFinal - IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade) * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2),6) - IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6)")
        strSQL.AppendLine("              Else 0")
        strSQL.AppendLine("         End As VL_UNIT_ICMS_ST_CONV_COMPL,")
        strSQL.AppendLine("         0 As VL_UNIT_FCP_ST_CONV_COMPL")
        strSQL.AppendLine("FROM     NotaSaida")
        ' All joins are INNER, so an item is left out entirely when it lacks a matching Kardex,
        ' stock ST, stock, product or monthly fiscal classification row.
        strSQL.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        strSQL.AppendLine("         INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And IcmsStDoKardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        strSQL.AppendLine("         INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        ' Stock ST and stock rows are matched on the Kardex movement's product, date and Kardex
        ' type. If several rows share those keys, the item is repeated once per match.
        strSQL.AppendLine("         INNER JOIN IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And IcmsStDoEstoque.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("                    And IcmsStDoEstoque.Dt_Movimento = Kardex.Dt_Movimento")
        strSQL.AppendLine("                    And IcmsStDoEstoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        strSQL.AppendLine("         INNER JOIN Estoque On Estoque.Cd_PessoaUsuaria = IcmsStDoEstoque.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And Estoque.Cd_Produto = IcmsStDoEstoque.Cd_Produto")
        strSQL.AppendLine("                    And Estoque.Dt_Movimento = IcmsStDoEstoque.Dt_Movimento")
        strSQL.AppendLine("                    And Estoque.Cd_TipoKardex = IcmsStDoEstoque.Cd_TipoKardex")
        strSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' The fiscal classification is picked by the month and year of the Kardex movement date,
        ' not the note date. This lets the rate follow the period in which the stock moved.
        strSQL.AppendLine("         INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ClassificacaoFiscalProduto.No_Mes = Month(Kardex.Dt_Movimento)")
        strSQL.AppendLine("                    And ClassificacaoFiscalProduto.No_Ano = Year(Kardex.Dt_Movimento)")
        strSQL.AppendLine("                    And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        ' Only one note is read. @CdSequencialNota filters NotaSaida, and the join then reaches
        ' that note's items through user, note type and note number.
        strSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
        ' CST is compared as the three-character text '060', so a stored value without leading
        ' zeros would not match.
        strSQL.AppendLine("         And ItemNotaSaida.No_SitTributaria = '060'")
        ' Rows are ordered by product name and then movement date. A product sold from several
        ' movements therefore lists them in date order.
        strSQL.AppendLine("ORDER BY Produto.Nm_Produto,")
        strSQL.AppendLine("         IcmsStdoEstoque.Dt_Movimento")


        Return strSQL.ToString()

    End Function

    Friend Shared Function RegistroSpedC185(ByVal Cd_PessoaUsuaria As Integer, _
                                            ByVal Dt_Inicial As Date, _
                                            ByVal Dt_Final As Date, _
                                            ByVal Cd_Produto As Integer _
                                            ) As String

        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("")
        strSQL.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
        strSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        ' Each line is rounded to cents before summing. For example, 3 × 0.335 adds 1.01 (rounded
        ' from 1.005) rather than its unrounded amount.
        strSQL.AppendLine("         Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)),2) As Vl_Total,")
        strSQL.AppendLine("         IsNull(Sum(ItemNotaSaida.Vl_BCCofins),0) As Vl_BaseCalculo,")
        strSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        ' COFINS is rounded per line and then summed. Two lines with base 33.33 at 7.6 give 2.53 +
        ' 2.53 = 5.06, whereas taxing the 66.66 total would give 5.07.
        strSQL.AppendLine("         IsNull(Sum(Round(ItemNotaSaida.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100, 2)), 0) As Vl_Cofins,")
        ' With no parameter row for the CFOP the LEFT JOIN yields NULL and the column becomes ''.
        ' When several rows exist, Max picks the highest text.
        strSQL.AppendLine("         IsNull(Max(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil),'') As Ds_IdentificacaoContaContabil")
        strSQL.AppendLine("FROM     EmpresaUsuaria")
        strSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria= ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        strSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        strSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' Each parameter row matching the CFOP repeats the item rows it joins. With two matching
        ' rows, every sum above is counted twice.
        strSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        strSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting Dt_Emissao to Date drops the time part, so notes issued at any hour of
        ' @DtFinal still fall inside the Between range.
        strSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        strSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        strSQL.AppendLine("         And ItemNotaSaida.Cd_Produto = @Cd_Produto")
        ' Only operation code 10 is included. The IN list is the place to add further operation
        ' codes.
        strSQL.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        strSQL.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        strSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        strSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins")

        Return strSQL.ToString()

    End Function

    Friend Shared Function RegistroSpedC190PisCofins(CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As String

        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("")
        strSQL.AppendLine("SELECT   TipoNF.Ds_ModeloNF,")
        ' Min and Max are taken within each product group, so a product received once gets the
        ' same initial and final date.
        strSQL.AppendLine("         Min(NotaEntrada.Dt_Entrega) As Dt_EntregaInicial,")
        strSQL.AppendLine("         Max(NotaEntrada.Dt_Entrega) As Dt_EntregaFinal,")
        strSQL.AppendLine("         Produto.Cd_Produto,")
        strSQL.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        ' Net item value is TotalItem minus the item discount, the percentage discount and the
        ' per-unit share of the general discount, plus per-unit expenses, ICMS ST and IPI.
        ' Example: 100 - 5 - 10 (10%) - Round(4*0.25,2)=1 + Round(4*0.50,2)=2 + 3 + 1.5 = 90.50.
        strSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As Vl_Total")
        strSQL.AppendLine("FROM     EmpresaUsuaria")
        strSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        strSQL.AppendLine("         INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria= ItemNotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        strSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        ' This INNER JOIN reads no columns here, but it still removes products whose PIS tax group
        ' has no matching row.
        strSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        strSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Dt_Entrega is compared without conversion, unlike the sale query, so any time part it
        ' carries counts against the bounds.
        strSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        strSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        strSQL.AppendLine("GROUP BY TipoNF.Ds_ModeloNF,")
        strSQL.AppendLine("         Produto.Cd_Produto,")
        strSQL.AppendLine("         Produto.Ds_ClassificacaoFiscal")

        Return strSQL.ToString()

    End Function

    Friend Shared Function RegistroSpedC191PisCofins(CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date, CdProduto As Integer) As String

        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("")
        ' Grouping by the supplier's CgcCpf merges different suppliers that share a document
        ' number into one row.
        strSQL.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        strSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        strSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As Vl_Total,")
        strSQL.AppendLine("         IsNull(Sum(ItemNotaEntrada.Vl_BCPis),0) As Vl_BaseCalculo,")
        strSQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        ' PIS is rounded per line before summing, as COFINS is in the sale query. A NULL base on
        ' every line gives 0 instead of NULL.
        strSQL.AppendLine("         IsNull(Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100, 2)), 0) As Vl_Pis,")
        strSQL.AppendLine("         IsNull(Max(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil),'') As Ds_IdentificacaoContaContabil")
        strSQL.AppendLine("FROM     EmpresaUsuaria")
        strSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        strSQL.AppendLine("         INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria= ItemNotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        ' Pessoa is matched only on Cd_Pessoa = Cd_Fornecedor, with no user key. A note whose
        ' supplier has no Pessoa row is dropped.
        strSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        strSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        strSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        strSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        strSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        strSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        strSQL.AppendLine("         And ItemNotaEntrada.Cd_ProdutoItem = @Cd_Produto")
        strSQL.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        strSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        strSQL.AppendLine("         EmpresaUsuaria.Tx_Pis")

        Return strSQL.ToString()

    End Function

    ''' <summary>
    ''' This has the same joins, filters and net total as the PIS entry query, but base, rate and
    ''' tax come from the COFINS columns. The entry CST still comes from
    ''' GrupoTributacaoPIS.No_CstEntrada.
    ''' </summary>
    Friend Shared Function RegistroSpedC195PisCofins(CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date, CdProduto As Integer) As String

        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("")
        strSQL.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        strSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        strSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As Vl_Total,")
        ' A NULL base on every line gives 0. COFINS is computed per line at the company rate,
        ' rounded to cents and then summed.
        strSQL.AppendLine("         IsNull(Sum(ItemNotaEntrada.Vl_BCCofins),0) As Vl_BaseCalculo,")
        strSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        strSQL.AppendLine("         IsNull(Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100, 2)), 0) As Vl_Cofins,")
        strSQL.AppendLine("         IsNull(Max(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil),'') As Ds_IdentificacaoContaContabil")
        strSQL.AppendLine("FROM     EmpresaUsuaria")
        strSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        strSQL.AppendLine("         INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria= ItemNotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        strSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        strSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        strSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        strSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        strSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        strSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        strSQL.AppendLine("         And ItemNotaEntrada.Cd_ProdutoItem = @Cd_Produto")
        strSQL.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        strSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        ' The grouping must include the rate selected in the column list, so here it is Tx_Cofins
        ' rather than Tx_Pis.
        strSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins")

        Return strSQL.ToString()

    End Function


End Class
