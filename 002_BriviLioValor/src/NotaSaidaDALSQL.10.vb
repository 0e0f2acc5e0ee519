' Builds SQL Server command text in shared functions that only return strings; callers run the
' text and bind the named parameters it expects. The largest function returns one batch that
' audits a single caixa for one computer. The batch creates a temp table, runs a chain of checks
' that each insert readable divergence messages, resets some Abastecimento flags along the way,
' and ends by selecting the distinct messages. The other two return a note number only while that
' note can still take items, and the quantity of a product sold this month to a client's cost
' center.
Imports FirebirdSql.Data.FirebirdClient

Partial Class NotaSaidaDALSQL

    Friend Shared Function _validacaoCaixaSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' The temp table is dropped first so that a second run on the same session does not fail
        ' at CREATE TABLE.
        SQL.AppendLine("if object_id('tempdb..#ValidacaoCaixa') is not null")
        SQL.AppendLine("drop table #ValidacaoCaixa")
        SQL.AppendLine("")
        ' Every check below appends its messages here, so the final SELECT sees all of them
        ' together.
        SQL.AppendLine("CREATE Table #ValidacaoCaixa (Ds_Divergencia Varchar(1000))")
        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        ' DISTINCT gives one message per note even when it holds several pump-product items
        ' without an abastecimento code.
        SQL.AppendLine("SELECT   Distinct ")
        SQL.AppendLine("         'Nfce:' + Convert(Varchar,NotaSaida.No_Nota) + ' COM VENDA DE COMBUSTIVEL SEM CODIGO DO ABASTECIMENTO' As Ds_Divergencia")
        SQL.AppendLine("FROM     ItemNotaSaida")
        SQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                   And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        ' AppendLine ends the line before Append adds 104, so the literal starts the next line and
        ' the next fragment follows it. SQL treats the break as whitespace and reads "= 104 And
        ' ...". The other Append calls in this file join text in the same way.
        SQL.AppendLine("         And ItemNotaSaida.Cd_TipoNF = ").Append(104)
        SQL.AppendLine("         And Produto.Fl_VendBomba <> 0")
        SQL.AppendLine("         And ItemNotaSaida.Cd_Abastecimento IS NULL")
        ' The status set 0, 1, 4 recurs in most checks. The two checks that report cancelled or
        ' voided notes use NOT IN on the same set instead.
        SQL.AppendLine("         And NotaSaida.No_StatusNFe IN(0,1,4)")
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")

        SQL.AppendLine("")
        SQL.AppendLine("--Corrige abastecimento baixado que não esta nem em nota e nem em cupom")
        ' This UPDATE ... FROM form resets Ic_Baixado to 0 on positive-total, non-afericao
        ' abastecimentos of this caixa that no ItemNotaSaida or ItemCupomFiscal references. The
        ' LEFT JOINs with IS NULL pick exactly the unreferenced rows, and IsNull makes a NULL flag
        ' count as 0.
        SQL.AppendLine("UpDate  Abastecimento")
        SQL.AppendLine("SET     Ic_Baixado = 0")
        SQL.AppendLine("FROM    Abastecimento")
        SQL.AppendLine("        LEFT JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        SQL.AppendLine("        LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        SQL.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And Abastecimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("        And IsNull(Abastecimento.Ic_Baixado,0) = 1")
        SQL.AppendLine("        And IsNull(Abastecimento.Ic_Afericao,0) = 0")
        SQL.AppendLine("        And Abastecimento.Vl_Total > 0")
        SQL.AppendLine("        And ItemNotaSaida.Cd_Abastecimento Is NULL")
        SQL.AppendLine("        And ItemCupomFiscal.Cd_Abastecimento Is NULL")

        SQL.AppendLine("")
        ' The WHERE clause repeats the UPDATE's conditions. Style 103 prints the date as
        ' dd/mm/yyyy and 108 prints the time as hh:mi:ss, giving, for example, "ABASTECIMENTO:57
        ' DE:05/01/2024 14:30:00 BAIXADO SEM NOTA OU CUPOM FISCAL".
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        SQL.AppendLine("Select   'ABASTECIMENTO:' + Convert(Varchar,Abastecimento.Cd_Abastecimento) + ' ' +")
        SQL.AppendLine("         'DE:' + Convert(Varchar,Abastecimento.Dt_Termino,103) + ' ' + Convert(Varchar,Abastecimento.Dt_Termino,108) + ' ' +")
        SQL.AppendLine("         'BAIXADO SEM NOTA OU CUPOM FISCAL' As Ds_Divergencia")
        SQL.AppendLine("FROM     Abastecimento")
        SQL.AppendLine("         LEFT JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        SQL.AppendLine("         LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        SQL.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Abastecimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And IsNull(Abastecimento.Ic_Baixado,0) = 1")
        SQL.AppendLine("         And IsNull(Abastecimento.Ic_Afericao,0) = 0")
        SQL.AppendLine("         And Abastecimento.Vl_Total > 0")
        SQL.AppendLine("         And ItemNotaSaida.Cd_Abastecimento IS NULL")
        SQL.AppendLine("         And ItemCupomFiscal.Cd_Abastecimento IS NULL")
        SQL.AppendLine("ORDER BY Abastecimento.Dt_Termino")

        SQL.AppendLine("")
        ' Reports abastecimentos still linked through an item to an NFC-e of type 104 whose status
        ' falls outside 0, 1, 4. An abastecimento on two items of the same note produces two
        ' identical messages, which the final DISTINCT merges.
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        SQL.AppendLine("SELECT   'ABASTECIMENTO:' + Convert(Varchar,Abastecimento.Cd_Abastecimento) + ' ' +")
        SQL.AppendLine("         'DE:' + Convert(Varchar,Abastecimento.Dt_Termino,103) + ' ' + Convert(Varchar,Abastecimento.Dt_Termino,108) + ' ' +")
        SQL.AppendLine("         'BAIXADO EM Nfce:' + Convert(Varchar,NotaSaida.No_Nota) + ' CANCELADA OU INUTILIZADA' As Ds_Divergencia")
        SQL.AppendLine("FROM     ItemNotaSaida")
        SQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("         INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And ItemNotaSaida.Cd_TipoNF = ").Append(104)
        SQL.AppendLine("         And NotaSaida.No_StatusNFe NOT IN(0,1,4)")
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")

        SQL.AppendLine("")
        ' Lists every receipt link that still points at a type-104 note whose status falls outside
        ' the set. Each RecebimentoNotaSaida row gives one message.
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        SQL.AppendLine("SELECT   'Nfce:' + Convert(Varchar,RecebimentoNotaSaida.No_Nota) + ' FOI CANCELADA OU INUTILIZADA MAS ESTÁ RELACIONADA AO RECEBIMENTO:' + Convert(Varchar,RecebimentoNotaSaida.No_Recebimento) As Ds_Divergencia")
        SQL.AppendLine("FROM     NotaSaida")
        SQL.AppendLine("         INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                    And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And NotaSaida.Cd_TipoNF = ").Append(104)
        SQL.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (0,1,4)")
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")

        SQL.AppendLine("")
        ' Looks for receipts of this caixa with Tp_DocDebito 20 that are not suprimentos and have
        ' no matching cupom, note or abastecimento. Each LEFT JOIN with an IS NULL test expresses
        ' one missing link.
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        SQL.AppendLine("SELECT   'O RECEBIMENTO:' + Convert(Varchar,Recebimento.No_Recebimento) + ' NAO ESTÁ RELACIONADO A NFce OU CF' As Ds_Divergencia")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("         LEFT JOIN RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        SQL.AppendLine("         LEFT JOIN CupomFiscal       On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        SQL.AppendLine("                                     And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("                                     And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("         LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        SQL.AppendLine("         LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        SQL.AppendLine("         And CupomFiscal.No_CupomFiscal Is Null")
        SQL.AppendLine("         And Abastecimento.No_Recebimento IS NULL")
        SQL.AppendLine("         And Recebimento.Ic_Suprimento = 0")
        SQL.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        SQL.AppendLine("         And NotaSaida.No_Nota IS NULL")
        SQL.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")
        ' These two filters test columns of the LEFT-joined NotaSaida row, so they compare against
        ' whatever that join produced for the receipt.
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")

        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        ' Counts the note items that reference the same abastecimento. An abastecimento on three
        ' valid NFC-e items yields "ABASTECIMENTO: 57 FOI BAIXADO 3 VEZES".
        SQL.AppendLine("SELECT   'ABASTECIMENTO: ' + Convert(Varchar,Abastecimento.Cd_Abastecimento) + ' FOI BAIXADO ' + Convert(Varchar,Count(1)) + ' VEZES'  As Ds_Divergencia")
        SQL.AppendLine("FROM     Abastecimento")
        SQL.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        SQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        SQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        SQL.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        SQL.AppendLine("         And Abastecimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")
        ' The group also keys on the caixa's employee name, opening date and sequence. Items found
        ' under different caixa rows are therefore counted in separate groups, and only a group
        ' above 1 is reported.
        SQL.AppendLine("GROUP BY Pessoa.Nm_Pessoa,")
        SQL.AppendLine("         Caixa.Dt_Abertura,")
        SQL.AppendLine("         Caixa.No_Sequencial,")
        SQL.AppendLine("         Abastecimento.Cd_Abastecimento,")
        SQL.AppendLine("         Abastecimento.Vl_Total")
        SQL.AppendLine("HAVING   Count(1) > 1")

        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        ' Compares each qualifying note's Vl_TotalLiquido with the sum of its linked receipts. For
        ' example, a total of 100.00 with receipts of 60.00 and 30.00 reports "FOI LANCADO:90.00".
        ' The inner joins keep a note with no receipts at all out of this check.
        SQL.AppendLine("SELECT   'PARA NOTA: ' + Convert(Varchar,NotaSaida.No_Nota) + ' NO VALOR DE: ' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ' FOI LANCADO:' + Convert(Varchar,Sum(Recebimento.Vl_Recebimento)) + ' EM RECEBIMENTOS.' As Ds_Divergencia")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("         INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                    And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SQL.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        ' The filters on Cd_Operacao 10 and Cd_TipoVenda above 20 narrow the check to those note
        ' kinds only.
        SQL.AppendLine("         And NotaSaida.Cd_Operacao = 10")
        SQL.AppendLine("         And NotaSaida.Cd_TipoVenda > 20")
        SQL.AppendLine("         And NotaSaida.Cd_TipoNF = ").Append(104)
        SQL.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")
        SQL.AppendLine("GROUP BY NotaSaida.Cd_TipoNF,")
        SQL.AppendLine("         NotaSaida.No_Nota,")
        SQL.AppendLine("         NotaSaida.Vl_TotalLiquido")
        ' The comparison is exact, with no tolerance, unlike the item-sum check that follows.
        SQL.AppendLine("Having   NotaSaida.Vl_TotalLiquido <> Sum(Recebimento.Vl_Recebimento)")

        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #ValidacaoCaixa")
        ' Each item is rounded to cents after multiplying. The quantity is first converted to
        ' Decimal(18,10) so the product keeps its fractional digits. The message converts the sum
        ' to Money before turning it into text.
        SQL.AppendLine("SELECT   'A NOTA FISCAL:' + Convert(Varchar,NotaSaida.No_Nota) + ', NO VALOR DE:' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ', SOMA DOS ITENS:' + Convert(Varchar,Convert(Money,Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2)))) As Ds_Divergencia")
        SQL.AppendLine("FROM     NotaSaida")
        SQL.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("	                And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("		  		    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaSaida.Cd_TipoNF = ").Append(104)
        SQL.AppendLine("         And NotaSaida.No_StatusNFe IN (0,1,4)")
        SQL.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And NotaSaida.Ds_SerieComputador = @DsSerieComputado")
        SQL.AppendLine("         And NotaSaida.Nm_Computador = @NmComputador")
        SQL.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("	     NotaSaida.Cd_TipoNF,")
        SQL.AppendLine("	     NotaSaida.No_Nota,")
        SQL.AppendLine("	     NotaSaida.Vl_TotalLiquido")
        ' Only a gap above one cent counts. For example, 2.5 × 3.999 = 9.9975 rounds to 10.00;
        ' against a total of 9.98 the gap is 0.02 and is reported, while a total of 9.99 would not
        ' be.
        SQL.AppendLine("HAVING   Abs(NotaSaida.Vl_TotalLiquido - Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2))) > 0.01")

        SQL.AppendLine("")
        ' Concatenating a NULL column, such as a missing Dt_Termino, makes the whole message NULL
        ' under SQL Server's default null concatenation, so the IS NOT NULL filter drops such
        ' rows. DISTINCT merges repeated messages from different checks.
        SQL.AppendLine("SELECT   Distinct ")
        SQL.AppendLine("         Ds_Divergencia")
        SQL.AppendLine("FROM     #ValidacaoCaixa")
        SQL.AppendLine("WHERE    Ds_Divergencia IS NOT NULL")

        Return SQL.ToString()

    End Function

    Friend Shared Function _verificaSePodeIncluirItemNaNotaSQL() As String


        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Select No_Nota")
        SQL.AppendLine("From   NotaSaida")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_TipoNF =@CdTipoNF")
        SQL.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        ' The parentheses keep the OR between the two andamento values from escaping the
        ' surrounding ANDs. Without them, any note with andamento 1 would match regardless of key,
        ' status or XML.
        SQL.AppendLine("       And (NotaSaida.No_AndamentoVenda =").Append(0)
        SQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(1).Append(")")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe = ").Append(0)
        ' A note counts only while Ds_XML is still NULL; once XML is stored, the query returns no
        ' row for it.
        SQL.AppendLine("       And Ds_XML Is NULL")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarQtVendidaPorCentroDeCustoSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' IsNull turns the SUM over no rows, which SQL returns as NULL, into 0. The caller
        ' therefore always gets one numeric row.
        SQL.AppendLine("SELECT IsNull(Sum(ItemNotaSaida.Qt_Unidade),0) As Qt_Vendido")
        SQL.AppendLine("FROM   NotaSaida")
        SQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' The inner join on Veiculo means notes with no vehicle, or whose vehicle row is absent,
        ' never count toward the cost center.
        SQL.AppendLine("       INNER JOIN Veiculo ON Veiculo.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Veiculo.Cd_Veiculo = NotaSaida.Cd_Veiculo")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_Pessoa = @CdCliente")
        SQL.AppendLine("       And Veiculo.Cd_CentroDeCustoCliente = @CdCentroDeCustoCliente")
        SQL.AppendLine("       And ItemNotaSaida.Cd_Produto = @CdProduto")
        SQL.AppendLine("       And NotaSaida.Cd_TipoVenda Between 11 And 19")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe In(0,1,4)")
        ' The window is the calendar month and year of the database server's current date, so the
        ' total restarts at the beginning of each month rather than covering the last 30 days.
        SQL.AppendLine("       And Month(NotaSaida.Dt_Emissao) = Month(GetDate())")
        SQL.AppendLine("       And Year(NotaSaida.Dt_Emissao) = Year(GetDate())")

        Return SQL.ToString()

    End Function

End Class
