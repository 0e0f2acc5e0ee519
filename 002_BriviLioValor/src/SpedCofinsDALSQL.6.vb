' Builds the T-SQL text for three statement sets that gather invoice data for a tax file; nothing
' here opens a connection or runs the SQL. Each function starts a new StringBuilder and returns a
' string, so the functions share no state and can be called in any order. The caller must bind
' @CdPessoaUsuaria and, for the two invoice queries, @DtInicio and @DtFinal. The first function
' stages incoming and outgoing notes in a temporary table and then reads it back sorted. The other
' two are single SELECT statements: one over the chart of accounts, and one joining both note
' kinds for type 255.
Imports System.Text

Partial Friend Class SpedCofinsDALSQL

    ''' <summary>
    ''' Returns one multi-statement batch: create #C100, insert incoming notes if the flags allow,
    ''' insert outgoing notes in every case, then select everything. Because #C100 is a session temp
    ''' table, the whole string must run as one command. NoTipoSped and
    ''' NoOpcaoTributacaoReceitaFederal decide whether incoming notes appear at all. The two Ic
    ''' flags add row filters only when NoTipoSped is 2.
    ''' </summary>
    Friend Shared Function _registroSped0450SQL(ByRef NoTipoSped As Integer, _
                                                ByVal NoOpcaoTributacaoReceitaFederal As Comum.Enumerador.NoOpcaoTributacaoReceitaFederal, _
                                                ByVal NaoCumulativoLucroReal As Boolean, _
                                                ByVal IcExportaNotaConsumoPisCofins As Boolean, _
                                                ByVal IcExportarNotaDeEntradaSemCredito As Boolean) As String

        ' AppendLine ends every fragment with a newline. Fragments that have no leading or
        ' trailing space therefore never run into the next SQL token.
        Dim sql As New StringBuilder
        sql.AppendLine("")
        ' Dropping an existing #C100 lets the same session run this batch again. Without it, the
        ' CREATE TABLE below would fail because the table already exists.
        sql.AppendLine("If object_id('tempdb..#C100') is not NULL")
        sql.AppendLine("DROP TABLE #C100")
        sql.AppendLine("")
        ' Both INSERTs below use SELECT without a column list, so values land by position, not by
        ' alias. For example, the alias Vl_TotProd fills VlMercadoria, and No_TipoFrete fills
        ' NoCobrancaFrete. Any column added here needs a value at the same place in both SELECTs.
        sql.AppendLine("CREATE Table #C100(")
        sql.AppendLine("       NoOperacao int Null,")
        sql.AppendLine("       CdTipoNF tinyint Null,")
        sql.AppendLine("       NoEmitente int Null,")
        sql.AppendLine("       CdPessoa int Null,")
        sql.AppendLine("       DsModeloNF int Null,")
        sql.AppendLine("       NoSituacao int Null,")
        sql.AppendLine("       DsSerie varchar(3) Null,")
        sql.AppendLine("       NoNotaFiscal int Null,")
        sql.AppendLine("       DsChaveNfe varchar(44) Null,")
        sql.AppendLine("       DtEmissao date Null,")
        sql.AppendLine("       DtEntradaOuSaida date Null,")
        sql.AppendLine("       VlNotaFiscal decimal(15,2) Null,")
        sql.AppendLine("       DtPrimeiroVencimento date Null,")
        sql.AppendLine("       VlDesconto decimal(15,2) Null,")
        sql.AppendLine("       VlAbatimento Decimal(15, 2) Null,")
        sql.AppendLine("       VlMercadoria decimal(15,2) Null,")
        sql.AppendLine("       NoCobrancaFrete int Null,")
        sql.AppendLine("       VlFrete decimal(15,2) Null,")
        sql.AppendLine("       VlSeguro Decimal(15, 2) Null,")
        sql.AppendLine("       Vl_OutrasDespesas decimal(15,2) Null,")
        sql.AppendLine("      Vl_BaseCalculoIcms Decimal(15, 2) Null,")
        sql.AppendLine("       Vl_Icms decimal(15,2) Null,")
        sql.AppendLine("       VlBaseCalculoDiferencaAliquotaICMS Decimal(15, 2) Null,")
        sql.AppendLine("       Vl_BaseCalculoIcmsST decimal(15,2) Null,")
        sql.AppendLine("       Vl_IcmsST Decimal(15, 2) Null,")
        sql.AppendLine("       Vl_Ipi decimal(15,2) Null,")
        sql.AppendLine("       VlPis Decimal(15, 2) Null,")
        sql.AppendLine("       VlCofins decimal(15,2) Null,")
        sql.AppendLine("       VlPisST Decimal(15, 2) Null,")
        sql.AppendLine("       VlCofinsST decimal(15,2) Null,")
        sql.AppendLine("       Cd_SequencialNota Int Null,")
        sql.AppendLine("       Cd_ContaAReceber Int Null,")
        sql.AppendLine("       Dt_Vencimento Date Null,")
        sql.AppendLine("       NmObservacao varchar(5000) Null,")
        sql.AppendLine("       NmIdCliente varchar(5000) Null)")

        ' Incoming notes are included when NoTipoSped is 1, whatever the option. They are also
        ' included when NoTipoSped is 2 and the option is Normal. For any other combination, such
        ' as NoTipoSped 3, the table holds only outgoing notes.
        If (NoTipoSped = 2 And NoOpcaoTributacaoReceitaFederal = Comum.Enumerador.NoOpcaoTributacaoReceitaFederal.Normal) Or NoTipoSped = 1 Then
            sql.AppendLine("")
            sql.AppendLine("INSERT INTO #C100")
            ' Incoming rows get NoOperacao 0 and NoEmitente 1, and outgoing rows get the reverse.
            ' Either column therefore tells which INSERT produced a row.
            sql.AppendLine("       SELECT  0 As NoOperacao")
            sql.AppendLine("       , NotaEntrada.Cd_TipoNF")
            sql.AppendLine("       , 1 As NoEmitente")
            sql.AppendLine("       , NotaEntrada.Cd_Fornecedor")
            sql.AppendLine("       , TipoNF.Ds_ModeloNF as DsModeloNF")
            ' Any non-zero avulsa flag, not just 1, gives situation 8. A NULL flag counts as 0.
            sql.AppendLine("       ,Case When IsNull(NotaEntrada.Ic_NotaAvulsa, 0) <> 0 Then 8")
            sql.AppendLine("                    Else 0")
            sql.AppendLine("               End As NoSituacao")
            sql.AppendLine("       , NotaEntrada.Ds_Serie")
            sql.AppendLine("       , NotaEntrada.No_Nota")
            ' A missing key becomes an empty string here. The outgoing INSERT copies Ds_ChaveNfe
            ' as is, so outgoing rows can still hold NULL.
            sql.AppendLine("       , IsNull(NotaEntrada.Ds_ChaveNfe,'') As Ds_ChaveNfe")
            sql.AppendLine("       , NotaEntrada.Dt_Emissao as DtEmissao")
            ' For incoming notes, the delivery date becomes DtEntradaOuSaida. The same date drives
            ' the period filter and the final sort.
            sql.AppendLine("              ,NotaEntrada.Dt_Entrega")
            sql.AppendLine("       , NotaEntrada.Vl_Total As VlNotaFiscal")
            ' The earliest due date among payables linked to the note by user, type, supplier and
            ' number. For example, payables due on the 10th and the 25th give the 10th. With no
            ' payables, MIN yields NULL and the emission date is used instead.
            sql.AppendLine("       ,(SELECT IsNull(MIN(ContaAPagar.Dt_Vencimento), NotaEntrada.Dt_Emissao)")
            sql.AppendLine("From   ContaAPagarDeNotaEntrada")
            sql.AppendLine("       INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                  And ContaAPagar.No_ContasAPagar = ContaAPagarDeNotaEntrada.No_ContasAPagar")
            sql.AppendLine("WHERE  ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("               And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            sql.AppendLine("               And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
            sql.AppendLine("               And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota) As DtPrimeiroVencimento")
            sql.AppendLine("       ,0 As VlDesconto")
            sql.AppendLine(", 0 As VlAbatimento")
            ' Merchandise value adds freight, IPI, other costs and ICMS ST to the product total,
            ' for example 1000 + 50 + 100 + 30 + 20 = 1200. A NULL in any term makes the whole
            ' value NULL.
            sql.AppendLine("       ,NotaEntrada.Vl_TotProd + NotaEntrada.Vl_OutrasDespesas + NotaEntrada.Vl_IPI + NotaEntrada.Vl_Frete  + NotaEntrada.Vl_IcmsST As Vl_TotProd")
            sql.AppendLine(", NotaEntrada.No_TipoFrete")
            sql.AppendLine("       ,NotaEntrada.Vl_Frete")
            sql.AppendLine(", NotaEntrada.Vl_Seguro as VlSeguro ")
            sql.AppendLine("       ,NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas")
            ' ICMS base summed over items: 0 when the item rate is NULL or 0, and the item base
            ' only when the item's CFOP has the credit flag set to 1. Items whose CFOP has no
            ' match are dropped by the inner join. A note with no matching items gets NULL.
            sql.AppendLine(", (SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            sql.AppendLine("                         When CFOP.Ic_GeraCreditoIcms = 1 Then ItemNotaEntrada.Vl_BaseCalculoIcms")
            sql.AppendLine("                         Else 0")
            sql.AppendLine("                    End)")
            sql.AppendLine("From ItemNotaEntrada")
            sql.AppendLine("                INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_BasCalIcms")
            sql.AppendLine(", (SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            ' ICMS is rounded per item before summing. For example, base 1234.56 at rate 18 gives
            ' 222.2208, stored as 222.22. Summing rounded items can differ by cents from rounding
            ' the total.
            sql.AppendLine("                         When CFOP.Ic_GeraCreditoIcms = 1 Then Round(ItemNotaEntrada.Vl_BaseCalculoIcms * ItemNotaEntrada.Tx_Icms / 100,2)")
            sql.AppendLine("                         Else 0")
            sql.AppendLine("                    End)")
            sql.AppendLine("From ItemNotaEntrada")
            sql.AppendLine("                INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_Icms")
            ' The differential-rate base treats NULL items as 0, but a note with no items still
            ' gets NULL from SUM.
            sql.AppendLine(", (SELECT Sum(IsNull(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS, 0))")
            sql.AppendLine("         FROM   ItemNotaEntrada")
            sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlBaseCalculoDiferencaAliquotaICMS")
            sql.AppendLine(", NotaEntrada.Vl_BasCalIcmsST")
            sql.AppendLine("       ,NotaEntrada.Vl_IcmsST")
            sql.AppendLine(", NotaEntrada.Vl_IPI")
            ' PIS uses the company-wide rate from EmpresaUsuaria, not a per-item rate, rounded per
            ' item. For example, base 1000 at rate 0.65 gives 6.50. Items whose product or PIS
            ' group has no match drop out of the sum through the inner joins.
            sql.AppendLine("       ,(SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
            sql.AppendLine("From ItemNotaEntrada")
            sql.AppendLine("                 INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                            And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            sql.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            sql.AppendLine("         WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("         And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlPis")
            ' COFINS repeats the PIS subquery with Vl_BCCofins and Tx_Cofins. For example, base
            ' 1000 at rate 3 gives 30.00.
            sql.AppendLine("       ,(SELECT  Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2))")
            sql.AppendLine("From ItemNotaEntrada")
            sql.AppendLine("                 INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                            And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            sql.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            sql.AppendLine("         WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("         And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlCofins")
            ' ST values are fixed at 0 for incoming rows. The entry number stands in for the
            ' sequence number, and the receivable and observation columns stay empty.
            sql.AppendLine("       ,0 As VlPisST")
            sql.AppendLine(", 0 As VlCofinsST")
            sql.AppendLine("       ,NotaEntrada.No_Entrada As Cd_SequencialNota")
            sql.AppendLine(", Null As Cd_ContaAReceber")
            sql.AppendLine("       ,Null As Dt_Vencimento")
            sql.AppendLine(",'' As NmObservacao")
            sql.AppendLine(",'' As NmIdCliente")
            sql.AppendLine("From NotaEntrada")
            sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            ' BETWEEN includes both ends, so a delivery on @DtInicio or on @DtFinal is included.
            sql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            sql.AppendLine("       And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
            ' Only note types 1, 3 and 103 are read from NotaEntrada.
            sql.AppendLine("       And TipoNF.Cd_TipoNF in (1,3,103)")

            ' These extra filters apply only when NoTipoSped is 2. Given the outer test, that also
            ' means the option is Normal.
            If NoTipoSped = 2 Then
                If Not IcExportaNotaConsumoPisCofins Then
                    ' A note is kept only if at least one item has an operation other than 40. A
                    ' note whose items are all operation 40 is dropped, and so is a note with no
                    ' items. Items with a NULL operation do not count, because NULL NOT IN (40) is
                    ' not true.
                    sql.AppendLine("       And (SELECT COUNT(*)")
                    sql.AppendLine("            FROM   ItemNotaEntrada")
                    sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    sql.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
                    sql.AppendLine("                   And ItemNotaEntrada.Cd_Operacao Not In(40)) > 0")
                End If
                If Not IcExportarNotaDeEntradaSemCredito Then
                    ' A note is kept only if its summed PIS is above zero, using the same
                    ' calculation as the VlPis column. A note whose items all fail the joins sums
                    ' to NULL and is dropped too.
                    sql.AppendLine("       And (SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
                    sql.AppendLine("From ItemNotaEntrada")
                    sql.AppendLine("                    INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                    sql.AppendLine("INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                    sql.AppendLine("                               And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
                    sql.AppendLine("INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
                    sql.AppendLine("            WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    sql.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) > 0")
                End If
            End If
        End If

        ' Outgoing notes are inserted whatever NoTipoSped and the flags are.
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #C100")
        sql.AppendLine("SELECT 1 As No_Operacao")
        sql.AppendLine("       ,NotaSaida.Cd_TipoNF ")
        sql.AppendLine("       ,0 As No_Emitente")
        sql.AppendLine("       ,NotaSaida.Cd_Destinatario as CdPessoa")
        sql.AppendLine("       ,TipoNF.Ds_ModeloNF as DsModeloNF ")
        ' The first matching WHEN wins. A cancelled note is 2 even if its NFe status is 3.
        ' Operation 91 gives 8 only when the note is neither cancelled nor in status 3 or 5.
        sql.AppendLine("       ,Case When Ic_Cancelada = 1 Then 2")
        sql.AppendLine("                      When No_StatusNFe = 3 Then 4")
        sql.AppendLine("                      When No_StatusNFe = 5 Then 5")
        sql.AppendLine("                      When Cd_Operacao = 91 Then 8")
        sql.AppendLine("                      Else 0")
        sql.AppendLine("                 End As NoSituacao")
        sql.AppendLine("       ,TipoNF.Ds_Serie as DsSerie ")
        sql.AppendLine("       ,NotaSaida.No_Nota as NoNota")
        sql.AppendLine("       ,NotaSaida.Ds_ChaveNfe as DsChaveNfe")
        sql.AppendLine("       ,NotaSaida.Dt_Emissao as DtEmissao")
        ' Outgoing rows use the emission value here. Because the target column is of type date,
        ' any time of day is dropped on insert.
        sql.AppendLine("       ,ISNULL(NotaSaida.Dt_Emissao, NotaSaida.Dt_Emissao) As DtEntradaOuSaida")
        sql.AppendLine("       ,NotaSaida.Vl_TotalLiquido As VlTotalLiquido")
        sql.AppendLine("       ,NotaSaida.Dt_Vencimento As DtPrimeiroVencimento")
        sql.AppendLine("       ,0 As VlDesconto")
        sql.AppendLine("       ,0 As VlAbatimento")
        sql.AppendLine("       ,NotaSaida.Vl_TotProd")
        ' Outgoing rows always get freight code 9, with freight and insurance set to 0.
        sql.AppendLine("       ,9 As NoTipoFrete")
        sql.AppendLine("       ,0 As VlFrete")
        sql.AppendLine("       ,0 As VlSeguro")
        sql.AppendLine("       ,NotaSaida.Vl_OutrasDespesas as VlOutrasDespesa")
        ' Operations 90 to 93 have ICMS base and value forced to 0. For example, operation 92 with
        ' base 1000 stores 0. Any other operation keeps the header values.
        sql.AppendLine("       ,CASE When Cd_Operacao = 90 then 0")
        sql.AppendLine("                    When Cd_Operacao = 91 then 0")
        sql.AppendLine("                    When Cd_Operacao = 92 then 0")
        sql.AppendLine("                    When Cd_Operacao = 93 then 0")
        sql.AppendLine("                    Else Vl_BasCalIcms")
        sql.AppendLine("               End As Vl_BasCalIcms")
        sql.AppendLine("       ,CASE When Cd_Operacao = 90 then 0")
        sql.AppendLine("                    When Cd_Operacao = 91 then 0")
        sql.AppendLine("                    When Cd_Operacao = 92 then 0")
        sql.AppendLine("                    When Cd_Operacao = 93 then 0")
        sql.AppendLine("                    Else Vl_Icms")
        sql.AppendLine("               End As Vl_Icms")
        sql.AppendLine("       ,0 As VlBaseCalculoDiferencaAliquotaICMS")
        sql.AppendLine("       ,NotaSaida.Vl_BasCalIcmsST")
        sql.AppendLine("       ,NotaSaida.Vl_IcmsST")
        sql.AppendLine("       ,NotaSaida.Vl_IPI")
        ' Items are matched to the note by user, note type and note number, and the rate comes
        ' from EmpresaUsuaria. For example, an item base of 200 at rate 0.65 gives 1.30. As with
        ' incoming notes, items without a matching product or PIS group are left out.
        sql.AppendLine("       ,(SELECT  Sum(Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100),2))")
        sql.AppendLine("         From   ItemNotaSaida")
        sql.AppendLine("                INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("                INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("         WHERE   ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                          And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                          And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlPis")
        ' COFINS for outgoing notes uses the same joins and matching, with Vl_BCCofins and
        ' Tx_Cofins.
        sql.AppendLine("       ,(Select  Sum(Round(ItemNotaSaida.Vl_BCCofins * (EmpresaUsuaria.Tx_Cofins / 100),2))")
        sql.AppendLine("         From ItemNotaSaida")
        sql.AppendLine("               INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("               INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("               INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("         WHERE   ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                          And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                          And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlCofins")
        sql.AppendLine("         ,0 As VlPisST")
        sql.AppendLine("         ,0 As VlCofinsST")
        ' Unlike incoming rows, outgoing rows carry their own sequence number, receivable, due
        ' date, observation and client id.
        sql.AppendLine("         ,NotaSaida.Cd_SequencialNota as CdSequencialNota ")
        sql.AppendLine("         ,NotaSaida.Cd_ContaAReceber as CdContaAReceber")
        sql.AppendLine("         ,NotaSaida.Dt_Vencimento as DtVencimento")
        sql.AppendLine("         ,NotaSaida.Nm_Observacao as NmObservacao")
        sql.AppendLine("         ,NotaSaida.Nm_IdCliente as NmIdCliente  ")
        sql.AppendLine("From NotaSaida")
        sql.AppendLine("INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF ")
        sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Converting to date drops the time, so a note issued at 15:30 on @DtFinal still falls
        ' inside the range.
        sql.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        ' Type 103 is also in the incoming list, so that type code can appear in rows from both
        ' tables.
        sql.AppendLine("       And TipoNF.Cd_TipoNF In (101, 103, 104, 105)")
        sql.AppendLine("")
        ' Column names here come from the CREATE TABLE, not from the SELECT aliases. Rows are
        ' sorted by date, then note number, and notes with the same date and number keep no fixed
        ' order.
        sql.AppendLine("SELECT    *")
        sql.AppendLine("FROM      #C100")
        sql.AppendLine("ORDER BY  DtEntradaOuSaida ")
        sql.AppendLine("         ,NoNotaFiscal ")

        Return sql.ToString
    End Function

    Friend Shared Function _registro0500SQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT Ds_IdentificacaoContaContabil as DsIdentificacaoContaContabil,")
        sql.AppendLine("       Nm_ContaContabil as NmContaContabil,")
        sql.AppendLine("       Dt_InclusaoOuAlteracao as DtInclusaoOuAlteracao,")
        sql.AppendLine("       No_Natureza as NoNatureza,")
        sql.AppendLine("       Ds_IndicadorConta as DsIndicadorConta,")
        sql.AppendLine("       No_NivelConta as NoNivelConta,")
        sql.AppendLine("       Ds_ContaReferenciadoRFB as DsContaReferenciadoRFB")
        sql.AppendLine("FROM   ContaContabil")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns type 255 notes as one result set: outgoing notes dated by emission and incoming
    ''' notes dated by delivery. Both branches must keep the same column count and compatible types
    ''' for UNION ALL. Column names come from the first branch.
    ''' </summary>
    Friend Shared Function _registroSpedA100SQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("")
        ' Outgoing rows have operation 1, indicator 1 and emission 0, and the incoming branch uses
        ' 0, 0 and 1.
        sql.AppendLine("SELECT   1 As No_Operacao,")
        sql.AppendLine("         1 As No_IndicadorOperacao,")
        sql.AppendLine("         0 As No_IndicadorEmissao,")
        sql.AppendLine("         NotaSaida.Cd_Destinatario As Cd_Pessoa,")
        ' Any non-zero cancelled flag gives situation 2, and every other note gives 0.
        sql.AppendLine("         Case When NotaSaida.Ic_Cancelada <> 0 Then 2")
        sql.AppendLine("              Else 0")
        sql.AppendLine("         End As No_Situacao,")
        sql.AppendLine("         TipoNF.Ds_Serie,")
        sql.AppendLine("         TipoNF.Cd_SubSerie,")
        sql.AppendLine("         NotaSaida.No_Nota,")
        sql.AppendLine("         NotaSaida.Ds_ChaveNfe,")
        sql.AppendLine("         NotaSaida.Dt_Emissao,")
        sql.AppendLine("         NotaSaida.Dt_Emissao As Dt_ExecucaoServico,")
        sql.AppendLine("         NotaSaida.Vl_TotalLiquido,")
        sql.AppendLine("         0 As No_IndicadorPagamento,")
        sql.AppendLine("         0 As Vl_Desconto,")
        ' For outgoing type 255 notes, the PIS and COFINS bases are the net total of the note, not
        ' summed item bases.
        sql.AppendLine("         NotaSaida.Vl_TotalLiquido As Vl_BCPis,")
        ' Each item's amount is rounded first, then multiplied by the company rate and rounded
        ' again. For example, 3 × 10.004 = 30.012 becomes 30.01, and 30.01 × 0.65 / 100 = 0.195065
        ' becomes 0.20. A note with no items gets NULL.
        sql.AppendLine("         (SELECT SUM(ROUND(Round(A.Qt_Unidade * A.Vl_UnitVenda,2) * B.Tx_Pis / 100,2)) As Vl_Pis")
        sql.AppendLine("          FROM   ItemNotaSaida As A")
        sql.AppendLine("                 INNER JOIN EmpresaUsuaria B ON A.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sql.AppendLine("          WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                 And A.No_Nota = NotaSaida.No_Nota)  As Vl_Pis,")
        sql.AppendLine("         NotaSaida.Vl_TotalLiquido As Vl_BCCofins,")
        sql.AppendLine("         (SELECT SUM(ROUND(Round(A.Qt_Unidade * A.Vl_UnitVenda,2) * B.Tx_Cofins / 100,2)) As Vl_Cofins")
        sql.AppendLine("          FROM   ItemNotaSaida As A")
        sql.AppendLine("                 INNER JOIN EmpresaUsuaria B ON A.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sql.AppendLine("          WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                 And A.No_Nota = NotaSaida.No_Nota)  As Vl_Cofins,")
        sql.AppendLine("         0 As Vl_PisRetidoFonte,")
        sql.AppendLine("         0 As Vl_CofinsRetidoFonte,")
        ' ISS is calculated once on the note total. For example, 500 at rate 5 gives 25.00.
        ' Incoming rows always get 0.
        sql.AppendLine("         Round(NotaSaida.Vl_TotalLiquido * EmpresaUsuaria.Tx_Iss / 100,2) As Vl_ISS,")
        sql.AppendLine("         NotaSaida.Cd_SequencialNota")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Both branches read only note type 255. The outgoing branch compares emission dates with
        ' the time removed.
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = 255")
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        sql.AppendLine("")
        ' UNION ALL keeps rows that match in every column, and it skips the duplicate check that
        ' UNION would perform.
        sql.AppendLine("UNION ALL")
        sql.AppendLine("")
        ' Incoming type 255 notes always have situation 0, because no cancelled flag is read for
        ' them.
        sql.AppendLine("SELECT   0 As No_Operacao,")
        sql.AppendLine("         0 As No_IndicadorOperacao,")
        sql.AppendLine("         1 As No_IndicadorEmissao,")
        sql.AppendLine("         NotaEntrada.Cd_Fornecedor As Cd_Pessoa,")
        sql.AppendLine("         0 As No_Situacao,")
        sql.AppendLine("         TipoNF.Ds_Serie,")
        sql.AppendLine("         TipoNF.Cd_SubSerie,")
        sql.AppendLine("         NotaEntrada.No_Nota,")
        sql.AppendLine("         NotaEntrada.Ds_ChaveNfe,")
        sql.AppendLine("         NotaEntrada.Dt_Emissao,")
        sql.AppendLine("         NotaEntrada.Dt_Emissao As Dt_ExecucaoServico,")
        sql.AppendLine("         NotaEntrada.Vl_Total As Vl_TotalLiquido,")
        sql.AppendLine("         0 As No_IndicadorPagamento,")
        sql.AppendLine("         0 As Vl_Desconto,")
        ' Incoming bases come from the note header, while the tax amounts are summed from item
        ' bases times the company rates. The two can therefore differ. Unlike the #C100 query,
        ' there is no Produto join here, so every item counts.
        sql.AppendLine("         NotaEntrada.Vl_BCPis As Vl_BCPis,")
        sql.AppendLine("         (SELECT SUM(ROUND(A.Vl_BCPis * B.Tx_Pis / 100,2))")
        sql.AppendLine("          FROM   ItemNotaEntrada As A")
        sql.AppendLine("                 INNER JOIN EmpresaUsuaria B ON A.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sql.AppendLine("          WHERE  A.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                 And A.No_Entrada = NotaEntrada.No_Entrada) As Vl_Pis,")
        sql.AppendLine("         NotaEntrada.Vl_BCCofins As Vl_BCCofins,")
        sql.AppendLine("         (SELECT SUM(ROUND(A.Vl_BCCofins * B.Tx_Cofins / 100,2))")
        sql.AppendLine("          FROM   ItemNotaEntrada As A")
        sql.AppendLine("                 INNER JOIN EmpresaUsuaria B ON A.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sql.AppendLine("          WHERE  A.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                 And A.No_Entrada = NotaEntrada.No_Entrada) As Vl_Cofins,")
        sql.AppendLine("         0 As Vl_PisRetidoFonte,")
        sql.AppendLine("         0 As Vl_CofinsRetidoFonte,")
        sql.AppendLine("         0 As Vl_ISS,")
        sql.AppendLine("         NotaEntrada.No_Entrada As Cd_SequencialNota")
        sql.AppendLine("FROM     NotaEntrada")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sql.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaEntrada.Cd_TipoNF = 255")
        ' Delivery dates are compared without conversion, so a stored time of day decides whether
        ' a note on @DtFinal is included.
        sql.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        ' Ordering is by position: column 10 is Dt_Emissao and column 8 is No_Nota, applied to the
        ' combined result. Adding or removing a column before position 10 changes what the result
        ' is sorted by.
        sql.AppendLine("ORDER BY 10,8")
        Return sql.ToString
    End Function

End Class
