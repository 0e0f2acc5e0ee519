' Builds T-SQL batches for an outgoing invoice (NotaSaida) and its items (ItemNotaSaida), each
' function returning the text for the caller to run. The text refers to the invoice only through
' @CdPessoaUsuaria, @CdTipoNF and @NoNota, plus @NoDocumentoFiscalInicial and @NoAndamentoVenda
' where used, so the caller must bind those parameters. The Integer arguments serve only to pick
' which SQL to build. Several batches run multi-step sequences whose order matters: item tax
' columns are written before the invoice summary reads them, and the ICMS register is saved,
' deleted, rebuilt and then given back its user notes. The payment query returns different row
' sets depending on the invoice type.
Imports System.Text

Partial Friend Class NotaSaidaDALSQL

    '##############################################################################################################################################################################################################3
    Friend Shared Function _atualizarInformacaoImpostosNotaSaidaSQL(ByVal CdPessoaUsuaria As Integer, _
                                                                    ByVal CdTipoNF As Integer, _
                                                                    ByVal NoNota As Integer) As String
        ' Writes per-item approximate tax data, then composes the invoice's tax summary text from
        ' those freshly written item columns. Both statements go into one batch, and the second
        ' depends on the first having run.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ItemNotaSaida")
        ' Per item, a matching fuel-tax row (ImpostoFecombustiveis) wins over IBPT. When one
        ' exists, all three percentage rates become 0 and the fixed per-unit federal and state
        ' amounts come from the fuel row. When none exists, the IBPT percentages are used and the
        ' per-unit amounts are 0. Missing IBPT rows fall back to 0 through IsNull.
        SQL.AppendLine("Set    Tx_AliquotaFederal           = (Case When ImpostoFecombustiveis.Cd_ProdutoANP IS NULL Then IsNull(ImpostoIBPT.Tx_AliquotaFederalSeProdutoNacional,0)")
        SQL.AppendLine("                                            Else 0")
        SQL.AppendLine("                                      End),")
        SQL.AppendLine("       Tx_AliquotaEstadual          = (Case When ImpostoFecombustiveis.Cd_ProdutoANP IS NULL Then IsNull(ImpostoIBPT.Tx_AliquotaEstadual,0)")
        SQL.AppendLine("                                            Else 0")
        SQL.AppendLine("                                      End),")
        SQL.AppendLine("       Tx_AliquotaMunicipal         = (Case When ImpostoFecombustiveis.Cd_ProdutoANP IS NULL Then IsNull(ImpostoIBPT.Tx_AliquotaMunicipal,0)")
        SQL.AppendLine("                                            Else 0")
        SQL.AppendLine("                                      End),")
        SQL.AppendLine("       Vl_FederalSeProdutoNacional  = (Case When ImpostoFecombustiveis.Cd_ProdutoANP IS NULL Then 0")
        SQL.AppendLine("                                           Else IsNull(ImpostoFecombustiveis.Vl_FederalSeProdutoNacional,0)")
        SQL.AppendLine("                                      End),")
        SQL.AppendLine("       Vl_EstadualSeProdutoNacional = (Case When ImpostoFecombustiveis.Cd_ProdutoANP IS NULL Then 0")
        SQL.AppendLine("                                            Else IsNull(ImpostoFecombustiveis.Vl_EstadualSeProdutoNacional,0)")
        SQL.AppendLine("                                      End),")
        ' Records which source filled the item: 1 for IBPT percentages, 2 for fuel per-unit
        ' values. The summary text below uses these codes to build its "fonte" suffix.
        SQL.AppendLine("       Cd_FonteIncidenciaImposto    = (Case When ImpostoFecombustiveis.Cd_ProdutoANP IS NULL Then 1")
        SQL.AppendLine("                                            Else 2")
        SQL.AppendLine("                                      End)")
        SQL.AppendLine("From   ItemNotaSaida")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' Pessoa is joined on the user's own code, so the tax lookups use the issuing user's state
        ' (UF), not the customer's.
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT JOIN  ImpostoFecombustiveis On ImpostoFecombustiveis.Cd_UF = UF.Cd_UF")
        SQL.AppendLine("                  And ImpostoFecombustiveis.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        SQL.AppendLine("       LEFT JOIN  ImpostoIBPT On ImpostoIBPT.Cd_UF = UF.Cd_UF")
        ' Ds_ClassificacaoFiscal must hold only digits. A non-numeric value makes Convert(int,
        ' ...) raise a conversion error, and that stops the batch.
        SQL.AppendLine("                  And ImpostoIBPT.Cd_NCM = Convert(int,Produto.Ds_ClassificacaoFiscal)")
        ' Only IBPT rows with No_Ex = -1 and No_Tipo = 0 match. Any other row for the same NCM and
        ' UF is ignored, so at most that filtered entry is used.
        SQL.AppendLine("                  And ImpostoIBPT.No_Ex = -1")
        SQL.AppendLine("                  And ImpostoIBPT.No_Tipo = 0 -- [0 NCM | 1 NBS (SERVIÇO]")
        SQL.AppendLine("WHERE  ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("       And ItemNotaSaida.No_Nota = @NoNota")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE NotaSaida")
        ' Builds the text "Tributos aproximados: R$ x Federal e R$ y Estadual. fonte: ...". Each
        ' amount is the percentage part plus the per-unit part, rounded to 2 places. Example: an
        ' IBPT item with Qt 2, price 10.00 and federal rate 13.45 gives 2.69. A fuel item with Qt
        ' 3 and per-unit federal 0.50 gives 1.50. The federal total is therefore R$ 4.19.
        SQL.AppendLine("SET    Ds_ImpostoIBPT = (SELECT     'Tributos aproximados: ' + ")
        SQL.AppendLine("                                    'R$ ' + Convert(Varchar,Convert(Money,Round(IsNull(Sum(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_AliquotaFederal  / 100),0) + ")
        SQL.AppendLine("                                                                                IsNull(Sum(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_FederalSeProdutoNacional),0),2))) + ' Federal e ' +")
        SQL.AppendLine("                                    'R$ ' + Convert(Varchar,Convert(Money,Round(IsNull(Sum(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_AliquotaEstadual  / 100),0) + ")
        SQL.AppendLine("                                                                                IsNull(Sum(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_EstadualSeProdutoNacional),0),2))) + ' Estadual. ' +")
        SQL.AppendLine("                                    'fonte: ' +")
        ' The source suffix joins two optional parts. Part one is the name and reference of source
        ' 1, present only if some item used IBPT. Part two is the name of source 2, present only
        ' if some item used fuel values. A missing part becomes '' through IsNull, so an invoice
        ' with only fuel items shows just "(name)".
        SQL.AppendLine("                                    (SELECT IsNull((SELECT Distinct ")
        SQL.AppendLine("                                                           '(' + FonteIncidenciaImposto.Nm_FonteIncidenciaImposto + ' ' + RTrim(FonteIncidenciaImposto.Ds_Referencia) + ')'")
        SQL.AppendLine("                                                    FROM   ItemNotaSaida As Item")
        SQL.AppendLine("                                                           INNER JOIN FonteIncidenciaImposto ON FonteIncidenciaImposto.Cd_FonteIncidenciaImposto = Item.Cd_FonteIncidenciaImposto")
        SQL.AppendLine("                                                    WHERE  Item.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                           And Item.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                                                           And Item.No_Nota = NotaSaida.No_Nota")
        SQL.AppendLine("                                                              And FonteIncidenciaImposto.Cd_FonteIncidenciaImposto = 1) + ' ', '') + ")
        SQL.AppendLine("                                            IsNull((SELECT Distinct ")
        SQL.AppendLine("                                                           '(' + FonteIncidenciaImposto.Nm_FonteIncidenciaImposto + ')'")
        SQL.AppendLine("                                                    FROM   ItemNotaSaida As Item")
        SQL.AppendLine("                                                           INNER JOIN FonteIncidenciaImposto ON FonteIncidenciaImposto.Cd_FonteIncidenciaImposto = Item.Cd_FonteIncidenciaImposto")
        SQL.AppendLine("                                                    WHERE  Item.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                           And Item.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                                                           And Item.No_Nota = NotaSaida.No_Nota")
        SQL.AppendLine("                                                              And FonteIncidenciaImposto.Cd_FonteIncidenciaImposto = 2),''))")
        ' This aggregate has no GROUP BY, so it always yields one row. For an invoice with no
        ' items, the Sums are NULL, IsNull turns them into 0, and the text reads "R$ 0.00".
        SQL.AppendLine("                            FROM   ItemNotaSaida")
        SQL.AppendLine("                            WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF    = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                                   And ItemNotaSaida.No_Nota      = NotaSaida.No_Nota)")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_TipoNF    = @CdTipoNF")
        SQL.AppendLine("       And NotaSaida.No_Nota      = @NoNota")
        SQL.AppendLine("")


        Return SQL.ToString


    End Function

    '##############################################################################################################################################################################################################3
    Friend Shared Function _atualizarCstENaturezaPisCofinsSQL(ByVal CdPessoaUsuaria As Integer, _
                                                              ByVal CdTipoNF As Integer, _
                                                              ByVal NoNota As Integer) As String

        ' Copies the PIS/COFINS CST and revenue nature from the product's PIS tax group onto each
        ' item of the invoice.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ItemNotaSaida")
        SQL.AppendLine("SET    No_CstPisCofins = GrupoTributacaoPIS.No_CstSaida,")
        SQL.AppendLine("       No_NaturezaReceita = GrupoTributacaoPIS.No_NaturezaReceita")
        SQL.AppendLine("FROM   ItemNotaSaida")
        SQL.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' Items whose product has no matching GrupoTributacaoPIS row drop out of the inner join
        ' and keep their current values.
        SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        ' Updates only rows whose values differ from the group's or are NULL on the item. A
        ' comparison against a NULL group value is unknown, so a NULL in the group alone does not
        ' select the row.
        SQL.AppendLine("       And (ItemNotaSaida.No_CstPisCofins <> GrupoTributacaoPIS.No_CstSaida")
        SQL.AppendLine("            Or ItemNotaSaida.No_CstPisCofins IS NULL")
        SQL.AppendLine("            Or ItemNotaSaida.No_NaturezaReceita <> GrupoTributacaoPIS.No_NaturezaReceita")
        SQL.AppendLine("            Or ItemNotaSaida.No_NaturezaReceita IS NULL)")


        Return SQL.ToString

    End Function

    '##############################################################################################################################################################################################3

    Friend Shared Function _gerarRegistroDeSaidaDeNotaFiscalSQL(ByVal CdPessoaUsuaria As Integer, _
                                                                ByVal CdTipoNF As Integer, _
                                                                ByVal NoNota As Integer, _
                                                                ByVal IcCancelada As Boolean) As String
        ' Rebuilds the invoice's rows in RegistroDeSaidaICMS. It first copies the old rows to a
        ' temp table, deletes them, inserts freshly aggregated rows, and finally restores the
        ' user's notes from the copy. The temp table must be filled before the delete, or the
        ' notes are lost.
        Dim SQL As New StringBuilder

        ' Drops a temp table left on the same connection by an earlier run, so CREATE TABLE does
        ' not fail.
        SQL.AppendLine("IF OBJECT_ID('tempdb..#RegistroDeSaidaICMS') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #RegistroDeSaidaICMS")
        SQL.AppendLine("CREATE TABLE #RegistroDeSaidaICMS(")
        SQL.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        SQL.AppendLine("    No_Ano int NOT NULL,")
        SQL.AppendLine("    No_Mes int NOT NULL,")
        SQL.AppendLine("    Cd_TipoNF tinyint NOT NULL,")
        SQL.AppendLine("    No_DocumentoFiscalInicial int NOT NULL,")
        SQL.AppendLine("    Cd_Cfop int NOT NULL,")
        SQL.AppendLine("    Tx_Icms money NOT NULL,")
        SQL.AppendLine("    Dt_Escrituracao datetime NOT NULL,")
        SQL.AppendLine("    Ds_ObservacaoUsuario varchar(200) NULL)")
        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #RegistroDeSaidaICMS")
        SQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        SQL.AppendLine("        No_Ano,")
        SQL.AppendLine("        No_Mes,")
        SQL.AppendLine("        Cd_TipoNF,")
        SQL.AppendLine("        No_DocumentoFiscalInicial,")
        SQL.AppendLine("        Cd_Cfop,")
        SQL.AppendLine("        Tx_Icms,")
        SQL.AppendLine("        Dt_Escrituracao,")
        SQL.AppendLine("        Ds_ObservacaoUsuario")
        SQL.AppendLine("FROM    RegistroDeSaidaICMS")
        SQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("        And No_DocumentoFiscalInicial = @NoNota")
        SQL.AppendLine("")
        SQL.AppendLine("Delete")
        SQL.AppendLine("FROM     RegistroDeSaidaICMS")
        SQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("         And No_DocumentoFiscalInicial = @NoNota")
        SQL.AppendLine("")
        ' The INSERT has no column list, so the SELECT columns are matched to RegistroDeSaidaICMS
        ' by position and the aliases are ignored. The SELECT order must follow the table's column
        ' order. No_Nota appears twice to fill two columns.
        SQL.AppendLine("INSERT INTO RegistroDeSaidaICMS")
        SQL.AppendLine("SELECT   NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Year(NotaSaida.Dt_Emissao) As  No_Ano,")
        SQL.AppendLine("         Month(NotaSaida.Dt_Emissao) As  No_Mes,")
        SQL.AppendLine("         NotaSaida.Cd_TipoNF,")
        SQL.AppendLine("         NotaSaida.No_Nota,")
        SQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        ' For operation codes 12, 90 and 91 the stored rate is forced to 0. The same expression is
        ' in the GROUP BY, so such items group under rate 0.
        SQL.AppendLine("         Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        SQL.AppendLine("              Else ItemNotaSaida.Tx_Icms")
        SQL.AppendLine("         End As Tx_Icms,")
        SQL.AppendLine("         NotaSaida.Dt_Emissao,")
        SQL.AppendLine("         NotaSaida.No_Nota,")
        SQL.AppendLine("         IsNull(Pessoa.Cd_UF,PessoaUsuaria.Cd_UF) As Cd_UF,")
        ' Accounting value per item is qty × price rounded to 2 places, plus ICMS ST and IPI,
        ' where missing ST or IPI count as 0. Example: Qt 3, price 1.999 gives 5.997, rounded to
        ' 6.00; adding ST 0.50 gives 6.50. A cancelled invoice contributes 0.
        SQL.AppendLine("         SUM(Case When NotaSaida.Ic_Cancelada <> 0 Then 0")
        SQL.AppendLine("                  Else Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) + IsNull(ItemNotaSaida.Vl_IcmsSTItem,0) + IsNull(ItemNotaSaida.Vl_IPIItem,0)")
        SQL.AppendLine("             End) As Vl_Contabil,")
        SQL.AppendLine("         Sum(Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        SQL.AppendLine("                  When NotaSaida.Ic_Cancelada <> 0 Then 0")
        SQL.AppendLine("                  When CFOP.Ic_GeraCreditoIcms <> 0 Then 0")
        ' The tax base is the rounded goods value times Tx_BaseCalculo percent, rounded again.
        ' Example: 6.00 × 61.11 / 100 = 3.6666, which rounds to 3.67. It is 0 for operations 12,
        ' 90 and 91, for cancelled invoices, and for CFOPs flagged Ic_GeraCreditoIcms.
        SQL.AppendLine("                  Else Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * ItemNotaSaida.Tx_BaseCalculo / 100,2)")
        SQL.AppendLine("             End) As Vl_BaseCalculoIMCS,")
        SQL.AppendLine("         Sum(Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        SQL.AppendLine("                  When CFOP.Ic_GeraCreditoIcms <> 0 Then 0")
        SQL.AppendLine("                  When NotaSaida.Ic_Cancelada <> 0 Then 0")
        ' ICMS is the rounded base times the rate, rounded again. Example: 3.67 × 18 / 100 =
        ' 0.6606, which rounds to 0.66. The same three cases that zero the base also give 0 here.
        SQL.AppendLine("                  Else Round(Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * ItemNotaSaida.Tx_BaseCalculo / 100,2) * (ItemNotaSaida.Tx_Icms / 100) ,2)")
        SQL.AppendLine("             End) As Vl_Icms,")
        SQL.AppendLine("         Sum(Case When NotaSaida.Cd_Operacao IN (81) Then 0")
        SQL.AppendLine("                  When NotaSaida.Ic_Cancelada <> 0 Then 0")
        ' Exempt value counts the goods value only of items with situation '040' or '041'. It is 0
        ' for operation 81 and for cancelled invoices.
        SQL.AppendLine("                  When ItemNotaSaida.No_SitTributaria In ('040', '041') Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2)")
        SQL.AppendLine("                  Else 0")
        SQL.AppendLine("             End) As Vl_Isenta,")
        SQL.AppendLine("         Sum(Case When ItemNotaSaida.No_SitTributaria In ('040', '041') Then 0")
        SQL.AppendLine("                  When NotaSaida.Ic_Cancelada <> 0 Then 0")
        ' Other value counts items that are not '040' or '041' and have a zero rate. For invoices
        ' that are not cancelled, the update further down overwrites this value.
        SQL.AppendLine("                  When (Not ItemNotaSaida.No_SitTributaria In ('040', '041')) And ItemNotaSaida.Tx_Icms = 0 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2)")
        SQL.AppendLine("                  Else 0")
        SQL.AppendLine("             End) As Vl_Outras,")
        ' The user note is inserted blank and filled back from the temp copy at the end. The
        ' system note marks cancelled invoices with 'CANCELADA'.
        SQL.AppendLine("         '' As Ds_ObservacaoUsuario,")
        SQL.AppendLine("         Case When NotaSaida.Ic_Cancelada <> 0 Then 'CANCELADA'")
        SQL.AppendLine("              Else ''")
        SQL.AppendLine("         End As Ds_ObservacaoSistema,")
        SQL.AppendLine("         NotaSaida.Ic_Cancelada,")
        SQL.AppendLine("         NULL As No_Impressora,")
        SQL.AppendLine("         NULL As Dt_Movimento,")
        SQL.AppendLine("         NULL As Qt_ContReducoes,")
        SQL.AppendLine("         0 As Ic_Sincronizado,")
        SQL.AppendLine("         0 As No_Atualizacao,")
        SQL.AppendLine("         0 As No_BDFezAtualizacao")
        SQL.AppendLine("FROM     NotaSaida")
        SQL.AppendLine("         INNER JOIN Pessoa As PessoaUsuaria On PessoaUsuaria.Cd_Pessoa = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        SQL.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("         LEFT JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        SQL.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        ' All header columns are fixed for a single invoice, so this yields one row per CFOP and
        ' effective rate. For example, one CFOP with items at 18% and 12% produces two register
        ' rows.
        SQL.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Year(NotaSaida.Dt_Emissao),")
        SQL.AppendLine("         Month(NotaSaida.Dt_Emissao),")
        SQL.AppendLine("         NotaSaida.Cd_TipoNF,")
        SQL.AppendLine("         NotaSaida.No_Nota,")
        SQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        SQL.AppendLine("         Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        SQL.AppendLine("              Else ItemNotaSaida.Tx_Icms")
        SQL.AppendLine("         End,")
        SQL.AppendLine("         NotaSaida.No_Nota,")
        SQL.AppendLine("         NotaSaida.Dt_Emissao,")
        SQL.AppendLine("         Pessoa.Cd_UF,")
        SQL.AppendLine("         NotaSaida.Ic_Cancelada,")
        SQL.AppendLine("         PessoaUsuaria.Cd_UF")
        SQL.AppendLine("")

        ' For invoices that are not cancelled, Other becomes the remainder of accounting value
        ' minus base minus exempt. Example: 6.50 − 3.67 − 0 = 2.83. Cancelled invoices keep the
        ' zeros from the insert.
        If Not IcCancelada Then
            SQL.AppendLine("Update   RegistroDeSaidaICMS")
            SQL.AppendLine("Set      Vl_Outras = (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada)")
            SQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Cd_TipoNF = @CdTipoNF")
            SQL.AppendLine("         And No_DocumentoFiscalInicial = @NoNota")
            SQL.AppendLine("")
        End If

        ' Restores each row's user note from the old copy by matching the full key, including
        ' CFOP, rate and date. A row with no old match, such as a new CFOP or rate, gets NULL.
        ' This statement uses @NoDocumentoFiscalInicial instead of @NoNota, so the caller must
        ' bind both with the same invoice number.
        SQL.AppendLine("Update  RegistroDeSaidaICMS")
        SQL.AppendLine("SET     Ds_ObservacaoUsuario = (SELECT  #RegistroDeSaidaICMS.Ds_ObservacaoUsuario")
        SQL.AppendLine("                                FROM    #RegistroDeSaidaICMS")
        SQL.AppendLine("                                WHERE   #RegistroDeSaidaICMS.Cd_PessoaUsuaria = RegistroDeSaidaICMS.Cd_PessoaUsuaria")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.No_Ano = RegistroDeSaidaICMS.No_Ano")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.No_Mes = RegistroDeSaidaICMS.No_Mes")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.Cd_TipoNF = RegistroDeSaidaICMS.Cd_TipoNF")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.No_DocumentoFiscalInicial = RegistroDeSaidaICMS.No_DocumentoFiscalInicial")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.Cd_Cfop = RegistroDeSaidaICMS.Cd_Cfop")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.Tx_Icms = RegistroDeSaidaICMS.Tx_Icms")
        SQL.AppendLine("                                        And #RegistroDeSaidaICMS.Dt_Escrituracao = RegistroDeSaidaICMS.Dt_Escrituracao)")
        SQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("        And No_DocumentoFiscalInicial = @NoDocumentoFiscalInicial")
        SQL.AppendLine("")
        ' Removes the temp table so a later run on the same connection starts from scratch.
        SQL.AppendLine("IF OBJECT_ID('tempdb..#RegistroDeSaidaICMS') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #RegistroDeSaidaICMS")

        Return SQL.ToString


    End Function

    '##############################################################################################################################################################################################################3

    Friend Shared Function _atualizarAndamentoVendaSQL() As String
        ' Sets the invoice's No_AndamentoVenda. The caller must bind @NoAndamentoVenda and the
        ' three key parameters.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate NotaSaida")
        SQL.AppendLine("Set    No_AndamentoVenda =@NoAndamentoVenda")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoNF =@CdTipoNF")
        SQL.AppendLine("       And No_Nota =@NoNota")


        Return SQL.ToString

    End Function

    '##############################################################################################################################################################################################################3

    Friend Shared Function _obterFormaDePagamentoSQL(ByVal CdTipoNF As Integer) As String

        ' Lists the payment entries of an invoice, one row per payment, with the same eight
        ' columns in every branch.
        Dim SQL As New StringBuilder

        ' Only the two own-issue invoice types build SQL. For any other CdTipoNF, neither branch
        ' runs and an empty string is returned.
        If CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then

            SQL.AppendLine("--Venda a prazo")
            ' NFC-e part one returns a single row covering the whole net total with payment form
            ' 5, but only when Cd_TipoVenda is between 11 and 19. UNION ALL keeps this row
            ' alongside any receipt rows found below, so both parts can appear together.
            SQL.AppendLine("SELECT  NotaSaida.Vl_TotalLiquido As Vl_Recebimento,")
            SQL.AppendLine("        NULL As Ds_Autorizacao,")
            SQL.AppendLine("        NULL As No_TipoBandeiraNfe,")
            SQL.AppendLine("        NULL As Cd_AdministradoraCartao,")
            SQL.AppendLine("        5 As No_FormaPagamentoNfe,")
            SQL.AppendLine("        NULL As No_TipoIntegracaoRecebimento,")
            SQL.AppendLine("        NULL As Cd_CgcCpf,")
            SQL.AppendLine("        NULL As Nm_TipoRecebimento")
            SQL.AppendLine("FROM    NotaSaida")
            SQL.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("        And NotaSaida.No_Nota = @NoNota")
            SQL.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
            SQL.AppendLine("		And NotaSaida.Cd_TipoVenda Between 11 And 19")
            SQL.AppendLine("")
            SQL.AppendLine("UNION ALL")
            SQL.AppendLine("")
            SQL.AppendLine("--Venda acertada, encontrou recebimento")
            ' NFC-e part two returns one row per receipt linked through RecebimentoNotaSaida. A
            ' receipt without a TipoRecebimento row is excluded by the inner join. The card brand
            ' columns come from left joins, so they are NULL for payments not tied to a card
            ' brand.
            SQL.AppendLine("SELECT  Recebimento.Vl_Recebimento,")
            SQL.AppendLine("        Recebimento.Ds_Autorizacao,")
            SQL.AppendLine("        BandeiraCartao.No_TipoBandeiraNfe,")
            SQL.AppendLine("        BandeiraCartao.Cd_AdministradoraCartao,")
            SQL.AppendLine("        TipoRecebimento.No_FormaPagamentoNfe,")
            SQL.AppendLine("        TipoRecebimento.No_TipoIntegracaoRecebimento,")
            SQL.AppendLine("        Pessoa.Cd_CgcCpf,")
            SQL.AppendLine("        TipoRecebimento.Nm_TipoRecebimento")
            SQL.AppendLine("FROM    Recebimento")
            SQL.AppendLine("        INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria  = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            SQL.AppendLine("        LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria  = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                 And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            ' Cd_CgcCpf is the tax id of the card administrator person, not of the customer. It is
            ' NULL when no brand or administrator is found.
            SQL.AppendLine("        LEFT JOIN Pessoa  On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            SQL.AppendLine("        INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria  = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                         And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
            SQL.AppendLine("        WHERE   RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("                And RecebimentoNotaSaida.No_Nota = @NoNota")
            SQL.AppendLine("                And RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")
            SQL.AppendLine("")

        ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then

            SQL.AppendLine("")
            SQL.AppendLine("-- Venda acertada, NÃO encontrou recebimento para o tipo de NFE- CdTipoNF - 103")
            ' The NF-e branch returns a single net-total row with form 5 only when no receipt is
            ' linked to the invoice. The LEFT JOIN combined with the IS NULL test acts as an
            ' anti-join. When receipts exist, the result is empty.
            SQL.AppendLine("SELECT  NotaSaida.Vl_TotalLiquido As Vl_Recebimento,")
            SQL.AppendLine("        NULL As Ds_Autorizacao,")
            SQL.AppendLine("        NULL As No_TipoBandeiraNfe,")
            SQL.AppendLine("        NULL As Cd_AdministradoraCartao,")
            SQL.AppendLine("        5 As No_FormaPagamentoNfe,")
            SQL.AppendLine("        NULL As No_TipoIntegracaoRecebimento,")
            SQL.AppendLine("        NULL As Cd_CgcCpf,")
            SQL.AppendLine("        NULL As Nm_TipoRecebimento")
            SQL.AppendLine("FROM    NotaSaida")
            SQL.AppendLine("        LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria  = NotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                                       And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            SQL.AppendLine("									   And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
            SQL.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
            SQL.AppendLine("        And NotaSaida.No_Nota = @NoNota")
            SQL.AppendLine("		And RecebimentoNotaSaida.No_Nota IS NULL")
            SQL.AppendLine("")
            ' Orders by the fifth column, No_FormaPagamentoNfe. This clause exists only in the
            ' NF-e branch.
            SQL.AppendLine("ORDER BY 5")

        End If

        Return SQL.ToString
    End Function

End Class
