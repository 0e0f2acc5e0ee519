' Builds T-SQL batch text for reconciling one cash register (Caixa): receipts (Recebimento) are
' linked to outgoing notes, checked, corrected or removed according to their TEF transactions,
' fueling records (Abastecimento) and fiscal coupons. Each function only returns a string, and the
' caller must bind @CdPessoaUsuaria and @CdCaixa for every batch except the last-opening-date
' query, which takes no parameters. Multi-step batches pass intermediate rows through # temp
' tables that they create and drop themselves, so those tables live only on the connection that
' runs the batch. The functions share no state, and nothing here fixes an order for calling them.
Imports System.Text

Partial Friend Class CaixaDALSQL

    ''' <summary>
    ''' Links outstanding fueling receipts to their note and then offsets each one with a new
    ''' negative receipt linked to the same note. Example: one qualifying fueling receipt of 50 on
    ''' note N gives the link (N, original receipt), a new type-5 receipt of -50, and the link (N,
    ''' new receipt), so the note's linked total gains 50 and then loses 50.
    ''' </summary>
    Friend Shared Function _ajustarRecebimentoNaoVinculadoNotaSaidaSQL() As String
        Dim sql As New StringBuilder

        ' Dropping first lets the batch run again on a connection that still holds the table from
        ' an earlier run, where SELECT INTO would otherwise fail because the object already
        ' exists.
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoNaoVinculado') IS NOT NULL")
        sql.AppendLine("        DROP TABLE #RecebimentoNaoVinculado")

        sql.AppendLine("")
        sql.AppendLine("DECLARE @No_NovoRecebimento As Integer        ")
        sql.AppendLine("DECLARE @No_Sequencial As Integer, @No_BD As Varchar(30)")
        sql.AppendLine("")

        ' The snapshot is required because the first INSERT below creates the very links this
        ' query filters on, so running the query again afterwards would return no rows for the
        ' offsetting steps.
        sql.AppendLine("SELECT ItemNotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       ItemNotaSaida.Cd_TipoNF,")
        sql.AppendLine("       ItemNotaSaida.No_Nota,")
        sql.AppendLine("	   Abastecimento.No_Recebimento,")
        sql.AppendLine("       Recebimento.Vl_Recebimento,")
        sql.AppendLine("	   NotaSaida.Cd_Caixa")
        sql.AppendLine("INTO   #RecebimentoNaoVinculado")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("        	              And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF   = ItemNotaSaida.Cd_TipoNF ")
        sql.AppendLine("				  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota ")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("        	                  And Recebimento.No_Recebimento = Abastecimento.No_Recebimento")
        ' LEFT JOIN together with the IS NULL test on its key keeps only receipts that appear in
        ' no RecebimentoNotaSaida row at all.
        sql.AppendLine("       LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("        	              And RecebimentoNotaSaida.No_Recebimento = Abastecimento.No_Recebimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("               And NotaSaida.Cd_Caixa = @CdCaixa")
        ' A NULL Ic_Baixado fails the <> 0 test, so only rows explicitly flagged nonzero qualify.
        sql.AppendLine("        	   And Abastecimento.Ic_Baixado <> 0")
        sql.AppendLine("               And Abastecimento.No_Recebimento IS NOT NULL")
        sql.AppendLine("        	   And RecebimentoNotaSaida.No_Recebimento IS NULL")
        sql.AppendLine("")
        ' Links each original fueling receipt to the note of the item that used the fueling
        ' record.
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria,")
        sql.AppendLine("       Cd_TipoNF,")
        sql.AppendLine("       No_Nota,")
        sql.AppendLine("       No_Recebimento")
        sql.AppendLine("FROM   #RecebimentoNaoVinculado")


        sql.AppendLine("")
        ' Each new receipt number is a sequence value, one per row counting up from the current
        ' one, followed by the digits of Parametro.No_BD,
        ' read as an integer: sequence 1234 and No_BD 7 give 12347. The combined digits must fit
        ' an integer. Parametro and the 'No_Recebimento' row of SequenciadorGeral must yield
        ' exactly one row. More than one makes the SET fail, and none leaves the number NULL.
        sql.AppendLine("set @No_Sequencial = (Select SequenciadorGeral.No_Sequencial FROM    SequenciadorGeral, Parametro WHERE  Nm_Atributo = 'No_Recebimento')")
        ' No_BD is kept as Varchar so that the + on the sequence string concatenates digits
        ' instead of adding numbers.
        sql.AppendLine("set @No_BD = (Select Convert(Varchar,Parametro.No_BD) FROM    SequenciadorGeral, Parametro WHERE  Nm_Atributo = 'No_Recebimento')")
        sql.AppendLine("")

        ' The new receipts always get Tp_DocDebito 20 and Cd_TipoRecebimento 5, server time for
        ' both dates, the source register, and the negated source amount in both value columns.
        sql.AppendLine("INSERT INTO Recebimento(Cd_PessoaUsuaria,No_Recebimento,Tp_DocDebito,Cd_TipoRecebimento,Dt_Recebimento,Vl_Recebimento,Vl_Amortizacao,Dt_Lancamento,Cd_Caixa)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria,")
        ' Subtracting 1 makes the first row use @No_Sequencial itself. With sequence 1234 and
        ' three rows, the numbers are built from 1234, 1235 and 1236.
        sql.AppendLine("        Convert(integer, Convert(Varchar, @No_Sequencial + ROW_NUMBER() OVER (ORDER BY Cd_PessoaUsuaria, No_Recebimento, Cd_TipoNF, No_Nota) - 1) + @No_BD) As No_Recebimento,")
        sql.AppendLine("        20 As Tp_DocDebito,")
        sql.AppendLine("        5 As Cd_TipoRecebimento,")
        ' GetDate is the database server clock, not the client's.
        sql.AppendLine("		GetDate() As Dt_Recebimento,")
        sql.AppendLine("		Vl_Recebimento * -1 As Vl_Recebimento,")
        sql.AppendLine("		Vl_Recebimento * -1 As Vl_Amortizacao,")
        sql.AppendLine("		GetDate() As Dt_Lancamento,")
        sql.AppendLine("		Cd_Caixa")
        sql.AppendLine("FROM   #RecebimentoNaoVinculado")

        sql.AppendLine("")
        ' Advances the sequence by the number of numbers consumed, so with three rows 1234 becomes
        ' 1237 and the next run starts there. With zero rows the counter stays as it is.
        sql.AppendLine("UPDATE SequenciadorGeral SET    No_Sequencial = No_Sequencial + (SELECT COUNT(*) FROM #RecebimentoNaoVinculado) WHERE  Nm_Atributo = 'No_Recebimento'")
        sql.AppendLine("")

        ' This must keep the same ORDER BY and number formula as the receipt INSERT above, so that
        ' each note link receives exactly the number given to the matching new receipt. Changing
        ' one without the other links notes to the wrong receipts.
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria,")
        sql.AppendLine("       Cd_TipoNF,")
        sql.AppendLine("       No_Nota,")
        sql.AppendLine("       Convert(integer, Convert(Varchar, @No_Sequencial + ROW_NUMBER() OVER (ORDER BY Cd_PessoaUsuaria, No_Recebimento, Cd_TipoNF, No_Nota) - 1) + @No_BD) As No_Recebimento")
        sql.AppendLine("FROM   #RecebimentoNaoVinculado")

        sql.AppendLine("")
        ' The batch removes its snapshot before returning, so the next run on the same connection
        ' starts clean.
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoNaoVinculado') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoNaoVinculado")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns at most one row holding the date part of the latest opening, and always for
    ''' Cd_PessoaUsuaria 1 regardless of the caller.
    ''' </summary>
    Friend Shared Function _obterDataDoUltimoCaixaSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Select Top 1")
        ' SQL Server sorts NULLs last in a descending order, so the top row is NULL only when
        ' every opening date is NULL, and then today's date is returned. An empty Caixa table
        ' returns no row, not today's date.
        sql.AppendLine("       IsNUll(CONVERT(Date,Dt_Abertura),Convert(Date,GetDAte()))  As Dt_Abertura")
        sql.AppendLine("From   Caixa")
        sql.AppendLine("Where  Cd_PessoaUsuaria = 1")
        sql.AppendLine("Order By Convert(Date, Dt_Abertura) Desc")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Each returned row is a message naming a confirmed TEF transaction on the register whose
    ''' receipt is tied to no note, coupon or fueling record. The transaction row itself also
    ''' carries no fueling or note reference. An empty result means nothing was found to block
    ''' closing.
    ''' </summary>
    Friend Shared Function _processoQueImpedemFechamentoDoCaixaSQL() As String

        Dim sql As New StringBuilder
        ' Under the default CONCAT_NULL_YIELDS_NULL setting, a NULL transaction number or value
        ' turns the whole message NULL. Convert to Varchar without a length uses 30 characters.
        sql.AppendLine("Select 'A Transacao : ' + Convert(Varchar,TransacaoTEF.No_TransacaoTEF) + ' ,Valor : ' +")
        sql.AppendLine("        Convert(Varchar, TransacaoTEF.Vl_Transacao) + ',Recebimentto : ' + ")
        sql.AppendLine("        Convert(Varchar, TransacaoTEF.No_Recebimento) + ' feita no pré-abastecimento está sem nota' As DsResultado")
        sql.AppendLine("FROM   TransacaoTEF")
        sql.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("	                          And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("       LEFT JOIN RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("                                 And RecebimentoCupom.No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("       LEFT JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("                              And Abastecimento.No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("Where  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento Is NULL")
        sql.AppendLine("       And TransacaoTEF.Cd_TipoNF Is NULL")
        sql.AppendLine("       And TransacaoTEF.No_Nota Is NULL")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Recebimento Is NULL")
        sql.AppendLine("       And RecebimentoCupom.No_Recebimento Is NULL")
        sql.AppendLine("       And Abastecimento.No_Recebimento Is NULL")
        ' The enum members are written into the SQL as integer literals, so the text is fixed when
        ' it is built. Append without a line break keeps both alternatives on one line, and the
        ' parentheses keep the OR from escaping the preceding AND conditions.
        sql.Append("           And (TransacaoTEF.No_AndamentoTransacaoTEF =").Append(CInt(Enumerador.AndamentoTransacaoTEF.ConfirmadaPDV))
        sql.Append("                Or TransacaoTEF.No_AndamentoTransacaoTEF =").Append(CInt(Enumerador.AndamentoTransacaoTEF.ConfirmadaADM)).Append(")")
        sql.AppendLine("")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Pre-received TEF receipts on the register that are tied to no coupon, fueling record or note
    ''' are linked to the latest qualifying note. The note's existing type-5 receipt is then reduced
    ''' by the total linked to that note. Example: a type-5 receipt of 100 on note N and two new
    ''' links of 30 and 20 leave it at 50 in both value and amortization.
    ''' </summary>
    Friend Shared Function _verificaSeExisteRecebimentoAVincularSQL() As String

        Dim sql As New StringBuilder
        sql.AppendLine("--1) Apaga as tabelas temporárias")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoAVincular') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoAVincular")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDinheiroAlterar') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDinheiroAlterar")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDinheiroAlterar2') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDinheiroAlterar2")
        sql.AppendLine("")
        sql.AppendLine("-- 2) Guarda em tabela temporário os abastecimentos que estão sem vinculo e deverão ser vinculados a 1 nota fiscal")
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        ' The Cd_TipoNF and No_Nota subqueries use identical filters and ordering so that both
        ' columns come from the same note, the highest No_Nota and then the highest Cd_TipoNF. Any
        ' edit must be made to both. When no note qualifies, both columns are NULL.
        sql.AppendLine("        (SELECT   TOP 1")
        sql.AppendLine("                   NotaSaida.Cd_TipoNF")
        sql.AppendLine("          FROM     NotaSaida")
        sql.AppendLine("          WHERE    NotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        ' Candidates are limited to note types 104 and 105, sale type 21 or above, and the
        ' receipt's own register.
        sql.AppendLine("                   And NotaSaida.Cd_TipoNF In (104,105)")
        sql.AppendLine("                   And NotaSaida.Cd_TipoVenda >= 21")
        sql.AppendLine("                   And NotaSaida.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                   And Exists(SELECT * ")
        sql.AppendLine("                              FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                                     INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                                             And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("                              WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                     And A.No_Nota = NotaSaida.No_Nota")
        ' The EXISTS requires the note to already have a type-5 receipt linked, so every row that
        ' gets a note also has a target receipt for step 3.
        sql.AppendLine("                                     And B.Cd_TipoRecebimento = 5)")
        sql.AppendLine("          ORDER BY NotaSaida.No_Nota Desc, NotaSaida.Cd_TipoNF Desc) As Cd_TipoNF,")
        sql.AppendLine("        (SELECT   TOP 1")
        sql.AppendLine("                   NotaSaida.No_Nota")
        sql.AppendLine("          FROM     NotaSaida")
        sql.AppendLine("          WHERE    NotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                   And NotaSaida.Cd_TipoNF In (104,105)")
        sql.AppendLine("                   And NotaSaida.Cd_TipoVenda >= 21")
        sql.AppendLine("                   And NotaSaida.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                   And Exists(SELECT * ")
        sql.AppendLine("                              FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                                     INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                                             And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("                              WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                     And A.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("                                     And B.Cd_TipoRecebimento = 5)")
        sql.AppendLine("          ORDER BY NotaSaida.No_Nota Desc, NotaSaida.Cd_TipoNF Desc) As No_Nota,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         Recebimento.Vl_Recebimento")
        sql.AppendLine("INTO     #RecebimentoAVincular")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        ' With the LEFT JOINs, the CupomFiscal IS NULL test admits receipts with no coupon link
        ' and also those whose link finds no matching coupon row.
        sql.AppendLine("         LEFT JOIN  RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        sql.AppendLine("         LEFT JOIN  CupomFiscal On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        sql.AppendLine("                    And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                    And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        sql.AppendLine("         LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("         LEFT JOIN  NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        sql.AppendLine("         LEFT JOIN  Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        ' Only receipts whose TEF transaction is flagged as a pre-receipt qualify, so offsetting
        ' receipts created without a TEF transaction are never picked up here.
        sql.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        sql.AppendLine("         And TransacaoTEF.Ic_PreRecebimento <> 0")
        sql.AppendLine("         And CupomFiscal.No_CupomFiscal Is Null")
        sql.AppendLine("         And Abastecimento.No_Recebimento IS NULL")
        ' IsNull makes a NULL Ic_Suprimento count as 0, so such receipts are included.
        sql.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        sql.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        ' Excludes receipts already linked to an existing note.
        sql.AppendLine("         And NotaSaida.No_Nota IS NULL")
        sql.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")
        sql.AppendLine("")
        ' The target receipt is looked up before step 4 adds new links, so the subquery sees only
        ' links that existed beforehand. Rows without a note get a NULL target, and the later
        ' UPDATE join ignores them.
        sql.AppendLine("-- 3) Guarda em tabela temporário o recebimento em dinheiro que deverá ser alterado para compensar os novo vinculos que serão feitos")
        sql.AppendLine("SELECT   #RecebimentoAVincular.Cd_PessoaUsuaria,")
        sql.AppendLine("         #RecebimentoAVincular.Cd_TipoNF,")
        sql.AppendLine("         #RecebimentoAVincular.No_Nota,")
        sql.AppendLine("         #RecebimentoAVincular.Vl_Recebimento,")
        sql.AppendLine("         (SELECT TOP 1")
        sql.AppendLine("                 A.No_Recebimento")
        sql.AppendLine("          FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                 INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                           And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("          WHERE  A.Cd_PessoaUsuaria = #RecebimentoAVincular.Cd_PessoaUsuaria")
        sql.AppendLine("                 And A.Cd_TipoNF = #RecebimentoAVincular.Cd_TipoNF")
        sql.AppendLine("                 And A.No_Nota = #RecebimentoAVincular.No_Nota")
        sql.AppendLine("                 And B.Cd_TipoRecebimento = 5) As No_RecebimentoDinheiroAAlterar")
        sql.AppendLine("INTO     #RecebimentoDinheiroAlterar")
        sql.AppendLine("FROM     #RecebimentoAVincular")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #RecebimentoAVincular.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Recebimento.No_Recebimento = #RecebimentoAVincular.No_Recebimento")
        sql.AppendLine("")
        sql.AppendLine("--4) Faz o vinculo dos recebimento")
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
        sql.AppendLine("SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_TipoNF,")
        sql.AppendLine("         No_Nota,")
        sql.AppendLine("         No_Recebimento")
        sql.AppendLine("FROM     #RecebimentoAVincular")
        ' Receipts for which no note was found stay unlinked and can be picked up by a later run.
        sql.AppendLine("WHERE    No_Nota IS NOT NULL")
        sql.AppendLine("")
        sql.AppendLine("--5) Altera o recibmento em dinheiro")
        sql.AppendLine("")
        sql.AppendLine("--5.1) Faz uma soma por nota, e guarda em tabela temporária")
        ' Grouping gives one row per target receipt and note. UPDATE ... FROM applies only one of
        ' several matching source rows to a target, so without the sum all but one amount would be
        ' lost.
        sql.AppendLine("SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_TipoNF,")
        sql.AppendLine("         No_Nota,")
        sql.AppendLine("         Sum(Vl_Recebimento) As Vl_Recebimento,")
        sql.AppendLine("         No_RecebimentoDinheiroAAlterar")
        sql.AppendLine("INTO     #RecebimentoDinheiroAlterar2")
        sql.AppendLine("FROM     #RecebimentoDinheiroAlterar")
        sql.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_TipoNF,")
        sql.AppendLine("         No_Nota,")
        sql.AppendLine("         No_RecebimentoDinheiroAAlterar")
        sql.AppendLine("")
        sql.AppendLine("--5.2) Faz uma soma por nota, e guarda em tabela temporária")
        sql.AppendLine("UPDATE   Recebimento")
        ' Both value columns are reduced by the same summed amount.
        sql.AppendLine("SET      Vl_Recebimento = Recebimento.Vl_Recebimento - #RecebimentoDinheiroAlterar2.Vl_Recebimento,")
        sql.AppendLine("         Vl_Amortizacao = Recebimento.Vl_Amortizacao - #RecebimentoDinheiroAlterar2.Vl_Recebimento")
        sql.AppendLine("FROM     #RecebimentoDinheiroAlterar2")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #RecebimentoDinheiroAlterar2.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Recebimento.No_Recebimento = #RecebimentoDinheiroAlterar2.No_RecebimentoDinheiroAAlterar")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoAVincular') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoAVincular")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDinheiroAlterar') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDinheiroAlterar")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDinheiroAlterar2') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDinheiroAlterar2")
        sql.AppendLine("")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Runs five corrective statements on the register's receipts and TEF transactions, in the
    ''' order written.
    ''' </summary>
    Friend Shared Function _corrigeDiversosErrosTransacaoTEFSQL() As String

        Dim sql As New StringBuilder

        ' Receipts flagged as TEF, with a NULL flag counted as 0, that no transaction points to
        ' are changed to type 5.
        sql.AppendLine("Update Recebimento")
        sql.AppendLine("Set    Cd_TipoRecebimento = 5")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       LEFT JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                 And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And IsNull(Recebimento.Ic_TransacaoTEF,0) <> 0")
        sql.AppendLine("       And TransacaoTEF.No_Recebimento IS NULL")
        sql.AppendLine("       And Recebimento.Cd_TipoRecebimento <> 5")
        sql.AppendLine("")
        ' Receipts of exactly 0.10 and type 197 with no transaction are changed to type 5. Because
        ' this filter requires no transaction, it never touches rows the next statement updates.
        sql.AppendLine("UPDATE Recebimento")
        sql.AppendLine("SET    Cd_TipoRecebimento = 5")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       LEFT JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                 And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Vl_Recebimento = 0.10")
        sql.AppendLine("       And Recebimento.Cd_TipoRecebimento = 197")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And TransacaoTEF.No_Recebimento IS NULL")
        sql.AppendLine("")
        ' Receipts of exactly 0.10 and type 197 that do have a transaction take the transaction's
        ' value in both columns. They keep type 197.
        sql.AppendLine("UPDATE Recebimento")
        sql.AppendLine("SET    Vl_Recebimento = TransacaoTEF.Vl_Transacao,")
        sql.AppendLine("       Vl_Amortizacao = TransacaoTEF.Vl_Transacao")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Recebimento.Vl_Recebimento = 0.10")
        sql.AppendLine("       And Recebimento.Cd_TipoRecebimento = 197")
        sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("")
        ' Detaches non-pre-receipt transactions from document-20 receipts on the register that
        ' have no coupon, note or fueling link and whose Ic_Suprimento is 0. Here a NULL
        ' Ic_Suprimento is excluded, unlike the IsNull checks elsewhere.
        sql.AppendLine("Update TransacaoTEF")
        sql.AppendLine("Set    No_Recebimento = Null")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' NOT IN evaluates to unknown for a NULL state, so transactions with no state are never
        ' detached by this statement.
        sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF NOT IN (11,12)")
        sql.AppendLine("       And IsNull(TransacaoTEF.Ic_PreRecebimento,0) = 0")
        sql.AppendLine("       And Recebimento.No_Recebimento In (Select Recebimento.No_Recebimento")
        sql.AppendLine("                                          FROM   Recebimento")
        sql.AppendLine("                                                 LEFT JOIN RecebimentoCupom On Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        sql.AppendLine("                                                           And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        sql.AppendLine("                                                 LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                                           And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("                                                 LEFT JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                                           And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("                                          WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                                                 And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("                                                 And Recebimento.Tp_DocDebito = 20")
        sql.AppendLine("                                                 And RecebimentoCupom.No_Recebimento Is Null")
        sql.AppendLine("                                                 And RecebimentoNotaSaida.No_Recebimento Is Null")
        sql.AppendLine("                                                 And Abastecimento.No_Recebimento Is Null")
        sql.AppendLine("                                                 And Ic_Suprimento = 0)")
        sql.AppendLine("")
        ' Transactions in the listed states are detached from any receipt on the register. The
        ' receipts themselves remain, and a NULL state matches none of the values.
        sql.AppendLine("Update TransacaoTEF")
        sql.AppendLine("Set    No_Recebimento = Null")
        sql.AppendLine("FROM   TransacaoTEF")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("WHERE  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine(" And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF IN (0, 1, 13, 21, 22)")
        sql.AppendLine("       And No_AndamentoTransacaoTEF Not In (11,12)")
        sql.AppendLine("       And TransacaoTEF.No_Recebimento Is Not NULL")
        sql.AppendLine("")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' TEF pre-receipt transactions in the cancelled or denied states are detached from their
    ''' document-20 receipts on the register. Each receipt that no transaction references anymore is
    ''' then deleted.
    ''' </summary>
    Friend Shared Function _corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("-- 1) Apaga as tabelas temporárias")
        ' Dropping first lets the batch run again on a connection that still holds the table from
        ' an earlier run.
        sql.AppendLine("IF OBJECT_ID('tempdb..#TransacaoNegadaVinculadaARecebimento') IS NOT NULL")
        sql.AppendLine("   DROP TABLE #TransacaoNegadaVinculadaARecebimento")
        sql.AppendLine("")
        sql.AppendLine("-- 2) Guarda as transações em tabela temporária")
        ' Copying the whole row keeps each transaction's original No_Recebimento, which step 3
        ' nulls in the real table and step 4 still needs to find the receipts.
        sql.AppendLine("SELECT   TransacaoTEF.*")
        sql.AppendLine("INTO     #TransacaoNegadaVinculadaARecebimento")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        sql.AppendLine("         And TransacaoTEF.Ic_PreRecebimento <> 0")
        sql.AppendLine("         And TransacaoTEF.No_AndamentoTransacaoTEF IN(21,22) -- Cancelada PDV, Negada")
        sql.AppendLine("")
        sql.AppendLine("--3) Desvincular transação do recebimento")
        sql.AppendLine("Update TransacaoTEF")
        sql.AppendLine("Set    No_Recebimento = Null")
        ' Rows are matched by transaction number, so only the snapshotted transactions are
        ' detached.
        sql.AppendLine("FROM   #TransacaoNegadaVinculadaARecebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = #TransacaoNegadaVinculadaARecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_TransacaoTEF = #TransacaoNegadaVinculadaARecebimento.No_TransacaoTEF")
        sql.AppendLine("")
        sql.AppendLine("--4) Excluir o recebimento")
        sql.AppendLine("Delete Recebimento")
        sql.AppendLine("FROM   #TransacaoNegadaVinculadaARecebimento")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #TransacaoNegadaVinculadaARecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Recebimento.No_Recebimento = #TransacaoNegadaVinculadaARecebimento.No_Recebimento")
        ' A receipt is kept if any transaction still points to it, including transactions in other
        ' states.
        sql.AppendLine("WHERE  Not Exists(SELECT *")
        sql.AppendLine("                  FROM   TransacaoTEF")
        sql.AppendLine("                  WHERE  Cd_PessoaUsuaria = #TransacaoNegadaVinculadaARecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                         And No_Recebimento = #TransacaoNegadaVinculadaARecebimento.No_Recebimento)")
        sql.AppendLine("")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Zeroes both value columns of document-20 receipts on the register whose TEF transaction is
    ''' in the pending state and at least five minutes old.
    ''' </summary>
    Friend Shared Function _corrigeTransacaoTEFPendenteVinculadaARecebimentoSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update   Recebimento")
        sql.AppendLine("SET      Vl_Recebimento = 0,")
        sql.AppendLine("         Vl_Amortizacao = 0")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        sql.AppendLine("         And TransacaoTEF.No_AndamentoTransacaoTEF = 2 -- Pendente")
        ' DATEDIFF counts minute boundaries crossed, not elapsed minutes. From 10:00:59 to
        ' 10:05:00 it returns 5 after only four minutes and one second. The transaction time is
        ' compared with the database server's clock.
        sql.AppendLine("         And DATEDIFF(minute, TransacaoTEF.Hr_TransacaoLocal, Getdate()) >= 5")
        ' Receipts already at zero are skipped, so repeated runs change nothing. A receipt whose
        ' two values cancel out, such as 10 and -10, is skipped as well.
        sql.AppendLine("         And Recebimento.Vl_Recebimento + Recebimento.Vl_Amortizacao <> 0")
        sql.AppendLine("")
        Return sql.ToString()
    End Function
End Class
