' Builds T-SQL batch text for checking one Caixa row and returns it as a string without executing
' anything, so the caller must run it with @CdPessoaUsuaria and @CdCaixa bound as command
' parameters. _erroTotalizacaoDoCaixaSQL recomputes each stored Caixa total from the CupomFiscal,
' NotaSaida, Recebimento, Sangria, Vale, Abastecimento and DivergenciaCaixa tables into the temp
' table #ConferenciaCaixa. It then selects that row only when some recomputed column differs from
' its stored counterpart. _diferencaLancamentoCaixaGeralSQL instead yields a single Vl_Diferenca
' comparing Sangria or Recebimento amounts with the LanCaixaGeral postings for the same box. Both
' methods take the same mode argument, where the value 2 switches to different source tables, and
' both scripts end by dropping #ConferenciaCaixa if it exists.
Partial Class CaixaDALSQL

    ''' <summary>
    ''' Retorna o script SQL para validar o total dos lançamentos dentro do caixa.
    ''' </summary>
    Friend Shared Function _erroTotalizacaoDoCaixaSQL(ByVal CdPessoaUsuaria As Integer,
                                                      ByVal CdCaixa As Integer,
                                                      ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As String
        ' Efetua a verificação se os valores estão diferentes
        Dim sql As New System.Text.StringBuilder()


        ' The CdPessoaUsuaria and CdCaixa arguments are never written into the text; the script
        ' refers only to @CdPessoaUsuaria and @CdCaixa, and only the mode argument changes the
        ' generated SQL.
        With sql
            ' SELECT ... INTO fails if #ConferenciaCaixa already exists in the session, for
            ' example after an earlier run on the same connection stopped before its final drop,
            ' so the table is dropped first.
            .AppendLine("IF OBJECT_ID('tempdb..#ConferenciaCaixa') IS NOT NULL")
            .AppendLine("DROP TABLE #ConferenciaCaixa")
            .AppendLine("")
            ' Each item is rounded to two places before summing, so the recomputed total matches a
            ' per-item rounded stored value; for example, 1.5 units at 3.333 gives 4.9995, which
            ' is counted as 5.00.
            .AppendLine("SELECT IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 2 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
            .AppendLine("                                      Else 0")
            .AppendLine("                                 End),0) ")
            .AppendLine("               FROM   ItemCupomFiscal")
            .AppendLine("                      INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
            .AppendLine("                                             And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
            .AppendLine("                                             And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
            ' With the LEFT JOIN, an item whose product row is missing has a NULL No_Tipo, so
            ' every CASE in this script falls to Else 0 and the item counts in no category.
            .AppendLine("                      LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
            .AppendLine("               WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
            ' The inner IsNull turns a Sum over no rows into 0, so adding the CupomFiscal part to
            ' the NotaSaida part never produces NULL (NULL + x is NULL in SQL).
            .AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0),0) +")

            .AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 2 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            .AppendLine("                                      Else 0")
            .AppendLine("                                 End),0) ")
            .AppendLine("               FROM   ItemNotaSaida")
            .AppendLine("                      INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            .AppendLine("                                 And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            .AppendLine("                                 And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            .AppendLine("                      LEFT JOIN  Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
            .AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And NotaSaida.Ic_Cancelada = 0")
            ' Only NotaSaida rows not cancelled and with No_StatusNFe 0, 1 or 4 count here; this
            ' part has no Cd_Operacao or Cd_TipoNF filter, unlike the fuel and product parts
            ' below.
            .AppendLine("                      And NotaSaida.No_StatusNFe In (0,1,4)),0) As Vl_TotServicos2,")
            .AppendLine("       Caixa.Vl_TotServicos,")

            ' Vl_TotCombustiveisVend2 takes No_Tipo 1 items with a nonzero Fl_VendBomba, while
            ' Vl_TotProdutosVend2 takes items with Fl_VendBomba = 0, so each item goes into at
            ' most one of the two.
            .AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba <> 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
            .AppendLine("                                       Else 0")
            .AppendLine("                                  End),0)")
            .AppendLine("                FROM  ItemCupomFiscal")
            .AppendLine("                      INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            .AppendLine("                                 And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
            .AppendLine("                                 And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
            .AppendLine("                                 And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
            .AppendLine("                      LEFT JOIN  Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            .AppendLine("                                 And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
            .AppendLine("                WHERE CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
            .AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0),0) +")
            .AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba <> 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            .AppendLine("                                       Else 0")
            .AppendLine("                                  End),0)")
            .AppendLine("               FROM   ItemNotaSaida")
            .AppendLine("                      INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            .AppendLine("                                 And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            .AppendLine("                                 And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            .AppendLine("                      LEFT JOIN  Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            .AppendLine("                                 And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
            .AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
            ' Unlike the services part, the NotaSaida side of this total is also limited to
            ' Cd_Operacao = 10.
            .AppendLine("                      And NotaSaida.Cd_Operacao = 10 -- Venda Comercializacao")
            .AppendLine("                      And NotaSaida.Ic_Cancelada = 0")
            .AppendLine("                      And NotaSaida.No_StatusNFe IN (0,1,4)),0) As Vl_TotCombustiveisVend2,")
            .AppendLine("       Caixa.Vl_TotCombustiveisVend,")
            .AppendLine("       -- Valor dos produtos vendidos")
            ' The CupomFiscal side of the product total requires No_Tipo = 1, whereas the
            ' NotaSaida side below accepts any No_Tipo other than 2.
            .AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba = 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
            .AppendLine("                                       Else 0")
            .AppendLine("                                 End),0)")
            .AppendLine("               FROM   ItemCupomFiscal")
            .AppendLine("                      INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
            .AppendLine("                                             And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
            .AppendLine("                                             And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
            .AppendLine("                      LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
            .AppendLine("               WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
            .AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0),0) +")

            .AppendLine("       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo <> 2 And Produto.Fl_VendBomba = 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            .AppendLine("                                       Else 0")
            .AppendLine("                                 End),0)")
            .AppendLine("               FROM   ItemNotaSaida")
            .AppendLine("                      INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            .AppendLine("                                             And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
            .AppendLine("                      LEFT JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            .AppendLine("                                             And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
            .AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
            ' The NotaSaida side of the product total counts only Cd_TipoNF 104 and 105.
            .AppendLine("                      And NotaSaida.Cd_TipoNF In (104,105)")
            .AppendLine("                      And NotaSaida.Ic_Cancelada = 0")
            .AppendLine("                      And NotaSaida.No_StatusNFe IN(0,1,4)),0) As Vl_TotProdutosVend2,")
            .AppendLine("       Caixa.Vl_TotProdutosVend,")

            ' Vl_DescontoCF2 is returned with the rest of the row, but it has no stored Caixa
            ' column beside it and is not part of the mismatch test.
            .AppendLine("       IsNull((SELECT Sum(Vl_DescontoCF) ")
            .AppendLine("               FROM   CupomFiscal")
            .AppendLine("               WHERE  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And Ic_Excluido = 0),0) As Vl_DescontoCF2,")

            .AppendLine("       IsNull((SELECT Sum(Vl_Recebimento)")
            .AppendLine("               FROM   Recebimento")
            .AppendLine("               WHERE  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
            ' Only Recebimento rows with a nonzero Ic_Suprimento make up the recomputed
            ' Vl_Suprimento.
            .AppendLine("                      And Ic_Suprimento <> 0),0) As Vl_Suprimento2,")

            .AppendLine("       Caixa.Vl_Suprimento,")
            .AppendLine("       IsNull((SELECT Sum(Vl_Recebimento) ")
            .AppendLine("               FROM   Recebimento")
            .AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
            ' Vl_TotContasRec2 sums only Recebimento rows whose Tp_DocDebito is 10.
            .AppendLine("                      And Tp_DocDebito = 10),0) As Vl_TotContasRec2,")
            .AppendLine("       Caixa.Vl_TotContasRec,")

            ' In mode 2, Recebimento rows with Cd_TipoRecebimento 5 are replaced by the Sangria
            ' rows of that type; with receipts of 100 (type 5) and 50 (type 3) and a type 5
            ' Sangria of 80, mode 2 gives 50 + 80 = 130, while any other mode gives 150.
            If (NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2) Then
                .AppendLine("       IsNull((SELECT Sum(Vl_Recebimento)")
                .AppendLine("               FROM   Recebimento")
                .AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
                .AppendLine("                      And Cd_TipoRecebimento <> 5),0) +")
                .AppendLine("       IsNull((SELECT Sum(Sangria.Vl_Sangria)")
                .AppendLine("               FROM   Sangria")
                .AppendLine("               WHERE  Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                      And Sangria.Cd_TipoRecebimento = 5")
                .AppendLine("                      And Sangria.Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_Recebimentos2,")
            Else
                ' Any mode other than 2, including 0 or an unknown value, sums every Recebimento
                ' of the box regardless of type.
                .AppendLine("       IsNull((SELECT Sum(Vl_Recebimento)")
                .AppendLine("               FROM   Recebimento")
                .AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_Recebimentos2,")
            End If
            .AppendLine("       Caixa.Vl_Recebimentos,")
            ' Vale, like Recebimento, has no filter on an exclusion flag, so every Vale row of the
            ' box counts.
            .AppendLine("       IsNull((SELECT SUM(Vl_Vale) ")
            .AppendLine("               FROM   Vale")
            .AppendLine("               WHERE  Vale.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_Vales2,")

            .AppendLine("       Caixa.Vl_Vales,")
            .AppendLine("       IsNull((SELECT Sum(Vl_TotalLiquido)")
            .AppendLine("               FROM   CupomFiscal ")
            .AppendLine("               WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
            ' BETWEEN is inclusive, so Cd_TipoVenda values 10 through 20 count as credit sales in
            ' both CupomFiscal and NotaSaida.
            .AppendLine("                      And Cd_TipoVenda BETWEEN 10 And 20 ")
            .AppendLine("                      And Ic_Excluido = 0),0) +")
            .AppendLine("       IsNull((SELECT Sum(Vl_TotalLiquido)")
            .AppendLine("               FROM   NotaSaida")
            .AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And Cd_TipoVenda BETWEEN 10 And 20 ")
            .AppendLine("                      And NotaSaida.No_StatusNFe IN (0,1,4)),0) As Vl_VendaCredito2,")
            .AppendLine("       Caixa.Vl_VendaCredito,")
            ' Only Abastecimento rows with Ic_Baixado = 0 make up the pending total.
            .AppendLine("       IsNull((SELECT Sum(Abastecimento.Vl_Total) ")
            .AppendLine("               FROM   Abastecimento ")
            .AppendLine("               WHERE  Abastecimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            .AppendLine("                      And Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And Abastecimento.Ic_Baixado = 0),0) As Vl_AbastecimentosPendentes2,")
            .AppendLine("       Caixa.Vl_AbastecimentosPendentes,")

            ' DivergenciaCaixa is matched on Cd_Caixa alone; No_NaturezaDivergencia 2 feeds
            ' Vl_OutrosDebitos2, and 1 feeds Vl_OutrosCreditos2 below.
            .AppendLine("       IsNull((SELECT Sum(Vl_Divergencia) ")
            .AppendLine("               FROM   DivergenciaCaixa")
            .AppendLine("                      INNER JOIN TipoDivergenciaCaixa On DivergenciaCaixa.Cd_TipoDivergenciaCaixa = TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa")
            .AppendLine("               WHERE  DivergenciaCaixa.Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And TipoDivergenciaCaixa.No_NaturezaDivergencia = 2),0) As Vl_OutrosDebitos2,")

            .AppendLine("       Caixa.Vl_OutrosDebitos,")

            .AppendLine("       IsNull((SELECT Sum(DivergenciaCaixa.Vl_Divergencia) As SomaDeVl_Divergencia2")
            .AppendLine("               FROM   DivergenciaCaixa")
            .AppendLine("                      INNER JOIN TipoDivergenciaCaixa On DivergenciaCaixa.Cd_TipoDivergenciaCaixa = TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa")
            .AppendLine("               WHERE  Cd_Caixa = Caixa.Cd_Caixa")
            .AppendLine("                      And TipoDivergenciaCaixa.No_NaturezaDivergencia = 1),0) As Vl_OutrosCreditos2,")
            .AppendLine("       Caixa.Vl_OutrosCreditos")
            ' SELECT ... INTO creates #ConferenciaCaixa with one column per alias, so the
            ' recomputed and stored values sit side by side for the comparison that follows.
            .AppendLine("INTO   #ConferenciaCaixa")
            .AppendLine("FROM   Caixa")
            ' The INNER JOIN to Pessoa means a Caixa whose Cd_Funcionario has no Pessoa row
            ' produces no row at all, which gives the same empty result as a box whose totals all
            ' match.
            .AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
            .AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            .AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
            .AppendLine("")
            ' The result set holds the single Caixa row when any pair differs, and is empty
            ' otherwise, so a caller can treat any returned row as a totals error.
            .AppendLine("SELECT *")
            .AppendLine("FROM   #ConferenciaCaixa")
            ' Both sides are converted to money, which keeps four decimal places, so the
            ' comparison runs on values rounded to that scale rather than on the raw sums.
            .AppendLine("WHERE  Convert(Money,Vl_TotServicos2)                <> Convert(Money,Vl_TotServicos)")
            .AppendLine("       Or Convert(Money,Vl_TotCombustiveisVend2)     <> Convert(Money,Vl_TotCombustiveisVend)")
            .AppendLine("       Or Convert(Money,Vl_TotProdutosVend2)         <> Convert(Money,Vl_TotProdutosVend)")
            .AppendLine("       Or Convert(Money,Vl_Suprimento2)              <> Convert(Money,Vl_Suprimento)")
            .AppendLine("       Or Convert(money,Vl_TotContasRec2)            <> Convert(Money,Vl_TotContasRec)")
            .AppendLine("       Or Convert(money,Vl_Recebimentos2)            <> Convert(Money,Vl_Recebimentos)")
            .AppendLine("       Or Convert(money,Vl_Vales2)                   <> Convert(Money,Vl_Vales)")
            .AppendLine("       Or Convert(money,Vl_VendaCredito2)            <> Convert(Money,Vl_VendaCredito)")
            .AppendLine("       Or Convert(money,Vl_AbastecimentosPendentes2) <> Convert(Money,Vl_AbastecimentosPendentes)")
            .AppendLine("       Or Convert(money,Vl_OutrosDebitos2)           <> Convert(Money,Vl_OutrosDebitos)")
            .AppendLine("       Or Convert(money,Vl_OutrosCreditos2)          <> Convert(Money,Vl_OutrosCreditos)")
            .AppendLine("")
            ' Drops the temp table at the end so the session does not keep it after the check.
            .AppendLine("IF OBJECT_ID('tempdb..#ConferenciaCaixa') IS NOT NULL")
            .AppendLine("DROP TABLE #ConferenciaCaixa")
            .AppendLine("")
        End With

        ' The text is returned unexecuted; running the batch and binding its parameters is the
        ' caller's job.
        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Retorna a diferença entre o total de dinheiro lançado e o total de lançamentos lançados.
    ''' </summary>
    Friend Shared Function _diferencaLancamentoCaixaGeralSQL(ByVal CdPessoaUsuaria As Integer,
                                                         ByVal CdCaixa As Integer,
                                                         ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As String
        Dim sql As New System.Text.StringBuilder()

        With sql
            ' Both branches return one Vl_Diferenca column for the box and only when
            ' Caixa.Cd_Situacao is 4; otherwise the result is empty.
            If NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then
                ' Each Sangria counts at Vl_ConferenciaDeSangria when that is set and at
                ' Vl_Sangria otherwise, limited to Cd_TipoSangria 1 or 3 with Cd_TipoRecebimento
                ' 5.
                .AppendLine("SELECT   (SELECT   IsNull(Sum(IsNull(Sangria.Vl_ConferenciaDeSangria,Sangria.Vl_Sangria)),0)")
                .AppendLine("          FROM     Sangria")
                .AppendLine("          WHERE    Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                   And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
                .AppendLine("                   And Sangria.Cd_TipoSangria IN (1,3)")
                .AppendLine("                   And Sangria.Cd_TipoRecebimento = 5) +")
                ' SangriaNaoRegistrada rows with the same type filters are added to the Sangria
                ' total.
                .AppendLine("         (SELECT  IsNull(Sum(SangriaNaoRegistrada.Vl_Sangria),0)")
                .AppendLine("          FROM    SangriaNaoRegistrada")
                .AppendLine("          WHERE   SangriaNaoRegistrada.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                  And SangriaNaoRegistrada.Cd_Caixa = Caixa.Cd_Caixa")
                .AppendLine("                  And SangriaNaoRegistrada.Cd_TipoRecebimento = 5")
                .AppendLine("                  And SangriaNaoRegistrada.Cd_TipoSangria IN (1,3)) -")
                .AppendLine("         (SELECT   IsNull(Sum(LanCaixaGeral.Vl_Lancamento),0)")
                .AppendLine("          FROM     LanCaixaGeral")
                ' The LEFT JOIN with the IS NULL test below keeps only LanCaixaGeral postings that
                ' no Recebimento refers to; with Sangria of 210 conferred at 200, unregistered
                ' Sangria of 30 and unlinked postings of 220, Vl_Diferenca is 200 + 30 - 220 = 10.
                .AppendLine("                   LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
                .AppendLine("                             And Recebimento.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
                .AppendLine("          WHERE    LanCaixaGeral.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                   And LanCaixaGeral.Cd_Caixa = Caixa.Cd_Caixa")
                .AppendLine("                   And Recebimento.No_LancamentoCaixaGeral IS NULL) As Vl_Diferenca")
                .AppendLine("FROM     Caixa")
                .AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
                .AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                .AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
                .AppendLine("         And Caixa.Cd_Situacao = 4")
            Else
                .AppendLine("")
                ' In other modes, the Cd_TipoRecebimento 5 receipts are adjusted by the box's own
                ' Vl_SobraSangria and Vl_FaltaSangria and then reduced by the postings with
                ' No_SequenciaLancamentoCaixa 1 or 3; for example, 500 + 5 - 2 - 503 = 0.
                .AppendLine("SELECT   (SELECT   IsNull(Sum(Recebimento.Vl_Recebimento),0)")
                .AppendLine("          FROM     Recebimento")
                .AppendLine("          WHERE    Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                   And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
                ' These two Caixa columns are not wrapped in IsNull, so if either one is NULL the
                ' whole Vl_Diferenca is NULL.
                .AppendLine("                   And Recebimento.Cd_TipoRecebimento = 5) + Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria -")
                .AppendLine("         (SELECT   IsNull(Sum(LanCaixaGeral.Vl_Lancamento),0)")
                .AppendLine("          FROM     LanCaixaGeral")
                .AppendLine("          WHERE    LanCaixaGeral.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
                .AppendLine("                   And LanCaixaGeral.Cd_Caixa = Caixa.Cd_Caixa")
                .AppendLine("                   And LanCaixaGeral.No_SequenciaLancamentoCaixa IN(1,3)) As Vl_Diferenca")
                .AppendLine("FROM     Caixa")
                .AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
                .AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                .AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
                .AppendLine("         And Caixa.Cd_Situacao = 4")

            End If

            ' The same conditional drop of #ConferenciaCaixa ends this batch too, so running it
            ' removes that table from the session if it is still there.
            .AppendLine("")
            .AppendLine("IF OBJECT_ID('tempdb..#ConferenciaCaixa') IS NOT NULL")
            .AppendLine("DROP TABLE #ConferenciaCaixa")

        End With

        ' As with the check script, the caller must bind @CdPessoaUsuaria and @CdCaixa when
        ' executing this text.
        Return sql.ToString()
    End Function


End Class
