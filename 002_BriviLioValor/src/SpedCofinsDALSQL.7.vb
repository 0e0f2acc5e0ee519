' Builds SQL text for one export's child records: item rows of one entry or exit invoice, invoice
' headers for a period, the observation fields of one exit invoice, and the fiscal coupons tied to
' one exit invoice. No method runs a query. Each returns text whose named parameters
' (@CdPessoaUsuaria, @CdSequencialNota, @DtInicio, @DtFinal, @CdTipoNF, @NoNota) the caller must
' bind. The header query tags rows with NoOperacao 0 for entries and 1 for exits, the same values
' the item query takes to choose its tables. Its CdSequencialNota column holds the same key the
' item and coupon queries filter on. The header text also depends on Contexto.EmpresaUsuariaBO
' settings read when it is built.
Partial Class SpedCofinsDALSQL

#Region " REGISTROS FILHOS DO NIVEL A "

    ''' <summary>
    ''' Returns the item query for one invoice. NoOperacao 0 reads entry tables and 1 reads exit
    ''' tables. Any other value appends nothing, so the returned text holds no SQL.
    ''' </summary>
    Friend Shared Function _registroSpedA170SQL(ByVal NoOperacao As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        If NoOperacao = 0 Then

            SQL.AppendLine("")
            ' Entry branch: the PIS and COFINS bases come straight from the stored item columns,
            ' and only the tax values are computed here.
            SQL.AppendLine("SELECT ItemNotaEntrada.No_Item,")
            SQL.AppendLine("       ItemNotaEntrada.Cd_ProdutoItem As Cd_Produto,")
            SQL.AppendLine("       ItemNotaEntrada.Vl_TotalItem As Vl_Total,")
            ' Both CST columns come from the same group column, No_CstEntrada, so a change to one
            ' source changes both outputs.
            SQL.AppendLine("       GrupoTributacaoPIS.No_CstEntrada As No_CstPis,")

            ' The IsNull turns a CFOP with no nature code into 0, so the column is never null for
            ' rows that survive the joins.
            SQL.AppendLine("       IsNull(CFOP.No_NaturezaPisCofins,0) As No_NaturezaReceita,")

            SQL.AppendLine("       ItemNotaEntrada.Vl_BCPis,")
            SQL.AppendLine("       EmpresaUsuaria.Tx_Pis,")
            ' The rate is a percentage applied to the item base and rounded to cents. Example:
            ' base 1000.00 at Tx_Pis 1.65 gives 1000*1.65/100 = 16.5, reported as 16.50.
            SQL.AppendLine("       ROUND(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2) As Vl_Pis,")

            SQL.AppendLine("       GrupoTributacaoPIS.No_CstEntrada As No_CstCofins,")
            SQL.AppendLine("       ItemNotaEntrada.Vl_BCCofins,")
            SQL.AppendLine("       EmpresaUsuaria.Tx_Cofins,")
            ' Same formula with the COFINS rate. Example: base 250.00 at 7.6 gives 19.00.
            SQL.AppendLine("       ROUND(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100, 2) As Vl_Cofins")
            SQL.AppendLine("FROM   NotaEntrada")
            ' The rates come from the company row, so every item of the invoice uses the same rate
            ' whatever its product.
            SQL.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("       INNER JOIN ItemNotaEntrada ON NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
            ' These inner joins drop any item whose product, PIS group or CFOP has no matching
            ' row, so such items vanish from the result instead of showing nulls.
            SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("       INNER JOIN CFOP ON CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            SQL.AppendLine("WHERE NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' In the entry branch @CdSequencialNota is matched against No_Entrada. The header
            ' query exposes that same column as CdSequencialNota for entry rows.
            SQL.AppendLine("       And NotaEntrada.No_Entrada = @CdSequencialNota")

        ElseIf NoOperacao = 1 Then

            SQL.AppendLine("")
            ' Exit branch: no stored base is read. Total and both bases are all quantity times
            ' unit price rounded to cents. Example: 3 × 12.345 = 37.035, which becomes 37.04, and
            ' PIS at 1.65 gives 0.61116, which becomes 0.61.
            SQL.AppendLine("SELECT ItemNotaSaida.No_Item,")
            SQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
            SQL.AppendLine("       Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As Vl_Total,")
            SQL.AppendLine("       ItemNotaSaida.No_CstPisCofins As No_CstPis,")
            ' Exit items get a fixed nature of 0, and no CFOP table is joined in this branch.
            SQL.AppendLine("       0 As No_NaturezaReceita,")
            SQL.AppendLine("       Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As Vl_BCPis,")
            SQL.AppendLine("       EmpresaUsuaria.Tx_Pis,")
            SQL.AppendLine("       ROUND(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * EmpresaUsuaria.Tx_Pis / 100,2) As Vl_Pis,")
            SQL.AppendLine("       ItemNotaSaida.No_CstPisCofins As No_CstCofins,")
            SQL.AppendLine("       Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As Vl_BCCofins,")
            SQL.AppendLine("       EmpresaUsuaria.Tx_Cofins,")
            SQL.AppendLine("       ROUND(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * EmpresaUsuaria.Tx_Cofins / 100,2) As Vl_Cofins")
            SQL.AppendLine("FROM   NotaSaida")
            SQL.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("       INNER JOIN ItemNotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            ' Exit items are keyed by company, note type and note number, so all three must match.
            SQL.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            SQL.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            ' No column from Produto or GrupoTributacaoPIS is selected here, but the inner joins
            ' still drop items whose product or group is missing.
            SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Exit notes are found by Cd_SequencialNota, the value the header query puts in
            ' CdSequencialNota for exit rows.
            SQL.AppendLine("       And NotaSaida.Cd_SequencialNota = @CdSequencialNota")

        End If

        Return SQL.ToString

    End Function

    Friend Shared Function _registroSpedC100SQL(ByRef NoTipoSped As Integer) As String

        ' Compared below with the company's option. Only when the two match does a NoTipoSped of 2
        ' include entry invoices.
        Dim NoOpcaoTributacaoMicroEmpresaMensal As Integer = 3
        ' Read once while the text is built, so the SQL reflects the company context at call time,
        ' not at execution time.
        Dim NoOpcaoTributacaoReceita As Integer = Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("")
        ' Dropping first lets the batch run again in the same connection without CREATE failing on
        ' an existing #C100.
        SQL.AppendLine("If object_id('tempdb..#C100') is not NULL")
        SQL.AppendLine("DROP TABLE #C100")
        SQL.AppendLine("")
        ' The INSERT ... SELECT statements below give no column list, so values fill these columns
        ' by position. Each SELECT must keep this exact column order. Its aliases (NoNota,
        ' DtEntrega, VlTotProd) are ignored and do not rename anything.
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
        SQL.AppendLine("       VlOutrasDespesas decimal(15,2) Null,")
        SQL.AppendLine("       VlBaseCalculoIcms Decimal(15, 2) Null,")
        SQL.AppendLine("       VlIcms decimal(15,2) Null,")
        SQL.AppendLine("       VlBaseCalculoDiferencaAliquotaICMS Decimal(15, 2) Null,")
        SQL.AppendLine("       VlBaseCalculoIcmsST decimal(15,2) Null,")
        SQL.AppendLine("       VlIcmsST Decimal(15, 2) Null,")
        SQL.AppendLine("       VlIpi decimal(15,2) Null,")
        SQL.AppendLine("       VlPis Decimal(15, 2) Null,")
        SQL.AppendLine("       VlCofins decimal(15,2) Null,")
        SQL.AppendLine("       VlPisST Decimal(15, 2) Null,")
        SQL.AppendLine("       VlCofinsST decimal(15,2) Null,")
        SQL.AppendLine("       CdSequencialNota Int Null,")
        SQL.AppendLine("       CdContaAReceber Int Null,")
        SQL.AppendLine("       DtVencimento Date Null,")
        ' Entry rows store '' in both 5000-character text columns, while exit rows copy the note's
        ' own text.
        SQL.AppendLine("       NmObservacao varchar(5000) Null,")
        SQL.AppendLine("       NmIdCliente varchar(5000) Null)")

        ' NoTipoSped 1 always includes entries. NoTipoSped 2 includes them only when the company's
        ' option equals 3. Any other value skips entries and leaves only exit rows.
        If ((NoTipoSped = 2 And NoOpcaoTributacaoReceita = NoOpcaoTributacaoMicroEmpresaMensal) OrElse NoTipoSped = 1) Then

            ' NOTA DE ENTRADA
            SQL.AppendLine("")
            SQL.AppendLine("INSERT INTO #C100")
            ' 0 marks entry rows, the same value the item query expects for entry invoices.
            SQL.AppendLine("SELECT  0 As NoOperacao")
            SQL.AppendLine("       , NotaEntrada.Cd_TipoNF")
            ' The flag is 1 when the supplier is not the company itself. A null supplier compares
            ' as 0, so it yields 1 unless @CdPessoaUsuaria is 0.
            SQL.AppendLine("      ,Case When IsNull(NotaEntrada.Cd_Fornecedor, 0) <> @CdPessoaUsuaria Then 1")
            SQL.AppendLine("            Else 0")
            SQL.AppendLine("       End As NoEmitente")
            SQL.AppendLine("       , NotaEntrada.Cd_Fornecedor")
            SQL.AppendLine("       , TipoNF.Ds_ModeloNF as DsModeloNF")
            ' The branches are tried in order, so the loose-note flag wins. A loose note with
            ' status 3 reports 8, not 4. Statuses 2, 3 and 5 map to 2, 4 and 5, and everything
            ' else to 0.
            SQL.AppendLine("      ,Case When IsNull(NotaEntrada.Ic_NotaAvulsa, 0) = 1 Then 8")
            SQL.AppendLine(vbTab & "        When NotaEntrada.No_StatusNFe = 2 Then 2")
            SQL.AppendLine("            When NotaEntrada.No_StatusNFe = 3 Then 4")
            SQL.AppendLine("            When NotaEntrada.No_StatusNFe = 5 Then 5")
            SQL.AppendLine("            Else 0")
            SQL.AppendLine("       End As NoSituacao")
            SQL.AppendLine("       , NotaEntrada.Ds_Serie as DsSerie")
            SQL.AppendLine("       , NotaEntrada.No_Nota as NoNota")
            SQL.AppendLine("       , IsNull(NotaEntrada.Ds_ChaveNfe,'') As DsChaveNfe")
            SQL.AppendLine("       , NotaEntrada.Dt_Emissao as DtEmissao")
            ' The delivery date fills DtEntradaOuSaida by position. The same date drives the
            ' period filter and the final sort.
            SQL.AppendLine("              ,NotaEntrada.Dt_Entrega as DtEntrega")
            SQL.AppendLine("       , NotaEntrada.Vl_Total As VlNotaFiscal")
            ' Takes the earliest due date among payables linked to this note. With no linked
            ' payable, MIN returns null and the emission date is used instead.
            SQL.AppendLine("              ,(SELECT IsNull(MIN(ContaAPagar.Dt_Vencimento), NotaEntrada.Dt_Emissao)")
            SQL.AppendLine("       From ContaAPagarDeNotaEntrada")
            SQL.AppendLine("                     INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                                And ContaAPagar.No_ContasAPagar = ContaAPagarDeNotaEntrada.No_ContasAPagar")
            SQL.AppendLine("                WHERE ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                      And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            SQL.AppendLine("                      And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
            SQL.AppendLine("                      And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota) As DtPrimeiroVencimento")
            SQL.AppendLine("              ,0 As VlDesconto")
            SQL.AppendLine("       , 0 As VlAbatimento")
            ' Fills VlMercadoria with products plus other expenses, IPI, freight and ICMS ST.
            ' Example: 1000+20+50+30+10 = 1110. The terms have no IsNull, so a null in any one
            ' makes the sum null.
            SQL.AppendLine("              ,NotaEntrada.Vl_TotProd + NotaEntrada.Vl_OutrasDespesas + NotaEntrada.Vl_IPI + NotaEntrada.Vl_Frete  + NotaEntrada.Vl_IcmsST As VlTotProd")
            ' The freight type lands in NoCobrancaFrete by position.
            SQL.AppendLine("       , NotaEntrada.No_TipoFrete")
            SQL.AppendLine("              ,NotaEntrada.Vl_Frete")
            SQL.AppendLine("       , NotaEntrada.Vl_Seguro as VlSeguro ")
            SQL.AppendLine("              ,NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas")

            ' Only items with a nonzero ICMS rate whose CFOP grants ICMS credit add their base.
            ' All others add 0. A note with no items gives a null sum.
            SQL.AppendLine("       , (SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            SQL.AppendLine("                                When CFOP.Ic_GeraCreditoIcms = 1 Then ItemNotaEntrada.Vl_BaseCalculoIcms")
            SQL.AppendLine("                                Else 0")
            SQL.AppendLine("                           End)")
            SQL.AppendLine("       From ItemNotaEntrada")
            SQL.AppendLine("                       INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            SQL.AppendLine("       WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                       And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_BasCalIcms")

            ' Each item's ICMS is computed and rounded before summing, under the same credit rule
            ' as the base. Example: 100.00 at 17 gives 17.00, and 33.33 at 12 gives 3.9996, which
            ' becomes 4.00, for a total of 21.00.
            SQL.AppendLine("       , (SELECT Sum(Case When IsNull(ItemNotaEntrada.Tx_Icms, 0) = 0 Then 0")
            SQL.AppendLine("                                When CFOP.Ic_GeraCreditoIcms = 1 Then Round(ItemNotaEntrada.Vl_BaseCalculoIcms * ItemNotaEntrada.Tx_Icms / 100,2)")
            SQL.AppendLine("                                Else 0")
            SQL.AppendLine("                           End)")
            SQL.AppendLine("       From ItemNotaEntrada")
            SQL.AppendLine("                       INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            SQL.AppendLine("       WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                       And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As Vl_Icms")

            ' Null item values count as 0 here. The sum is still null when the note has no items.
            SQL.AppendLine("       , (SELECT Sum(IsNull(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS, 0))")
            SQL.AppendLine("                FROM   ItemNotaEntrada")
            SQL.AppendLine("       WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                       And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlBaseCalculoDiferencaAliquotaICMS")

            SQL.AppendLine("       , NotaEntrada.Vl_BasCalIcmsST as VlBasCalIcmsST")
            SQL.AppendLine("              ,NotaEntrada.Vl_IcmsST as VlIcmsST")

            SQL.AppendLine("       , NotaEntrada.Vl_IPI as VlIPI")
            ' Uses the same per-item rounding as the item query's entry branch, but this subquery
            ' joins no CFOP. Items missing a product or PIS group are left out of the total.
            SQL.AppendLine("              ,(SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
            SQL.AppendLine("       From ItemNotaEntrada")
            SQL.AppendLine("                        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("                WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlPis")
            SQL.AppendLine("              ,(SELECT  Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2))")
            SQL.AppendLine("       From ItemNotaEntrada")
            SQL.AppendLine("                        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("                WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlCofins")
            ' Both ST contribution columns are fixed at 0 for entries.
            SQL.AppendLine("              ,0 As VlPisST")
            SQL.AppendLine("              ,0 As VlCofinsST")
            SQL.AppendLine("              ,NotaEntrada.No_Entrada As CdSequencialNota")
            ' Entry rows have no receivable or due date, so both are null.
            SQL.AppendLine("              , Null As Cd_ContaAReceber")
            SQL.AppendLine("              ,Null As Dt_Vencimento")
            SQL.AppendLine("              ,'' As NmObservacao")
            SQL.AppendLine("              ,'' As NmIdCliente")
            SQL.AppendLine("From   NotaEntrada")
            SQL.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                  And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            SQL.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' Entries are selected by delivery date, not emission date. BETWEEN includes both
            ' period ends.
            SQL.AppendLine("              And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
            ' Type 103 also appears in the exit list below, so notes of that type can come from
            ' both tables.
            SQL.AppendLine("              And TipoNF.Cd_TipoNF in (1,3,103)")
            ' The two filters below apply only when NoTipoSped is 2.
            If NoTipoSped = 2 Then
                If Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins = False Then
                    ' With the company flag off, a note is kept only if at least one item has
                    ' Cd_Operacao other than 40. Notes with no items are dropped. Items with a
                    ' null operation also do not count, since NOT IN yields unknown for null.
                    SQL.AppendLine("       And (SELECT COUNT(*)")
                    SQL.AppendLine("            FROM   ItemNotaEntrada")
                    SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                    SQL.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
                    SQL.AppendLine("                   And ItemNotaEntrada.Cd_Operacao Not In(40)) > 0")
                End If

                If Contexto.EmpresaUsuariaBO.IcExportarNotaDeEntradaSemCredito = False Then
                    ' With this flag off, a note is kept only when its summed PIS exceeds 0. A
                    ' note with no matching items gives a null sum and is dropped. COFINS is not
                    ' checked.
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

        ' NOTA DE SAIDA CONTA A RECEBER OU CUPOM FISCAL

        SQL.AppendLine("")
        ' Exit rows are inserted whatever NoTipoSped is.
        SQL.AppendLine("INSERT INTO #C100")
        SQL.AppendLine("SELECT  1 As NoOperacao")
        SQL.AppendLine("        ,NotaSaida.Cd_TipoNF as CdTipoNF ")
        ' Exit notes are always marked 0, never the flag value 1 that entry rows with an outside
        ' supplier get.
        SQL.AppendLine("        ,0 As NoEmitente")
        SQL.AppendLine("        ,NotaSaida.Cd_Destinatario as CdPessoa")
        SQL.AppendLine("        ,TipoNF.Ds_ModeloNF as DsModeloNF ")
        ' NFe status is tested first, then Cd_Operacao 91, then the cancel flag. A cancelled note
        ' with status 3 therefore reports 4, and one with no listed status reports 2.
        SQL.AppendLine("        ,Case When No_StatusNFe = 2 Then 2")
        SQL.AppendLine("              When No_StatusNFe = 3 Then 4")
        SQL.AppendLine("              When No_StatusNFe = 5 Then 5")
        SQL.AppendLine("              When Cd_Operacao = 91 Then 8")
        SQL.AppendLine("              When Ic_Cancelada = 1 Then 2")
        SQL.AppendLine("              Else 0")
        SQL.AppendLine("         End As NoSituacao")
        ' Exit series comes from the note type row, while entries take it from the note.
        SQL.AppendLine("        ,TipoNF.Ds_Serie as DsSerie ")
        SQL.AppendLine("        ,NotaSaida.No_Nota as NoNota")
        SQL.AppendLine("        ,NotaSaida.Ds_ChaveNfe as DsChaveNfe")
        SQL.AppendLine("        ,NotaSaida.Dt_Emissao as DtEmissao")
        ' For exits the emission date fills both date columns, so the period filter and the sort
        ' both use emission.
        SQL.AppendLine("        ,ISNULL(NotaSaida.Dt_Emissao, NotaSaida.Dt_Emissao) As DtEntradaOuSaida")
        ' Net total goes into VlNotaFiscal. Entries use their gross Vl_Total there.
        SQL.AppendLine("        ,NotaSaida.Vl_TotalLiquido As VlTotalLiquido")
        SQL.AppendLine("        ,NotaSaida.Dt_Vencimento As DtPrimeiroVencimento")
        SQL.AppendLine("        ,0 As VlDesconto")
        SQL.AppendLine("        ,0 As VlAbatimento")
        SQL.AppendLine("        ,NotaSaida.Vl_TotProd")
        ' Exits get a fixed freight code of 9 with zero freight and insurance.
        SQL.AppendLine("        ,9 As NoTipoFrete")
        SQL.AppendLine("        ,0 As VlFrete")
        SQL.AppendLine("        ,0 As VlSeguro")
        SQL.AppendLine("        ,NotaSaida.Vl_OutrasDespesas as VlOutrasDespesa")
        ' Operations 90 to 93 report zero ICMS base and value. Example: operation 92 with a stored
        ' Vl_Icms of 18.00 reports 0.
        SQL.AppendLine("        ,CASE When Cd_Operacao = 90 then 0")
        SQL.AppendLine("                     When Cd_Operacao = 91 then 0")
        SQL.AppendLine("                     When Cd_Operacao = 92 then 0")
        SQL.AppendLine("                     When Cd_Operacao = 93 then 0")
        SQL.AppendLine("                     Else Vl_BasCalIcms")
        SQL.AppendLine("                End As VlBasCalIcms")
        SQL.AppendLine("        ,CASE When Cd_Operacao = 90 then 0")
        SQL.AppendLine("                     When Cd_Operacao = 91 then 0")
        SQL.AppendLine("                     When Cd_Operacao = 92 then 0")
        SQL.AppendLine("                     When Cd_Operacao = 93 then 0")
        SQL.AppendLine("                     Else Vl_Icms")
        SQL.AppendLine("                End As VlIcms")
        SQL.AppendLine("        , 0 As VlBaseCalculoDiferencaAliquotaICMS")
        SQL.AppendLine("        , NotaSaida.Vl_BasCalIcmsST as VlBasCalIcmsST")
        SQL.AppendLine("        , NotaSaida.Vl_IcmsST as VlIcmsST")
        SQL.AppendLine("        , NotaSaida.Vl_IPI as VlIPI")
        ' The rate is divided by 100 first, then each item is rounded and summed. Example: 200.00
        ' × (1.65/100) gives 3.30. This reads the stored Vl_BCPis, while the item query's exit
        ' branch derives its base from quantity and unit price.
        SQL.AppendLine("        , (SELECT  Sum(Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100),2))")
        SQL.AppendLine("         From ItemNotaSaida")
        SQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("         WHERE   ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlPis")
        ' Same construction with the COFINS rate and the stored Vl_BCCofins.
        SQL.AppendLine("         , (Select  Sum(Round(ItemNotaSaida.Vl_BCCofins * (EmpresaUsuaria.Tx_Cofins / 100),2))")
        SQL.AppendLine("         From ItemNotaSaida")
        SQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("         WHERE   ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As VlCofins")
        SQL.AppendLine("         , 0 As VlPisST")
        SQL.AppendLine("         , 0 As VlCofinsST")
        ' This value is what the exit branch of the item query and the coupon query filter as
        ' @CdSequencialNota.
        SQL.AppendLine("         , NotaSaida.Cd_SequencialNota as CdSequencialNota ")
        ' The receivable id is also the link that the coupon query's first path follows.
        SQL.AppendLine("         , NotaSaida.Cd_ContaAReceber as CdContaAReceber")
        SQL.AppendLine("         , NotaSaida.Dt_Vencimento as DtVencimento")
        SQL.AppendLine("         , NotaSaida.Nm_Observacao as NmObservacao")
        SQL.AppendLine("         , NotaSaida.Nm_IdCliente as NmIdCliente  ")
        SQL.AppendLine("From NotaSaida")
        SQL.AppendLine("INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF ")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Converting to Date drops the time of day. A note issued at 15:30 on the @DtFinal day
        ' still falls inside the period.
        SQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        SQL.AppendLine("       And TipoNF.Cd_TipoNF In (101, 103, 104, 105)")

        SQL.AppendLine("")
        ' The INSERT and DROP statements only report row counts, so this SELECT returns the only
        ' rows. Rows are sorted by date, then by note number. The order between entry and exit
        ' rows with the same date and number is not fixed.
        SQL.AppendLine("SELECT    *")
        SQL.AppendLine("FROM      #C100")
        SQL.AppendLine("ORDER BY  DtEntradaOuSaida ")
        SQL.AppendLine("         ,NoNotaFiscal ")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns observation and client id for one exit note, located by company, note type and note
    ''' number rather than by Cd_SequencialNota.
    ''' </summary>
    Friend Shared Function _registroSpedC110NotaSaida() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("")
        SQL.AppendLine("SELECT Nm_Observacao As NmObservacao,")
        SQL.AppendLine("       Nm_IdCliente As NmIdCliente")
        SQL.AppendLine("FROM   NotaSaida")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        SQL.AppendLine("       And Cd_TipoNF = @CdTipoNF ")
        SQL.AppendLine("       And No_Nota = @NoNota")


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the non-deleted fiscal coupons tied to one exit note through two paths. One goes
    ''' from coupon to receivable and on to the note holding that receivable. The other matches the
    ''' coupon's type and No_NF directly against the note.
    ''' </summary>
    Friend Shared Function _registroSpedC114SQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("")
        ' Both halves must select the same four columns in the same order, since UNION pairs them
        ' by position.
        SQL.AppendLine("SELECT   ECF.No_Serie as NoSerie,")
        SQL.AppendLine("         ECF.No_Impressora as NoImpressora,")
        SQL.AppendLine("         CupomFiscal.No_CupomFiscal as NoCupomFiscal,")
        SQL.AppendLine("         CupomFiscal.Dt_Emissao as DtEmissao")
        SQL.AppendLine("FROM     CupomFiscal")
        SQL.AppendLine("         INNER JOIN ECF On ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ECF.No_Impressora = CupomFiscal.No_Impressora")
        ' First path: a coupon counts when its receivable is the one recorded on the exit note.
        SQL.AppendLine("         INNER JOIN ContaAReceber On  ContaAReceber.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ContaAReceber.Cd_ContaAReceber = CupomFiscal.Cd_ContaAReceber")
        SQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        SQL.AppendLine("         And NotaSaida.Cd_SequencialNota =  @CdSequencialNota")
        ' Deleted coupons are left out of both halves.
        SQL.AppendLine("         And CupomFiscal.Ic_Excluido = 0")

        SQL.AppendLine("")
        ' UNION removes repeated rows, so a coupon reachable by both paths is returned only
        ' once.
        SQL.AppendLine("UNION")
        SQL.AppendLine("")

        SQL.AppendLine("SELECT   ECF.No_Serie as NoSerie,")
        SQL.AppendLine("         ECF.No_Impressora as NoImpressora,")
        SQL.AppendLine("         CupomFiscal.No_CupomFiscal as NoCupomFiscal,")
        SQL.AppendLine("         CupomFiscal.Dt_Emissao as DtEmissao")
        SQL.AppendLine("FROM     CupomFiscal")
        SQL.AppendLine("         INNER JOIN ECF On ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ECF.No_Impressora = CupomFiscal.No_Impressora")
        ' Second path: the coupon's No_NF and type must equal the note's number and type.
        SQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_TipoNF = CupomFiscal.Cd_TipoNF")
        SQL.AppendLine("                    And NotaSaida.No_Nota = CupomFiscal.No_NF")
        SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        SQL.AppendLine("         And NotaSaida.Cd_SequencialNota =  @CdSequencialNota")
        SQL.AppendLine("         And CupomFiscal.Ic_Excluido = 0")

        ' Returns the text unexecuted. The caller binds @CdPessoaUsuaria and @CdSequencialNota,
        ' which both halves use.
        Return SQL.ToString

    End Function

#End Region

End Class
