' Builds SQL text for queries and corrections scoped to one user code and one cash register
' (caixa), returning each batch as a string for the caller to run. Every method is Shared, takes
' no arguments and starts a fresh StringBuilder, so no state is shared between calls. Each batch
' expects the caller to bind @CdPessoaUsuaria and @CdCaixa, and the product query also needs
' @FlVendBomba. One method emits three INSERT statements whose order matters. The others are
' read-only SELECTs that combine coupon rows (CupomFiscal) and note rows (NotaSaida) with UNION
' ALL.
Imports System.Text

Partial Class CaixaDALSQL

    ''' <summary>
    ''' Returns a three-statement batch that cancels out TEF receipts not yet linked to a note, then
    ''' links both receipts to a note. Every statement repeats the same WHERE and relies on the LEFT
    ''' JOIN to RecebimentoNotaSaida with "No_Nota IS NULL" to pick receipts that have no link.
    ''' Order is essential: the third statement links the original receipt, which makes it fail that
    ''' filter. If the third ran first, the first two would find nothing and the negative receipt
    ''' would never be created or linked. Once all three run, a rerun matches none of the same
    ''' receipts.
    ''' </summary>
    Friend Shared Function _corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfceSQL() As String

        Dim sql As New StringBuilder

        ' Each selected receipt gets a mirror row with the same date and register, which nets the
        ' pair to zero. For example, receipt 57 worth 80.00 yields receipt -57 worth -80.00 with
        ' the amortization negated. Cd_TipoRecebimento is forced to the literal 5, and the
        ' interest, delay and flag columns are forced to 0.
        sql.AppendLine("-- Insere o recebimento no mesmo valor, em dinheiro, negativo, para compensar")
        sql.AppendLine("INSERT INTO Recebimento")
        sql.AppendLine("       (Cd_PessoaUsuaria,No_Recebimento,Tp_DocDebito,Cd_TipoRecebimento,Tp_Operacao,Cd_Tipo0,Cd_Tipo1,Dt_Recebimento,Vl_Recebimento,Qt_DiasAtraso,")
        sql.AppendLine("        Vl_Amortizacao,Vl_JurosRec,Tx_MoraRec,Dt_Lancamento,Cd_Caixa,Ic_Suprimento,Ic_AjusteTipoRecebimento,Ic_Depositado,Ic_TransacaoTEF)")
        sql.AppendLine("SELECT Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("      ,Recebimento.No_Recebimento * -1 As No_Recebimento")
        sql.AppendLine("      ,Recebimento.Tp_DocDebito")
        sql.AppendLine("      ,5 As Cd_TipoRecebimento")
        sql.AppendLine("      ,0 As Tp_Operacao")
        sql.AppendLine("      ,0 As Cd_Tipo0")
        sql.AppendLine("      ,0 As Cd_Tipo1")
        sql.AppendLine("      ,Recebimento.Dt_Recebimento")
        sql.AppendLine("      ,Recebimento.Vl_Recebimento * -1 As Vl_Recebimento")
        sql.AppendLine("      ,0 As Qt_DiasAtraso")
        sql.AppendLine("      ,Recebimento.Vl_Amortizacao * -1 As Vl_Amortizacao")
        sql.AppendLine("      ,0 As Vl_JurosRec")
        sql.AppendLine("      ,0 As Tx_MoraRec")
        sql.AppendLine("      ,Dt_Lancamento")
        sql.AppendLine("      ,Recebimento.Cd_Caixa")
        sql.AppendLine("      ,0 As Ic_Suprimento")
        sql.AppendLine("      ,0 As Ic_AjusteTipoRecebimento")
        sql.AppendLine("      ,0 As Ic_Depositado")
        sql.AppendLine("      ,0 As Ic_TransacaoTEF")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("       LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        ' Only TEF transactions whose progress code is 11 or 12 and that have no Cd_Abastecimento
        ' qualify. Receipts already linked to a note are excluded through the LEFT JOIN null test
        ' below.
        sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF IN (11,12)")
        sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento IS NULL --Incluído em 30/12/2020")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Nota IS NULL")
        ' A receipt qualifies if its TEF transaction names a note. It also qualifies if the
        ' register has any note with Cd_TipoVenda of 20 or more and Cd_Operacao 10. That EXISTS
        ' test is not tied to a specific note, so it only proves that a fallback note can be found
        ' in the next statements.
        sql.AppendLine("       And (TransacaoTEF.No_Nota IS NOT NULL")
        sql.AppendLine("            Or Exists(SELECT   *")
        sql.AppendLine("                      FROM     NotaSaida As B")
        sql.AppendLine("                      WHERE    B.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                               And B.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                               And B.Cd_TipoVenda >= 20")
        sql.AppendLine("                               And B.Cd_Operacao = 10))")
        sql.AppendLine("")
        ' This statement must run after the first insert and before the link of the original
        ' receipt. It computes -No_Recebimento again from the original row rather than reading the
        ' new row, so the join filters still see the original as unlinked.
        sql.AppendLine("-- Associa o recebimento em dinheiro, negativo, criado no passo anterior")
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
        sql.AppendLine("SELECT Recebimento.Cd_PessoaUsuaria")
        ' The note type falls back to the literal 104 when the TEF transaction has none. The note
        ' number falls back to the register's qualifying note with the largest Vl_TotalLiquido.
        sql.AppendLine("      ,IsNull(TransacaoTEF.Cd_TipoNF,104) As Cd_TipoNF")
        ' When TransacaoTEF.No_Nota is null, TOP 1 with ORDER BY Vl_TotalLiquido Desc picks one
        ' note. For example, with qualifying notes of 30.00 and 120.00, the receipt links to the
        ' 120.00 note. Ties resolve in whatever order the server returns.
        sql.AppendLine("      ,IsNull(TransacaoTEF.No_Nota,(SELECT   TOP 1 B.No_Nota")
        sql.AppendLine("                                    FROM     NotaSaida As B")
        sql.AppendLine("                                    WHERE    B.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                             And B.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                                             And B.Cd_TipoVenda >= 20")
        sql.AppendLine("                                             And B.Cd_Operacao = 10")
        sql.AppendLine("                                    ORDER BY B.Vl_TotalLiquido Desc)) As No_Nota")
        sql.AppendLine("      ,Recebimento.No_Recebimento * -1 As No_Recebimento")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("       LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF IN (11,12)")
        sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento IS NULL --Incluído em 30/12/2020")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Nota IS NULL")
        sql.AppendLine("       And (TransacaoTEF.No_Nota IS NOT NULL")
        sql.AppendLine("            Or Exists(SELECT   *")
        sql.AppendLine("                      FROM     NotaSaida As B")
        sql.AppendLine("                      WHERE    B.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                               And B.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                               And B.Cd_TipoVenda >= 20")
        sql.AppendLine("                               And B.Cd_Operacao = 10))")
        sql.AppendLine("")
        ' This statement runs last because inserting this link is what removes the original
        ' receipt from the shared "No_Nota IS NULL" filter. It uses the same note choice as the
        ' previous statement, so the positive and negative receipts end up on the same note.
        sql.AppendLine("-- Associa o recebimento em TEF a nota")
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
        sql.AppendLine("SELECT Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("      ,IsNull(TransacaoTEF.Cd_TipoNF,104) As Cd_TipoNF")
        sql.AppendLine("      ,IsNull(TransacaoTEF.No_Nota,(SELECT   TOP 1 B.No_Nota")
        sql.AppendLine("                                    FROM     NotaSaida As B")
        sql.AppendLine("                                    WHERE    B.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                             And B.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                                             And B.Cd_TipoVenda >= 20")
        sql.AppendLine("                                             And B.Cd_Operacao = 10")
        sql.AppendLine("                                    ORDER BY B.Vl_TotalLiquido Desc)) As No_Nota")
        sql.AppendLine("      ,Recebimento.No_Recebimento")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("       LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF IN (11,12)")
        sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento IS NULL --Incluído em 30/12/2020")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Nota IS NULL")
        sql.AppendLine("       And (TransacaoTEF.No_Nota IS NOT NULL")
        sql.AppendLine("            Or Exists(SELECT   *")
        sql.AppendLine("                      FROM     NotaSaida As B")
        sql.AppendLine("                      WHERE    B.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                               And B.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                               And B.Cd_TipoVenda >= 20")
        sql.AppendLine("                               And B.Cd_Operacao = 10))")
        sql.AppendLine("")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the No_Recebimento of every receipt on the register with receipt type 197. The
    ''' caller can treat an empty result as "none exists".
    ''' </summary>
    Friend Shared Function _verificarSeExisteTipoRecebimentoSITEFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT No_Recebimento")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Append places the literal on the line after "= ", and the next AppendLine continues that
        ' same line. The generated text therefore reads "= " then a new line starting "197
        ' AND Recebimento.Cd_Caixa", which the SQL parser accepts as one condition.
        sql.AppendLine("       AND Recebimento.Cd_TipoRecebimento = ").Append(197)
        sql.AppendLine("       AND Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarProdutosVendidosSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto As NmGrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto As NmProduto, ")
        sql.AppendLine("		 Produto.Cd_Produto As CdProduto, ")
        sql.AppendLine("         Sum(ItemCupomFiscal.Qt_Unidade) As QtUnidade, ")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitVenda As VlUnitVenda, ")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitTabela As VlUnitTabela, ")
        ' Each line is rounded to two decimals before summing. For example, two lines of 1.005
        ' units at 1.00 round to 1.01 each and total 2.02, whereas rounding the raw sum of 2.01
        ' would give 2.01.
        sql.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)) As VlTotal")
        sql.AppendLine("FROM     ItemCupomFiscal ")
        sql.AppendLine("         INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria And ")
        sql.AppendLine("                    ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora And ")
        sql.AppendLine("                    ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal And ")
        sql.AppendLine("                    ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao ")
        sql.AppendLine("         INNER JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And ")
        sql.AppendLine("                    ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto ")
        sql.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("         And (CupomFiscal.Cd_Caixa = @CdCaixa) ")
        sql.AppendLine("         And (Produto.Fl_VendBomba = @FlVendBomba) ")
        ' A null No_Tipo is treated as 0, so products without a type are kept here and left out of
        ' the services query.
        sql.AppendLine("         And (IsNull(Produto.No_Tipo,0) <> 2) ")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        ' Cd_Caixa is grouped on but is fixed by the WHERE filter to one value, so it does not
        ' split rows.
        sql.AppendLine("         CupomFiscal.Cd_Caixa,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("		 Produto.Cd_Produto,")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitVenda, ")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitTabela")
        sql.AppendLine("")
        ' The note branch uses its own exclusion rules instead of Ic_Excluido. It counts only
        ' notes with Cd_Operacao 10 and No_StatusNFe 0, 1 or 4, and its columns line up with the
        ' coupon branch by position.
        sql.AppendLine("UNION ALL")
        sql.AppendLine("")
        sql.AppendLine("Select   GrupoProduto.Nm_GrupoProduto As NmGrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto As NmProduto, ")
        sql.AppendLine("		 Produto.Cd_Produto As CdProduto, ")
        sql.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) As QtUnidade, ")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitVenda As VlUnitVenda, ")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitTabela As VlUnitTabela, ")
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlTotal")
        sql.AppendLine("FROM     ItemNotaSaida ")
        sql.AppendLine("         INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria ")
        sql.AppendLine("		            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        sql.AppendLine("		            And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto ")
        sql.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And (NotaSaida.Cd_Caixa = @CdCaixa) ")
        sql.AppendLine("         And (Produto.Fl_VendBomba = @FlVendBomba) ")
        sql.AppendLine("         And (IsNull(Produto.No_Tipo,0) <> 2) ")
        sql.AppendLine("         And Cd_Operacao = 10")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0,1,4)")
        sql.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         NotaSaida.Cd_Caixa,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("		 Produto.Cd_Produto,")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitVenda, ")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitTabela")
        sql.AppendLine("")
        ' This ORDER BY applies to the whole union and sorts by group name and then product name.
        sql.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto")

        Return sql.ToString()

    End Function

    Friend Shared Function _consultarServicosVendidosSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Select   GrupoProduto.Nm_GrupoProduto As NmGrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto As NmProduto, ")
        sql.AppendLine("		 Produto.Cd_Produto As CdProduto, ")
        sql.AppendLine("         Sum(ItemCupomFiscal.Qt_Unidade) As QtUnidade, ")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitVenda As VlUnitVenda, ")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitTabela As VlUnitTabela, ")
        sql.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)) As VlTotal")
        sql.AppendLine("FROM     ItemCupomFiscal ")
        sql.AppendLine("         INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria And ")
        sql.AppendLine("                    ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora And ")
        sql.AppendLine("                    ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal And ")
        sql.AppendLine("                    ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao ")
        sql.AppendLine("         INNER JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And ")
        sql.AppendLine("                    ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto ")
        sql.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("         And (CupomFiscal.Cd_Caixa = @CdCaixa) ")
        sql.AppendLine("         And (IsNull(Produto.No_Tipo,0) = 2) ")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         CupomFiscal.Cd_Caixa,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("		 Produto.Cd_Produto,")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitVenda, ")
        sql.AppendLine("         ItemCupomFiscal.Vl_UnitTabela")
        sql.AppendLine("")
        sql.AppendLine("UNION ALL")
        sql.AppendLine("")
        sql.AppendLine("Select   GrupoProduto.Nm_GrupoProduto As NmGrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto As NmProduto, ")
        sql.AppendLine("		 Produto.Cd_Produto As CdProduto, ")
        sql.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) As QtUnidade, ")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitVenda As VlUnitVenda, ")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitTabela As VlUnitTabela, ")
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlTotal")
        sql.AppendLine("FROM     ItemNotaSaida ")
        sql.AppendLine("         INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria ")
        sql.AppendLine("		            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        sql.AppendLine("		            And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto ")
        sql.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And (NotaSaida.Cd_Caixa = @CdCaixa) ")
        sql.AppendLine("         And (IsNull(Produto.No_Tipo,0) = 2) ")
        sql.AppendLine("         And Cd_Operacao = 10")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0,1,4)")
        sql.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         NotaSaida.Cd_Caixa,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("		 Produto.Cd_Produto,")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitVenda, ")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitTabela")
        sql.AppendLine("")
        sql.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns one row per credit sale on the register, meaning Cd_TipoVenda between 10 and 19.
    ''' Notes and coupons are listed together. Column names come from the first branch, so for
    ''' coupon rows the No_Nota column holds No_CupomFiscal.
    ''' </summary>
    Friend Shared Function _vendasACreditoAnaliticoSQL() As String

        Dim sql As New StringBuilder

        ' Notes have no printer number or extra field. NULL and an empty string fill those
        ' positions so the union columns align with the coupon branch.
        sql.AppendLine("Select   NULL As No_Impressora, ")
        sql.AppendLine("         NotaSaida.No_Nota, ")
        sql.AppendLine("         NotaSaida.Dt_Emissao, ")
        sql.AppendLine("         Pessoa.Nm_Pessoa As Nm_Cliente,   ")
        sql.AppendLine("         NotaSaida.Cd_Veiculo,")
        sql.AppendLine("         NotaSaida.Nm_IdCliente,")
        sql.AppendLine("         NotaSaida.Vl_Total,")
        sql.AppendLine("         NotaSaida.Vl_TotalLiquido, ")
        sql.AppendLine("         NotaSaida.Cd_Caixa, ")
        sql.AppendLine("         TipoVenda.Ds_TipoVenda,")
        sql.AppendLine("         '' as Id_CampoExtraCF")
        sql.AppendLine("FROM     NotaSaida ")
        sql.AppendLine("         INNER JOIN TipoVenda ON TipoVenda.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria ")
        sql.AppendLine("		                     And TipoVenda.Cd_TipoVenda = NotaSaida.Cd_TipoVenda    ")
        ' The LEFT JOINs keep sales with no customer or no matching person, and those rows return
        ' a null Nm_Cliente. In this branch the note's Cd_Pessoa is matched against
        ' Cliente.Cd_Cliente.
        sql.AppendLine("         LEFT JOIN Cliente On NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria ")
        sql.AppendLine("                   And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente ")
        sql.AppendLine("         LEFT JOIN Pessoa On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And NotaSaida.Cd_TipoVenda BETWEEN 10 And 19")
        sql.AppendLine("         And NotaSaida.Cd_Operacao = 10")
        sql.AppendLine("         And NotaSaida.No_StatusNFe IN (0,1,4)")
        sql.AppendLine("")
        sql.AppendLine("UNION ALL")
        sql.AppendLine("")
        sql.AppendLine("SELECT   CupomFiscal.No_Impressora, ")
        sql.AppendLine("         CupomFiscal.No_CupomFiscal, ")
        sql.AppendLine("         CupomFiscal.Dt_Emissao, ")
        sql.AppendLine("         Pessoa.Nm_Pessoa As Nm_Cliente,   ")
        sql.AppendLine("         CupomFiscal.Cd_Veiculo,")
        sql.AppendLine("         CupomFiscal.Nm_IdCliente,")
        sql.AppendLine("         CupomFiscal.Vl_Total,")
        sql.AppendLine("         CupomFiscal.Vl_TotalLiquido, ")
        sql.AppendLine("         CupomFiscal.Cd_Caixa, ")
        sql.AppendLine("         TipoVenda.Ds_TipoVenda,")
        sql.AppendLine("         CupomFiscal.Id_CampoExtraCF")
        sql.AppendLine("FROM     CupomFiscal ")
        sql.AppendLine("         INNER JOIN TipoVenda ON TipoVenda.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria ")
        sql.AppendLine("		                     And TipoVenda.Cd_TipoVenda = CupomFiscal.Cd_TipoVenda    ")
        sql.AppendLine("         LEFT JOIN Cliente On CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria ")
        sql.AppendLine("                   And CupomFiscal.Cd_Cliente = Cliente.Cd_Cliente ")
        sql.AppendLine("         LEFT JOIN Pessoa On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("         And CupomFiscal.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And CupomFiscal.Cd_TipoVenda BETWEEN 10 And 19")
        ' Coupons are filtered by Ic_Excluido = 0, while notes are filtered by Cd_Operacao 10 and
        ' No_StatusNFe 0, 1 or 4.
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("        ")
        sql.AppendLine("ORDER BY NotaSaida.No_Nota,")
        sql.AppendLine("         NotaSaida.Dt_Emissao")
        sql.AppendLine("")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns fuel sales per nozzle, product and price for the register. Coupon items carry the
    ''' nozzle directly. Note items get it through their Abastecimento row, so note items without a
    ''' matching Abastecimento are dropped by the inner join. The result is not ordered.
    ''' </summary>
    Friend Shared Function _consultarVendaCaixaCombustiveisPorBicoSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ItemCupomFiscal.Cd_Bico,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       SUM(ItemCupomFiscal.Qt_Unidade) AS SomaDeQt_Unidade,")
        sql.AppendLine("       ItemCupomFiscal.Vl_UnitVenda,")
        sql.AppendLine("       ItemCupomFiscal.Vl_UnitTabela,")
        sql.AppendLine("       CupomFiscal.Cd_Caixa,")
        ' Unlike the product queries, the total multiplies the summed quantity by the unit price
        ' with no rounding. For example, 10.5 and 20.25 units at 5.899 give 30.75 × 5.899 =
        ' 181.39425.
        sql.AppendLine("       SUM(ItemCupomFiscal.Qt_Unidade) * ItemCupomFiscal.Vl_UnitVenda AS Vl_Total")
        sql.AppendLine("FROM   ItemCupomFiscal")
        sql.AppendLine("       INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                             AND ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("                             AND ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                             AND ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("       INNER JOIN Produto ON ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                         AND ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        ' The inner join to Bico drops coupon items whose Cd_Bico has no Bico row for the same
        ' user code.
        sql.AppendLine("       INNER JOIN Bico ON ItemCupomFiscal.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                      AND ItemCupomFiscal.Cd_Bico = Bico.Cd_Bico")
        sql.AppendLine("WHERE CupomFiscal.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("      And CupomFiscal.Cd_Caixa = @CdCaixa")
        sql.AppendLine("      And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("      And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("GROUP BY ItemCupomFiscal.Cd_Bico,")
        sql.AppendLine("          Produto.Nm_Produto,")
        sql.AppendLine("          ItemCupomFiscal.Vl_UnitVenda,")
        sql.AppendLine("          ItemCupomFiscal.Vl_UnitTabela,")
        sql.AppendLine("          CupomFiscal.Cd_Caixa")
        sql.AppendLine("UNION ALL")
        sql.AppendLine("SELECT Abastecimento.Cd_Bico,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       SUM(ItemNotaSaida.Qt_Unidade) AS SomaDeQt_Unidade,")
        sql.AppendLine("       ItemNotaSaida.Vl_UnitVenda,")
        sql.AppendLine("       ItemNotaSaida.Vl_UnitTabela,")
        sql.AppendLine("       NotaSaida.Cd_Caixa,")
        sql.AppendLine("       SUM(ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda AS Vl_Total")
        sql.AppendLine("FROM   ItemNotaSaida")
        sql.AppendLine("       INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                           And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                           And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("      INNER JOIN Produto ON ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                        AND ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        ' The nozzle in this branch comes from Abastecimento.Cd_Bico, and the result is grouped on
        ' it in the same way as the coupon branch's ItemCupomFiscal.Cd_Bico. This lets both
        ' branches report under one nozzle column.
        sql.AppendLine("      INNER JOIN Abastecimento ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                              AND ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("WHERE NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And NotaSaida.Cd_Caixa = @CdCaixa")
        ' Note items are counted only for notes with No_StatusNFe 0, 1 or 4 and Cd_Operacao 10.
        ' This matches the note filters used by the other summaries.
        sql.AppendLine("      And NotaSaida.No_StatusNFe IN (0,1,4)")
        sql.AppendLine("      And NotaSaida.Cd_Operacao = 10")
        sql.AppendLine("GROUP BY Abastecimento.Cd_Bico,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitVenda,")
        sql.AppendLine("         ItemNotaSaida.Vl_UnitTabela,")
        sql.AppendLine("         NotaSaida.Cd_Caixa")

        Return sql.ToString

    End Function

End Class
