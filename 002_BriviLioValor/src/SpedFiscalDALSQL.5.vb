' Builds SQL Server batch text for the SPED records C100, C110, C113, C114 and C140. Each shared
' function only returns a string, so the caller must bind the @ parameters and run it. The C100
' batch stages entry and output invoices in the temp table #C100 and returns them sorted by date
' and number. Its rows carry the keys the other queries take: CdSequencialNota feeds
' @CdSequencialNota in C114 (output rows) and C140 (entry rows), and CdTipoNF and NoNotaFiscal
' match @CdTipoNF and @NoNota. The statements share no state in VB; only #C100 lives in the
' database session.
Imports System.Text
Imports BriviLio.Valor.Comum

Partial Friend Class SpedFiscalDALSQL

    Friend Shared Function _registroSpedC100SQL(ByRef NoTipoSped As Integer) As String
        Dim icOpcaoTributacao As Boolean
        Dim noOpcaoTributacao As Enumerador.NoOpcaoTributacaoReceitaFederal
        Dim sbSql As New StringBuilder

        ' Dropping any earlier #C100 first lets the batch run again on the same connection;
        ' otherwise the CREATE would fail because the temp table would still exist for that
        ' session.
        sbSql.AppendLine("If object_id('tempdb..#C100') is not null")
        sbSql.AppendLine("   drop table #C100")

        sbSql.AppendLine("")
        ' Both INSERTs below list no columns, so every SELECT value lands in this table by
        ' position, not by its alias. Adding, removing or reordering a column here means changing
        ' both SELECT lists the same way.
        sbSql.AppendLine("CREATE Table #C100(")
        sbSql.AppendLine("       NoOperacao int Null,")
        sbSql.AppendLine("       CdOperacao int Null,")
        sbSql.AppendLine("       CdTipoNF tinyint Null,")
        sbSql.AppendLine("       NoEmitente int Null,")
        sbSql.AppendLine("       CdPessoa int Null,")
        sbSql.AppendLine("       DsModeloNF int Null,")
        sbSql.AppendLine("       NoSituacao int Null,")
        sbSql.AppendLine("       DsSerie varchar(3) Null,")
        sbSql.AppendLine("       NoNotaFiscal int Null,")
        sbSql.AppendLine("       DsChaveNfe varchar(44) Null,")
        sbSql.AppendLine("       DtEmissao date Null,")
        sbSql.AppendLine("       DtEntradaOuSaida date Null,")
        sbSql.AppendLine("       VlNotaFiscal decimal(15,2) Null,")
        sbSql.AppendLine("       DtPrimeiroVencimento date Null,")
        sbSql.AppendLine("       VlDesconto decimal(15,2) Null,")
        sbSql.AppendLine("       VlAbatimento Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlMercadoria decimal(15,2) Null,")
        sbSql.AppendLine("       NoCobrancaFrete int Null,")
        sbSql.AppendLine("       VlFrete decimal(15,2) Null,")
        sbSql.AppendLine("       VlSeguro Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlOutrasDespesas decimal(15,2) Null,")
        sbSql.AppendLine("       VlBaseCalculoIcms Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlIcms decimal(15,2) Null,")
        sbSql.AppendLine("       VlBaseCalculoDiferencaAliquotaICMS Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlBaseCalculoIcmsST decimal(15,2) Null,")
        sbSql.AppendLine("       VlIcmsST Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlIpi decimal(15,2) Null,")
        sbSql.AppendLine("       VlPis Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlCofins decimal(15,2) Null,")
        sbSql.AppendLine("       VlPisST Decimal(15, 2) Null,")
        sbSql.AppendLine("       VlCofinsST decimal(15,2) Null,")
        sbSql.AppendLine("       CdSequencialNota Int Null,")
        sbSql.AppendLine("       CdContaAReceber Int Null,")
        sbSql.AppendLine("       DtVencimento Date Null,")
        sbSql.AppendLine("       NmObservacao varchar(5000) Null,")
        sbSql.AppendLine("       NmIdCliente varchar(5000) Null,")
        sbSql.AppendLine("       DsMesAnoReferencia varchar(7) Null)")

        ' VB's And binds tighter than Or, so this reads as (NoTipoSped = 2 And the comparison) Or
        ' NoTipoSped = 1. NoTipoSped = 1 always gets entry invoices.
        If NoTipoSped = 2 And CInt(noOpcaoTributacao) = CInt(icOpcaoTributacao) _
           Or NoTipoSped = 1 Then

            sbSql.AppendLine("")
            ' Entry-invoice rows are tagged NoOperacao 0. Because of positional insert, Dt_Entrega
            ' (alias DtEntrega) fills DtEntradaOuSaida, No_Nota fills NoNotaFiscal and
            ' No_TipoFrete fills NoCobrancaFrete.
            sbSql.AppendLine("INSERT INTO #C100")
            sbSql.AppendLine("SELECT 0 As NoOperacao")
            sbSql.AppendLine("      ,ISNULL(NotaEntrada.Cd_Operacao, 0) As CdOperacao")
            sbSql.AppendLine("      ,NotaEntrada.Cd_TipoNF As CdTipoNF")
            ' NoEmitente is 1 when the supplier is a different person from @CdPessoaUsuaria. It is
            ' 0 when the company is its own supplier, and a NULL supplier also counts as 0 here,
            ' which yields 1.
            sbSql.AppendLine("      ,Case When IsNull(NotaEntrada.Cd_Fornecedor, 0) <> @CdPessoaUsuaria Then 1")
            sbSql.AppendLine("            Else 0")
            sbSql.AppendLine("       End As NoEmitente")
            sbSql.AppendLine("      ,NotaEntrada.Cd_Fornecedor")
            sbSql.AppendLine("      ,TipoNF.Ds_ModeloNF as DsModeloNF")

            ' The WHEN branches are tested in order. A loose invoice (Ic_NotaAvulsa = 1) gets 8
            ' whatever its NF-e status; otherwise status 2→2, 3→4, 5→5, and anything else,
            ' including NULL, gives 0.
            sbSql.AppendLine("      ,Case When IsNull(NotaEntrada.Ic_NotaAvulsa, 0) = 1 Then 8")
            sbSql.AppendLine("	        When NotaEntrada.No_StatusNFe = 2 Then 2")
            sbSql.AppendLine("	        When No_StatusNFe = 3 Then 4")
            sbSql.AppendLine("	        When No_StatusNFe = 5 Then 5")
            sbSql.AppendLine("            Else 0")
            sbSql.AppendLine("       End As NoSituacao")
            sbSql.AppendLine("      ,NotaEntrada.Ds_Serie As DsSerie")
            sbSql.AppendLine("      ,NotaEntrada.No_Nota As NoNota")
            sbSql.AppendLine("      ,IsNull(NotaEntrada.Ds_ChaveNfe,'') As DsChaveNfe")
            sbSql.AppendLine("      ,NotaEntrada.Dt_Emissao as DtEmissao")
            sbSql.AppendLine("      ,NotaEntrada.Dt_Entrega as DtEntrega")
            sbSql.AppendLine("      ,NotaEntrada.Vl_Total As VlNotaFiscal")
            ' Takes the earliest due date among the payables linked to this invoice. MIN over no
            ' rows is NULL, so an invoice with no payables falls back to its emission date.
            sbSql.AppendLine("      ,(SELECT IsNull(MIN(ContaAPagar.Dt_Vencimento), NotaEntrada.Dt_Emissao)")
            sbSql.AppendLine("        From  ContaAPagarDeNotaEntrada")
            sbSql.AppendLine("              INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                         And ContaAPagar.No_ContasAPagar = ContaAPagarDeNotaEntrada.No_ContasAPagar")
            sbSql.AppendLine("        WHERE ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("              And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            sbSql.AppendLine("              And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
            sbSql.AppendLine("              And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota) As DtPrimeiroVencimento")
            sbSql.AppendLine("      ,0 As VlDesconto")
            sbSql.AppendLine("      ,0 As VlAbatimento")
            ' VlMercadoria is the sum of products, other expenses, IPI, freight and ICMS-ST. For
            ' example, 100 + 5 + 10 + 8 + 7 = 130. A NULL in any of these makes the whole value
            ' NULL.
            sbSql.AppendLine("      ,NotaEntrada.Vl_TotProd + NotaEntrada.Vl_OutrasDespesas + NotaEntrada.Vl_IPI + NotaEntrada.Vl_Frete + NotaEntrada.Vl_IcmsST As VlTotProd")
            sbSql.AppendLine("      ,NotaEntrada.No_TipoFrete")
            sbSql.AppendLine("      ,NotaEntrada.Vl_Frete")
            sbSql.AppendLine("      ,NotaEntrada.Vl_Seguro as VlSeguro ")
            sbSql.AppendLine("      ,NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas")
            ' Adds an item's ICMS base only when it has a non-zero rate and its CFOP has
            ' Ic_GeraCreditoIcms = 1. The inner join drops items whose CFOP row is missing, and an
            ' invoice with no matching items gets NULL rather than 0.
            sbSql.AppendLine("      ,(SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            sbSql.AppendLine("                        When CFOP.Ic_GeraCreditoIcms = 1 Then ItemNotaEntrada.Vl_BaseCalculoIcms")
            sbSql.AppendLine("                        Else 0")
            sbSql.AppendLine("                    End)")
            sbSql.AppendLine("        From ItemNotaEntrada")
            sbSql.AppendLine("             INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            sbSql.AppendLine("       WHERE ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("             And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_BasCalIcms")
            ' Each item's ICMS is rounded before summing. For example, a base of 200 at 18 gives
            ' ROUND(200 * 18 / 100, 2) = 36.00. The filter is the same as the base column above,
            ' so both columns cover the same items.
            sbSql.AppendLine("      ,(SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            sbSql.AppendLine("                        When CFOP.Ic_GeraCreditoIcms = 1 Then Round(ItemNotaEntrada.Vl_BaseCalculoIcms * ItemNotaEntrada.Tx_Icms / 100,2)")
            sbSql.AppendLine("                        Else 0")
            sbSql.AppendLine("                    End)")
            sbSql.AppendLine("       From ItemNotaEntrada")
            sbSql.AppendLine("            INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            sbSql.AppendLine("       WHERE ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("             And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_Icms")
            ' Unlike the ICMS columns, this adds every item's rate-difference base, with no CFOP
            ' check. NULL item values count as 0.
            sbSql.AppendLine("      ,(SELECT Sum(IsNull(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS, 0))")
            sbSql.AppendLine("               FROM   ItemNotaEntrada")
            sbSql.AppendLine("       WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                      And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlBaseCalculoDiferencaAliquotaICMS")
            sbSql.AppendLine("      ,NotaEntrada.Vl_BasCalIcmsST")
            sbSql.AppendLine("      ,NotaEntrada.Vl_IcmsST")
            sbSql.AppendLine("      ,NotaEntrada.Vl_IPI")
            ' PIS uses the company's rate, not a per-item rate, and rounds each item. For example,
            ' a base of 1000 at 1.65 gives 16.50. The inner joins to Produto and
            ' GrupoTributacaoPIS leave out items whose product has no PIS group row.
            sbSql.AppendLine("      ,(SELECT Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
            sbSql.AppendLine("        From   ItemNotaEntrada")
            sbSql.AppendLine("               INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("               INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            sbSql.AppendLine("               INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            sbSql.AppendLine("        WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("               And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlPis")
            ' Has the same shape as the PIS column, but uses Vl_BCCofins and Tx_Cofins. For
            ' example, a base of 1000 at 7.6 gives 76.00. It also joins GrupoTributacaoPIS, so it
            ' covers the same items as PIS.
            sbSql.AppendLine("       ,(SELECT Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2))")
            sbSql.AppendLine("         From   ItemNotaEntrada")
            sbSql.AppendLine("                INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                           And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            sbSql.AppendLine("                INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            sbSql.AppendLine("         WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlCofins")
            sbSql.AppendLine("       ,0 As VlPisST")
            sbSql.AppendLine("       ,0 As VlCofinsST")
            ' No_Entrada is the value that _registroSpedC140SQL expects as @CdSequencialNota to
            ' find this invoice's installments.
            sbSql.AppendLine("       ,NotaEntrada.No_Entrada As CdSequencialNota")
            sbSql.AppendLine("       ,Null As Cd_ContaAReceber")
            sbSql.AppendLine("       ,Null As Dt_Vencimento")
            sbSql.AppendLine("       ,'' As NmObservacao")
            sbSql.AppendLine("       ,'' As NmIdCliente")
            sbSql.AppendLine("       ,NotaEntrada.Ds_MesAnoReferencia As DsMesAnoReferencia")
            ' The inner join to TipoNF drops invoices whose type has no row for the same company.
            sbSql.AppendLine("From   NotaEntrada")
            sbSql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sbSql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            sbSql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' Converting to date removes the time of day, so a delivery at 23:59 on @DtFinal is
            ' still inside the range.
            sbSql.AppendLine("       And  Convert(Date, NotaEntrada.Dt_Entrega) Between  @DtInicio And @DtFinal")
            sbSql.AppendLine("       And TipoNF.Cd_TipoNF in (1,3,103)")
            ' The two filters below apply only when NoTipoSped is 2, and each one is skipped when
            ' its company flag is set.
            If NoTipoSped = 2 Then
                ' Without the flag, an invoice is kept only if at least one of its items has an
                ' operation other than 40. An invoice whose items are all operation 40, or that
                ' has no items, is left out.
                If Not Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins Then
                    sbSql.AppendLine("       And (SELECT COUNT(*)")
                    sbSql.AppendLine("            FROM   ItemNotaEntrada")
                    sbSql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    sbSql.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
                    sbSql.AppendLine("                   And ItemNotaEntrada.Cd_Operacao Not In(40)) > 0")
                End If
                ' Without the flag, an invoice needs a positive PIS total worked out as in the
                ' VlPis column. A NULL sum, from no items that qualify, fails > 0 and drops the
                ' invoice the same way a zero does.
                If Not Contexto.EmpresaUsuariaBO.IcExportarNotaDeEntradaSemCredito Then
                    sbSql.AppendLine("       And (SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
                    sbSql.AppendLine("From ItemNotaEntrada")
                    sbSql.AppendLine("                    INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                    sbSql.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                    sbSql.AppendLine("                               And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
                    sbSql.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
                    sbSql.AppendLine("            WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    sbSql.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) > 0")
                End If
            End If
        End If

        sbSql.AppendLine("")
        ' Output-invoice rows, tagged NoOperacao 1, are always appended whatever NoTipoSped is.
        ' Their emission date fills DtEntradaOuSaida, and Vl_TotalLiquido fills VlNotaFiscal.
        sbSql.AppendLine("INSERT INTO #C100")
        sbSql.AppendLine("SELECT 1 As NoOperacao")
        sbSql.AppendLine("      ,NotaSaida.Cd_Operacao As CdOperacao")
        sbSql.AppendLine("      ,NotaSaida.Cd_TipoNF as CdTipoNF ")
        ' Output invoices are always marked as issued by the company itself, with 0.
        sbSql.AppendLine("      ,0 As NoEmitente")
        sbSql.AppendLine("      ,NotaSaida.Cd_Destinatario as CdPessoa")
        sbSql.AppendLine("      ,TipoNF.Ds_ModeloNF as DsModeloNF ")
        ' The order of the WHEN branches decides the result. Status 2, 3, 5 and 0 map to 2, 4, 5
        ' and 9 before operation 91 is checked. An operation-91 invoice with status 2 gets 2, and
        ' it gets 8 only when its status is none of those.
        sbSql.AppendLine("      ,Case When No_StatusNFe = 2 Then 2")
        sbSql.AppendLine("            When No_StatusNFe = 3 Then 4")
        sbSql.AppendLine("            When No_StatusNFe = 5 Then 5")
        sbSql.AppendLine("            When No_StatusNFe = 0 Then 9")
        sbSql.AppendLine("            When Cd_Operacao = 91 Then 8")
        sbSql.AppendLine("            Else 0")
        sbSql.AppendLine("       End As NoSituacao")
        sbSql.AppendLine("      ,TipoNF.Ds_Serie as DsSerie ")
        sbSql.AppendLine("      ,NotaSaida.No_Nota as NoNota")
        sbSql.AppendLine("      ,NotaSaida.Ds_ChaveNfe as DsChaveNfe")
        sbSql.AppendLine("      ,NotaSaida.Dt_Emissao as DtEmissao")
        sbSql.AppendLine("      ,ISNULL(NotaSaida.Dt_Emissao, NotaSaida.Dt_Emissao) As DtEntradaOuSaida")
        sbSql.AppendLine("      ,NotaSaida.Vl_TotalLiquido As VlTotalLiquido")
        ' The output invoice's own due date fills both DtPrimeiroVencimento and, further down,
        ' DtVencimento.
        sbSql.AppendLine("      ,NotaSaida.Dt_Vencimento As DtPrimeiroVencimento")
        sbSql.AppendLine("      ,0 As VlDesconto")
        sbSql.AppendLine("      ,0 As VlAbatimento")
        sbSql.AppendLine("      ,NotaSaida.Vl_TotProd")
        ' The freight-charge column is fixed at 9, and freight and insurance are fixed at 0 for
        ' every output invoice.
        sbSql.AppendLine("      ,9 As NoTipoFrete")
        sbSql.AppendLine("      ,0 As VlFrete")
        sbSql.AppendLine("      ,0 As VlSeguro")
        sbSql.AppendLine("      ,NotaSaida.Vl_OutrasDespesas as VlOutrasDespesa")
        ' For operations 90 to 93, the ICMS base and the ICMS value in the next column are both
        ' reported as 0. Any other operation passes the invoice's stored values through.
        sbSql.AppendLine("      ,CASE When Cd_Operacao = 90 then 0")
        sbSql.AppendLine("            When Cd_Operacao = 91 then 0")
        sbSql.AppendLine("            When Cd_Operacao = 92 then 0")
        sbSql.AppendLine("            When Cd_Operacao = 93 then 0")
        sbSql.AppendLine("            Else Vl_BasCalIcms")
        sbSql.AppendLine("           End As VlBasCalIcms")
        sbSql.AppendLine("      ,CASE When Cd_Operacao = 90 then 0")
        sbSql.AppendLine("             When Cd_Operacao = 91 then 0")
        sbSql.AppendLine("             When Cd_Operacao = 92 then 0")
        sbSql.AppendLine("             When Cd_Operacao = 93 then 0")
        sbSql.AppendLine("             Else Vl_Icms")
        sbSql.AppendLine("        End As VlIcms")
        sbSql.AppendLine("       ,0 As VlBaseCalculoDiferencaAliquotaICMS")
        sbSql.AppendLine("       ,NotaSaida.Vl_BasCalIcmsST as VlBasCalIcmsST")
        sbSql.AppendLine("       ,NotaSaida.Vl_IcmsST as VlIcmsST")
        sbSql.AppendLine("       ,NotaSaida.Vl_IPI as VlIPI")

        ' Same per-item rounding as the entry PIS. Items are matched by company, type and note
        ' number, not by a sequence number. An invoice with no matching items gets NULL.
        sbSql.AppendLine("       ,(SELECT Sum(Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100),2))")
        sbSql.AppendLine("         From   ItemNotaSaida")
        sbSql.AppendLine("                INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                           And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sbSql.AppendLine("                INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sbSql.AppendLine("         WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sbSql.AppendLine("                And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlPis")
        sbSql.AppendLine("       ,(Select Sum(Round(ItemNotaSaida.Vl_BCCofins * (EmpresaUsuaria.Tx_Cofins / 100),2))")
        sbSql.AppendLine("         From   ItemNotaSaida")
        sbSql.AppendLine("                INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                           And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sbSql.AppendLine("                INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sbSql.AppendLine("         WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sbSql.AppendLine("                And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlCofins")
        sbSql.AppendLine("       ,0 As VlPisST")
        sbSql.AppendLine("       ,0 As VlCofinsST")
        ' Cd_SequencialNota is the key _registroSpedC114SQL expects as @CdSequencialNota to find
        ' the coupons linked to this invoice.
        sbSql.AppendLine("       ,NotaSaida.Cd_SequencialNota as CdSequencialNota ")
        sbSql.AppendLine("       ,NotaSaida.Cd_ContaAReceber as CdContaAReceber")
        sbSql.AppendLine("       ,NotaSaida.Dt_Vencimento as DtVencimento")
        ' SQL Server counts SUBSTRING positions from 1, so starting at 0 keeps at most the first
        ' 244 characters.
        sbSql.AppendLine("       ,SUBSTRING(NotaSaida.Nm_Observacao, 0, 245) As NmObservacao")
        sbSql.AppendLine("       ,NotaSaida.Nm_IdCliente As NmIdCliente  ")
        sbSql.AppendLine("       ,NotaSaida.Ds_MesAnoReferencia As DsMesAnoReferencia  ")

        sbSql.AppendLine("From    NotaSaida")
        sbSql.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("                   And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF ")
        sbSql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Output invoices are filtered by emission date, while entry invoices use delivery date.
        ' Both ignore the time of day.
        sbSql.AppendLine("        And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        sbSql.AppendLine("        And TipoNF.Cd_TipoNF In (3, 101, 103, 104, 105)")

        sbSql.AppendLine("")
        ' Rows are sorted by DtEntradaOuSaida and then NoNotaFiscal, so entry and output invoices
        ' of the same day are mixed together by number.
        sbSql.AppendLine("Select    *")
        sbSql.AppendLine("FROM      #C100")
        sbSql.AppendLine("ORDER BY  DtEntradaOuSaida ")
        sbSql.AppendLine("         ,NoNotaFiscal ")

        Return sbSql.ToString()
    End Function

    Friend Shared Function _registroSpedC110NotaSaida() As String
        Dim sbSql As New StringBuilder

        sbSql.AppendLine("")
        sbSql.AppendLine("Select Nm_Observacao As NmObservacao,")
        sbSql.AppendLine("       Nm_IdCliente As NmIdCliente")
        sbSql.AppendLine("FROM   NotaSaida")
        sbSql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sbSql.AppendLine("       And Cd_TipoNF = @CdTipoNF ")
        sbSql.AppendLine("       And No_Nota = @NoNota")

        Return sbSql.ToString()
    End Function

    Friend Shared Function _registroSpedC113SQL() As String
        Dim sbSql As New StringBuilder

        ' The join to ItemNotaSaida gives one row per item, so DISTINCT collapses them to one row
        ' per invoice.
        sbSql.AppendLine("Select Distinct")
        ' A NULL recipient is reported as participant 0 instead of NULL.
        sbSql.AppendLine("       ISNULL(NotaSaida.Cd_Destinatario, 0) As COD_PART,")
        sbSql.AppendLine("       TipoNF.Ds_ModeloNF As COD_MOD,")
        sbSql.AppendLine("       TipoNF.Ds_Serie As SER,")
        sbSql.AppendLine("       TipoNF.Cd_SubSerie As Sub,")
        sbSql.AppendLine("       NotaSaida.No_Nota As NUM_DOC,")
        sbSql.AppendLine("       Convert(Date, NotaSaida.Dt_Emissao) As DT_DOC,")
        sbSql.AppendLine("       NotaSaida.Ds_ChaveNFe As CHV_DOCe")
        sbSql.AppendLine("From   NotaSaida")
        sbSql.AppendLine("       INNER Join ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("	           And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sbSql.AppendLine("			   And ItemNotaSaida.No_Nota = NotaSaida.no_Nota")
        sbSql.AppendLine("	   INNER Join TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSql.AppendLine("	              And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sbSql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSql.AppendLine("       And ItemNotaSaida.Cd_TipoNF IN (104, 105)")
        sbSql.AppendLine("	   And NotaSaida.No_StatusNFe In (1, 4)")
        sbSql.AppendLine("       And ItemNotaSaida.No_NotaFaturamento = @NoNota")
        sbSql.AppendLine("       And ItemNotaSaida.Cd_TipoNFFaturamento = 103")
        sbSql.AppendLine("ORDER BY NUM_DOC--NotaSaida.No_Nota")

        Return sbSql.ToString()
    End Function

    Friend Shared Function _registroSpedC114SQL() As String
        Dim sbSql As New StringBuilder

        sbSql.AppendLine("")
        sbSql.AppendLine("SELECT   ECF.No_Serie as NoSerie,")
        sbSql.AppendLine("         ECF.No_Impressora as NoImpressora,")
        sbSql.AppendLine("         CupomFiscal.No_CupomFiscal as NoCupomFiscal,")
        sbSql.AppendLine("         CupomFiscal.Dt_Emissao as DtEmissao")
        sbSql.AppendLine("FROM     CupomFiscal")
        ' The inner join to ECF drops coupons whose printer number has no ECF row for the same
        ' company.
        sbSql.AppendLine("         INNER JOIN ECF On ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sbSql.AppendLine("                    And ECF.No_Impressora = CupomFiscal.No_Impressora")
        sbSql.AppendLine("         INNER JOIN ContaAReceber On  ContaAReceber.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sbSql.AppendLine("                    And ContaAReceber.Cd_ContaAReceber = CupomFiscal.Cd_ContaAReceber")
        sbSql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sbSql.AppendLine("                    And NotaSaida.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        sbSql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sbSql.AppendLine("         And NotaSaida.Cd_SequencialNota =  @CdSequencialNota")
        sbSql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")


        sbSql.AppendLine("")
        ' UNION removes repeated rows, so a coupon linked by both the receivable and the
        ' invoice number is returned only once.
        sbSql.AppendLine("UNION")
        sbSql.AppendLine("")

        sbSql.AppendLine("SELECT   ECF.No_Serie as NoSerie,")
        sbSql.AppendLine("         ECF.No_Impressora as NoImpressora,")
        sbSql.AppendLine("         CupomFiscal.No_CupomFiscal as NoCupomFiscal,")
        sbSql.AppendLine("         CupomFiscal.Dt_Emissao as DtEmissao")
        sbSql.AppendLine("FROM     CupomFiscal")
        sbSql.AppendLine("         INNER JOIN ECF On ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sbSql.AppendLine("                    And ECF.No_Impressora = CupomFiscal.No_Impressora")
        ' Here the coupon links straight to the invoice by Cd_TipoNF and No_NF, with no receivable
        ' needed.
        sbSql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sbSql.AppendLine("                    And NotaSaida.Cd_TipoNF = CupomFiscal.Cd_TipoNF")
        sbSql.AppendLine("                    And NotaSaida.No_Nota = CupomFiscal.No_NF")
        sbSql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sbSql.AppendLine("         And NotaSaida.Cd_SequencialNota =  @CdSequencialNota")
        sbSql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        Return sbSql.ToString()
    End Function

    Friend Shared Function _registroSpedC140SQL() As String
        Dim sbSql As New StringBuilder

        sbSql.AppendLine("")
        sbSql.AppendLine("SELECT ContaAPagar.No_ContasAPagar As NUM_TIT,")
        sbSql.AppendLine("       1 As IND_EMIT,")
        ' Payable types 1, 3 and 2 map to '00', '01' and '02'. Every other type, including one
        ' with no matching CASE value, gets '99'.
        sbSql.AppendLine("       Case ContaAPagar.Cd_TipoContaAPagar")
        sbSql.AppendLine("	        When 1 Then '00' -- Duplicata")
        sbSql.AppendLine("            When 3 Then '01' -- Cheque")
        sbSql.AppendLine("            When 2 Then '02' -- Promissória")
        sbSql.AppendLine("            Else '99' -- Outros (descrever)")
        sbSql.AppendLine("		End As IND_TIT,")
        sbSql.AppendLine("		TipoContaAPagar.Ds_ContaAPagar As DESC_TIT,")
        ' VL_TIT holds the invoice total and repeats on every installment row, while VL_PARC holds
        ' that row's own debit.
        sbSql.AppendLine("		NotaEntrada.Vl_Total As VL_TIT,")
        sbSql.AppendLine("		ContaAPagar.Dt_Vencimento As DT_VCTO,")
        sbSql.AppendLine("		ContaAPagar.Vl_Debito As VL_PARC,")
        ' QtParcelas counts every payable linked to the invoice. This can be higher than the
        ' number of rows returned when a payable has no ContaAPagar or TipoContaAPagar row,
        ' because the inner joins below drop that payable.
        sbSql.AppendLine("		(SELECT COUNT(*) FROM ContaAPagarDeNotaEntrada")
        sbSql.AppendLine("		 WHERE  ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sbSql.AppendLine("		          And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sbSql.AppendLine("				  And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota")
        sbSql.AppendLine("				  And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor) As QtParcelas")
        sbSql.AppendLine("FROM   NotaEntrada")
        sbSql.AppendLine("       INNER JOIN ContaAPagarDeNotaEntrada On ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sbSql.AppendLine("	              And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sbSql.AppendLine("				  And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota")
        sbSql.AppendLine("				  And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
        sbSql.AppendLine("       INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sbSql.AppendLine("	              And ContaAPagar.No_ContasAPagar = ContaAPagarDeNotaEntrada.No_ContasAPagar")
        sbSql.AppendLine("	   INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")
        sbSql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' The invoice is found by its entry sequence, not by supplier and number. The link to
        ' payables still uses type, number and supplier.
        sbSql.AppendLine("       And NotaEntrada.No_Entrada = @CdSequencialNota")
        sbSql.AppendLine("ORDER BY ContaAPagar.No_ContasAPagar")

        Return sbSql.ToString()
    End Function

End Class
