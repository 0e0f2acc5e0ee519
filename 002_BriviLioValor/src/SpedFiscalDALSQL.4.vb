' Builds, as text, a T-SQL batch that gathers inbound (NotaEntrada) and outbound (NotaSaida)
' invoice headers for one user company and date range into the temporary table #C100, then selects
' every row sorted by date and invoice number. Inbound rows are added only for some SPED types and
' flag combinations, and outbound rows are always added. The batch is never run here: the caller
' must execute it and bind @CdPessoaUsuaria, @DtInicio and @DtFinal, which both SELECTs use.
' Per-invoice tax totals come from correlated subqueries over the item tables.
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.DFe
Imports BriviLio.ValorCTe.Comum
Imports BriviLio.ValorNFe.Comum

Partial Friend Class SpedFiscalDALSQL

#Region "SQL Server"

#Region "Registro 0450"

    ''' <summary>
    ''' Appends the statements to a StringBuilder in a fixed order: drop and create #C100, an
    ''' optional inbound INSERT, the outbound INSERT, then the final SELECT. NoTipoSped and the
    ''' three Boolean flags only decide which SQL fragments are appended; they are not placed into
    ''' the SQL as values.
    ''' </summary>
    Friend Shared Function _registroSped0450SQL(ByRef NoTipoSped As Integer, ByVal NoOpcaoTributacaoReceitaFederal As NoOpcaoTributacaoReceitaFederal, ByVal NaoCumulativoLucroReal As Boolean, ByVal IcExportaNotaConsumoPisCofins As Boolean, ByVal IcExportarNotaDeEntradaSemCredito As Boolean) As String
        Dim SQL As New System.Text.StringBuilder

        ' Dropping any existing #C100 first lets the batch run again on the same connection
        ' without a "table already exists" error from CREATE TABLE.
        SQL.AppendLine("If object_id('tempdb..#C100') is not null")
        SQL.AppendLine("   drop table #C100")
        SQL.AppendLine("")

        ' Both INSERTs use INSERT INTO #C100 SELECT with no column list, so values bind by
        ' position and the SELECT aliases are ignored. For example, the outbound alias No_Operacao
        ' still lands in NoOperacao. Adding, removing or reordering a column here requires the
        ' same change in both SELECT lists.
        SQL.AppendLine("CREATE Table #C100(")
        SQL.AppendLine("       NoOperacao int Null,")
        SQL.AppendLine("       CdTipoNF tinyint Null,")
        SQL.AppendLine("       NoEmitente int Null,")
        SQL.AppendLine("       CdPessoa int Null,")
        SQL.AppendLine("       DsModeloNF int Null,")
        SQL.AppendLine("       NoSituacao int Null,")
        SQL.AppendLine("       DsSerie varchar(3) Null,")
        SQL.AppendLine("       NoNotaFiscal int Null,")
        SQL.AppendLine("       DsChaveNfe varchar(44) Null,")
        SQL.AppendLine("       DtEmissao date Null,")
        SQL.AppendLine("       DtEntradaOuSaida date Null,")
        SQL.AppendLine("       VlNotaFiscal decimal(15,2) Null,")
        SQL.AppendLine("       DtPrimeiroVencimento date Null,")
        SQL.AppendLine("       VlDesconto decimal(15,2) Null,")
        SQL.AppendLine("       VlAbatimento Decimal(15, 2) Null,")
        SQL.AppendLine("       VlMercadoria decimal(15,2) Null,")
        SQL.AppendLine("       NoCobrancaFrete int Null,")
        SQL.AppendLine("       VlFrete decimal(15,2) Null,")
        SQL.AppendLine("       VlSeguro Decimal(15, 2) Null,")
        SQL.AppendLine("       Vl_OutrasDespesas decimal(15,2) Null,")
        SQL.AppendLine("       Vl_BaseCalculoIcms Decimal(15, 2) Null,")
        SQL.AppendLine("       Vl_Icms decimal(15,2) Null,")
        SQL.AppendLine("       VlBaseCalculoDiferencaAliquotaICMS Decimal(15, 2) Null,")
        SQL.AppendLine("       Vl_BaseCalculoIcmsST decimal(15,2) Null,")
        SQL.AppendLine("       Vl_IcmsST Decimal(15, 2) Null,")
        SQL.AppendLine("       Vl_Ipi decimal(15,2) Null,")
        SQL.AppendLine("       VlPis Decimal(15, 2) Null,")
        SQL.AppendLine("       VlCofins decimal(15,2) Null,")
        SQL.AppendLine("       VlPisST Decimal(15, 2) Null,")
        SQL.AppendLine("       VlCofinsST decimal(15,2) Null,")
        SQL.AppendLine("       Cd_SequencialNota Int Null,")
        SQL.AppendLine("       Cd_ContaAReceber Int Null,")
        SQL.AppendLine("       Dt_Vencimento Date Null,")
        SQL.AppendLine("       NmObservacao varchar(5000) Null,")
        SQL.AppendLine("       NmIdCliente varchar(5000) Null)")

        ' Inbound invoices are included when NoTipoSped is 1, or when it is 2 and
        ' NaoCumulativoLucroReal is True. For example, NoTipoSped = 2 with NaoCumulativoLucroReal
        ' = False, or NoTipoSped = 3, produces a batch with only outbound rows.
        If (NoTipoSped = 2 And NaoCumulativoLucroReal) Or NoTipoSped = 1 Then
            SQL.AppendLine("")
            SQL.AppendLine("INSERT INTO #C100")
            ' Inbound rows are marked with NoOperacao 0 and NoEmitente 1, and the supplier code
            ' fills CdPessoa.
            SQL.AppendLine("SELECT  0 As NoOperacao")
            SQL.AppendLine("       ,NotaEntrada.Cd_TipoNF")
            SQL.AppendLine("       ,1 As NoEmitente")
            SQL.AppendLine("       ,NotaEntrada.Cd_Fornecedor")
            SQL.AppendLine("       ,TipoNF.Ds_ModeloNF as DsModeloNF")
            ' A non-zero Ic_NotaAvulsa gives situation 8. A null flag is treated as 0, so the
            ' invoice gets situation 0.
            SQL.AppendLine("       ,Case When IsNull(NotaEntrada.Ic_NotaAvulsa, 0) <> 0 Then 8")
            SQL.AppendLine("             Else 0")
            SQL.AppendLine("        End As NoSituacao")
            SQL.AppendLine("       ,NotaEntrada.Ds_Serie")
            SQL.AppendLine("       ,NotaEntrada.No_Nota")
            ' Spaces are stripped from the access key, and a null key becomes an empty string
            ' rather than NULL.
            SQL.AppendLine("       ,REPLACE(IsNull(NotaEntrada.Ds_ChaveNfe,''), ' ','') As Ds_ChaveNfe")
            SQL.AppendLine("       ,NotaEntrada.Dt_Emissao as DtEmissao")
            SQL.AppendLine("       ,NotaEntrada.Dt_Entrega")
            SQL.AppendLine("       ,NotaEntrada.Vl_Total As VlNotaFiscal")
            ' Takes the earliest due date among the payables linked to this invoice. When no
            ' payable is linked, MIN returns NULL and the emission date is used instead.
            SQL.AppendLine("       ,(SELECT IsNull(MIN(ContaAPagar.Dt_Vencimento), NotaEntrada.Dt_Emissao)")
            SQL.AppendLine("        From   ContaAPagarDeNotaEntrada")
            SQL.AppendLine("                     INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                                And ContaAPagar.No_ContasAPagar = ContaAPagarDeNotaEntrada.No_ContasAPagar")
            SQL.AppendLine("                WHERE ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                      And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            SQL.AppendLine("                      And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
            SQL.AppendLine("                      And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota) As DtPrimeiroVencimento")
            SQL.AppendLine("              ,0 As VlDesconto")
            SQL.AppendLine("       , 0 As VlAbatimento")
            ' The VlMercadoria position receives the products total plus other expenses, IPI,
            ' freight and ICMS-ST. For example, 1000 + 50 + 100 + 30 + 20 gives 1200.
            SQL.AppendLine("              ,NotaEntrada.Vl_TotProd + NotaEntrada.Vl_OutrasDespesas + NotaEntrada.Vl_IPI + NotaEntrada.Vl_Frete  + NotaEntrada.Vl_IcmsST As Vl_TotProd")
            SQL.AppendLine("       , NotaEntrada.No_TipoFrete")
            SQL.AppendLine("              ,NotaEntrada.Vl_Frete")
            SQL.AppendLine("       , NotaEntrada.Vl_Seguro as VlSeguro ")
            SQL.AppendLine("              ,NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas")
            ' An item contributes to the ICMS base only when its rate is non-zero and its CFOP has
            ' Ic_GeraCreditoIcms = 1. Items with a null rate count as 0. An invoice with no items
            ' gets NULL, because SUM over no rows returns NULL.
            SQL.AppendLine(", (SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            SQL.AppendLine("                         When CFOP.Ic_GeraCreditoIcms = 1 Then ItemNotaEntrada.Vl_BaseCalculoIcms")
            SQL.AppendLine("                         Else 0")
            SQL.AppendLine("                    End)")
            SQL.AppendLine("From ItemNotaEntrada")
            SQL.AppendLine("                INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_BasCalIcms")
            SQL.AppendLine(", (SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            ' The ICMS value is rounded per item before summing. For example, a base of 333.33 at
            ' 18% gives 59.9994, which rounds to 60.00. The sum of rounded items can therefore
            ' differ from rounding the total.
            SQL.AppendLine("                         When CFOP.Ic_GeraCreditoIcms = 1 Then Round(ItemNotaEntrada.Vl_BaseCalculoIcms * ItemNotaEntrada.Tx_Icms / 100,2)")
            SQL.AppendLine("                         Else 0")
            SQL.AppendLine("                    End)")
            SQL.AppendLine("From ItemNotaEntrada")
            SQL.AppendLine("                INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_Icms")


            ' The rate-difference base is summed over all items of the invoice, with no CFOP or
            ' rate condition. Null item values count as 0.
            SQL.AppendLine(", (SELECT Sum(IsNull(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS, 0))")
            SQL.AppendLine("         FROM   ItemNotaEntrada")
            SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlBaseCalculoDiferencaAliquotaICMS")

            SQL.AppendLine(", NotaEntrada.Vl_BasCalIcmsST")
            SQL.AppendLine("       ,NotaEntrada.Vl_IcmsST")
            SQL.AppendLine(", NotaEntrada.Vl_IPI")
            ' PIS is each item's Vl_BCPis times the company's Tx_Pis, rounded per item. For
            ' example, a base of 200 at 1.65 gives 3.30. The inner joins to Produto and
            ' GrupoTributacaoPIS drop items whose product or tax group has no match. The COFINS
            ' subquery below follows the same pattern.
            SQL.AppendLine("       ,(SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
            SQL.AppendLine("From ItemNotaEntrada")
            SQL.AppendLine("                 INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                            And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            SQL.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("         WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("         And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlPis")
            SQL.AppendLine("       ,(SELECT  Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2))")
            SQL.AppendLine("From ItemNotaEntrada")
            SQL.AppendLine("                 INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                            And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            SQL.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("         WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("         And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlCofins")
            ' On inbound rows, PIS/COFINS-ST are fixed at 0 and No_Entrada fills the sequential
            ' column. Receivable and due date are NULL, and observation and client id are empty
            ' strings.
            SQL.AppendLine("       ,0 As VlPisST")
            SQL.AppendLine(", 0 As VlCofinsST")
            SQL.AppendLine("       ,NotaEntrada.No_Entrada As Cd_SequencialNota")
            SQL.AppendLine(", Null As Cd_ContaAReceber")
            SQL.AppendLine("       ,Null As Dt_Vencimento")
            SQL.AppendLine(",'' As NmObservacao")
            SQL.AppendLine(",'' As NmIdCliente")
            SQL.AppendLine("From NotaEntrada")
            SQL.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            ' Inbound invoices are filtered by delivery date (Dt_Entrega), while outbound ones are
            ' filtered by emission date.
            SQL.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            SQL.AppendLine("       And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
            ' Only type codes 1, 3 and 103 are read from NotaEntrada. Code 103 is also in the
            ' outbound list, so it is read from both tables.
            SQL.AppendLine("       And TipoNF.Cd_TipoNF in (1,3,103)")
            If (NoTipoSped = 2) Then
                If Not IcExportaNotaConsumoPisCofins Then
                    ' For SPED type 2 without IcExportaNotaConsumoPisCofins, an invoice is kept
                    ' only if at least one of its items has an operation other than 40. An invoice
                    ' whose items are all operation 40, or that has no items, is excluded.
                    SQL.AppendLine("       And (SELECT COUNT(*)")
                    SQL.AppendLine("            FROM   ItemNotaEntrada")
                    SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    SQL.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
                    SQL.AppendLine("                   And ItemNotaEntrada.Cd_Operacao Not In(40)) > 0")
                End If
                If Not IcExportarNotaDeEntradaSemCredito Then
                    ' Without IcExportarNotaDeEntradaSemCredito, the invoice must have a PIS total
                    ' above zero. An invoice with no matching items yields NULL, and NULL > 0 is
                    ' not true, so it is excluded as well.
                    SQL.AppendLine("       And (SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
                    SQL.AppendLine("From ItemNotaEntrada")
                    SQL.AppendLine("                    INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                    SQL.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                    SQL.AppendLine("                               And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
                    SQL.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
                    SQL.AppendLine("            WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    SQL.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) > 0")
                End If
            End If
        End If
        ' The outbound INSERT is appended for every SPED type and flag combination.
        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #C100")
        SQL.AppendLine("SELECT 1 As No_Operacao")
        SQL.AppendLine("      ,NotaSaida.Cd_TipoNF ")
        SQL.AppendLine("      ,0 As No_Emitente")
        SQL.AppendLine("      ,NotaSaida.Cd_Destinatario as CdPessoa")
        SQL.AppendLine("      ,TipoNF.Ds_ModeloNF as DsModeloNF ")
        ' The CASE stops at the first true branch. A cancelled invoice gets 2 even if its NF-e
        ' status is 3 or 5. Status 3 gives 4, status 5 gives 5, operation 91 gives 8, and anything
        ' else gives 0.
        SQL.AppendLine("      ,Case When Ic_Cancelada = 1 Then 2")
        SQL.AppendLine("            When No_StatusNFe = 3 Then 4")
        SQL.AppendLine("            When No_StatusNFe = 5 Then 5")
        SQL.AppendLine("            When Cd_Operacao = 91 Then 8")
        SQL.AppendLine("            Else 0")
        SQL.AppendLine("        End As NoSituacao")
        ' The series comes from TipoNF, not from the invoice row.
        SQL.AppendLine("      ,TipoNF.Ds_Serie as DsSerie ")
        SQL.AppendLine("      ,NotaSaida.No_Nota as NoNota")
        ' Unlike the inbound key, this key is not wrapped in IsNull, so a null key stays NULL.
        SQL.AppendLine("      ,REPLACE(NotaSaida.Ds_ChaveNfe, ' ','') as DsChaveNfe")
        SQL.AppendLine("      ,NotaSaida.Dt_Emissao as DtEmissao")
        ' Both ISNULL arguments are Dt_Emissao, so the entry/exit date column holds the emission
        ' date, which is what the final ORDER BY sorts on.
        SQL.AppendLine("      ,ISNULL(NotaSaida.Dt_Emissao, NotaSaida.Dt_Emissao) As DtEntradaOuSaida")
        SQL.AppendLine("      ,NotaSaida.Vl_TotalLiquido As VlTotalLiquido")
        SQL.AppendLine("      ,NotaSaida.Dt_Vencimento As DtPrimeiroVencimento")
        SQL.AppendLine("      ,0 As VlDesconto")
        SQL.AppendLine("      ,0 As VlAbatimento")
        SQL.AppendLine("      ,NotaSaida.Vl_TotProd")
        ' Freight type is fixed at 9, and freight and insurance values at 0, for every outbound
        ' row.
        SQL.AppendLine("      ,9 As NoTipoFrete")
        SQL.AppendLine("      ,0 As VlFrete")
        SQL.AppendLine("      ,0 As VlSeguro")
        SQL.AppendLine("      ,NotaSaida.Vl_OutrasDespesas as VlOutrasDespesa")
        ' Operations 90 to 93 report a zero ICMS base. The next CASE does the same for the ICMS
        ' value, and every other operation copies the invoice's stored figures.
        SQL.AppendLine("      ,CASE When Cd_Operacao = 90 then 0")
        SQL.AppendLine("            When Cd_Operacao = 91 then 0")
        SQL.AppendLine("            When Cd_Operacao = 92 then 0")
        SQL.AppendLine("            When Cd_Operacao = 93 then 0")
        SQL.AppendLine("            Else Vl_BasCalIcms")
        SQL.AppendLine("       End As Vl_BasCalIcms")
        SQL.AppendLine(",      CASE When Cd_Operacao = 90 then 0")
        SQL.AppendLine("            When Cd_Operacao = 91 then 0")
        SQL.AppendLine("            When Cd_Operacao = 92 then 0")
        SQL.AppendLine("            When Cd_Operacao = 93 then 0")
        SQL.AppendLine("            Else Vl_Icms")
        SQL.AppendLine("       End As Vl_Icms")
        SQL.AppendLine("      ,0 As VlBaseCalculoDiferencaAliquotaICMS")
        SQL.AppendLine("      ,NotaSaida.Vl_BasCalIcmsST")
        SQL.AppendLine("      ,NotaSaida.Vl_IcmsST")
        SQL.AppendLine("      ,NotaSaida.Vl_IPI")
        ' Here the rate is divided by 100 before multiplying, then rounded per item. Items are
        ' matched to the invoice by company, type and number.
        SQL.AppendLine("      ,(SELECT Sum(Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100),2))")
        SQL.AppendLine("        From   ItemNotaSaida")
        SQL.AppendLine("               INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("               INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("               INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("        WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("               And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlPis")
        SQL.AppendLine("      ,(Select Sum(Round(ItemNotaSaida.Vl_BCCofins * (EmpresaUsuaria.Tx_Cofins / 100),2))")
        SQL.AppendLine("        From   ItemNotaSaida")
        SQL.AppendLine("               INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("               INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("               INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("              And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlCofins")
        SQL.AppendLine("      ,0 As VlPisST")
        SQL.AppendLine("      ,0 As VlCofinsST")
        ' Outbound rows carry their own sequential number, receivable, due date, observation and
        ' client id.
        SQL.AppendLine("      ,NotaSaida.Cd_SequencialNota as CdSequencialNota ")
        SQL.AppendLine("      ,NotaSaida.Cd_ContaAReceber as CdContaAReceber")
        SQL.AppendLine("      ,NotaSaida.Dt_Vencimento as DtVencimento")
        SQL.AppendLine("      ,NotaSaida.Nm_Observacao as NmObservacao")
        SQL.AppendLine("      ,NotaSaida.Nm_IdCliente as NmIdCliente  ")
        SQL.AppendLine("From   NotaSaida")
        SQL.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF ")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Converting to Date drops the time of day. A note emitted at 15:30 on @DtFinal still
        ' falls inside the range, assuming @DtFinal carries no time.
        SQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        SQL.AppendLine("       And TipoNF.Cd_TipoNF In (101, 103, 104, 105)")

        SQL.AppendLine("")
        ' Returns inbound and outbound rows together, ordered by DtEntradaOuSaida and then
        ' NoNotaFiscal. Rows that tie on both keys have no guaranteed order.
        SQL.AppendLine("SELECT    *")
        SQL.AppendLine("FROM      #C100")
        SQL.AppendLine("ORDER BY  DtEntradaOuSaida ")
        SQL.AppendLine("         ,NoNotaFiscal ")

        ' Only the SQL text is returned; the caller opens the connection, sets the three
        ' parameters and reads the result.
        Return SQL.ToString
    End Function

#End Region

#End Region

End Class
