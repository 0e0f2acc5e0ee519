' Builds the T-SQL text for several queries and batches about one company-user and returns each as
' a string. Every text uses the @CdPessoaUsuaria parameter, and the sales-average batch also needs
' @DtInicial and @DtFinal. Two functions read single closing dates and one reads a database
' number. Two are multi-statement batches that stage rows in local temp tables, update Cliente or
' Produto from them, and drop those tables before ending. The functions keep no state, so they can
' be called in any order.
Imports System.Data.SqlClient
Imports System.Text

Partial Class EmpresaUsuariaDALSQL

	Friend Shared Function _obterDataDoUltimoFechamentoSQL() As String
		Dim sql As New StringBuilder
		With sql
			.AppendLine("Select")
			.AppendLine("      EmpresaUsuaria.Dt_UltimoFechamento")
			.AppendLine("From  EmpresaUsuaria")
			.AppendLine("Where EmpresaUsuaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
		End With
		Return sql.ToString
	End Function

	''' <summary>
	''' Same shape as the previous query but reads Dt_UltimoFechamentoFiscal, so both dates come
	''' from the same company row.
	''' </summary>
	Friend Shared Function _obterDataDoUltimoFechamentoFiscalSQL() As String
		Dim sql As New StringBuilder
		With sql
			.AppendLine("Select")
			.AppendLine("      EmpresaUsuaria.Dt_UltimoFechamentoFiscal")
			.AppendLine("From  EmpresaUsuaria")
			.AppendLine("Where EmpresaUsuaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
		End With
		Return sql.ToString
	End Function

	Friend Shared Function _bloqueiaAutomaticamenteCreditoClienteEmAtrasoSQL() As String
		Dim sql As New StringBuilder
		With sql
			' object_id resolves only this connection's local temp table, so a table of the same
			' name held by another session is not seen. Dropping first lets the batch run again on
			' the same connection without SELECT INTO failing.
			.AppendLine("If object_id('tempdb..#BloqueioDoCreditoDosCliente') is not null")
			.AppendLine("DROP TABLE #BloqueioDoCreditoDosCliente")
			.AppendLine("")
			.AppendLine("If object_id('tempdb..#CancelarCreditoDeCliente') is not null")
			.AppendLine("DROP TABLE #CancelarCreditoDeCliente")
			.AppendLine("")
			.AppendLine("--'Bloqueio do crédito dos cliente")
			.AppendLine("SELECT ContaAReceber.Cd_Pessoa,")
			.AppendLine("       ContaAReceber.Cd_PessoaAvalista")
			.AppendLine("INTO   #BloqueioDoCreditoDosCliente")
			.AppendLine("FROM   EmpresaUsuaria")
			.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
			' Because the WHERE tests Cliente columns, this LEFT JOIN behaves as an inner join,
			' and receivables without a matching Cliente are dropped.
			.AppendLine("       LEFT JOIN  Cliente On ContaAReceber.Cd_Pessoa = Cliente.Cd_Cliente")
			.AppendLine("WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
			.AppendLine("       And IsNull(EmpresaUsuaria.Fl_BloqAutCredito,0) <> 0")
			' Converting to Date removes the time, while GetDate() keeps it, so a block date of
			' today at 18:00 already qualifies this morning.
			.AppendLine("       And Convert(Date,Dt_BloqueioCredito) <= GetDate()")
			.AppendLine("       And ContaAReceber.No_SituacaoPagamento <> 3")
			.AppendLine("       And ContaAReceber.Vl_Saldo > 0")
			.AppendLine("       And Cliente.No_SituacaoCredito = 2")
			.AppendLine("       And Cliente.Fl_BloqAutCredito = 1")
			' Grouping collapses many open receivables into one row per client and guarantor pair,
			' so each person is updated once.
			.AppendLine("GROUP BY ContaAReceber.Cd_Pessoa,")
			.AppendLine("         ContaAReceber.Cd_PessoaAvalista")
			.AppendLine("ORDER BY ContaAReceber.Cd_Pessoa")
			.AppendLine("")
			.AppendLine("--'Bloqueia o sacado")
			.AppendLine("UPDATE Cliente")
			.AppendLine("Set    No_SituacaoCredito = 3")
			.AppendLine("From   Cliente")
			.AppendLine("       INNER JOIN #BloqueioDoCreditoDosCliente On #BloqueioDoCreditoDosCliente.Cd_Pessoa = Cliente.Cd_Cliente ")
			.AppendLine("WHERE  Cliente.Cd_Cliente = #BloqueioDoCreditoDosCliente.Cd_Pessoa")
			' The < 3 filter keeps clients already at 3 or cancelled at 4 from being moved back
			' down to 3.
			.AppendLine("       And Cliente.No_SituacaoCredito < 3")
			.AppendLine("")
			.AppendLine("--'Bloqueia o avalista")
			' Guarantors of the same receivables are blocked too. A receivable with a NULL
			' Cd_PessoaAvalista matches no Cliente because equality with NULL fails.
			.AppendLine("UPDATE  Cliente")
			.AppendLine("Set     No_SituacaoCredito = 3")
			.AppendLine("From    Cliente")
			.AppendLine("       INNER JOIN #BloqueioDoCreditoDosCliente On #BloqueioDoCreditoDosCliente.Cd_PessoaAvalista = Cliente.Cd_Cliente ")
			.AppendLine("WHERE   Cliente.Cd_Cliente = #BloqueioDoCreditoDosCliente.Cd_PessoaAvalista")
			.AppendLine("        And Cliente.No_SituacaoCredito < 3")
			.AppendLine("")
			.AppendLine("--Cancelar Crédito de cliente")
			.AppendLine("SELECT ContaAReceber.Cd_Pessoa,")
			.AppendLine("       ContaAReceber.Cd_PessoaAvalista")
			.AppendLine("INTO   #CancelarCreditoDeCliente")
			.AppendLine("FROM   EmpresaUsuaria")
			.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
			.AppendLine("       LEFT JOIN  Cliente On ContaAReceber.Cd_Pessoa = Cliente.Cd_Cliente")
			.AppendLine("WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
			.AppendLine("       And IsNull(EmpresaUsuaria.Fl_BloqAutCredito,0) <> 0")
			.AppendLine("       And Convert(Date,Dt_BloqueioCredito) <= GetDate()")
			' Subtracting 45 from a datetime removes 45 days and keeps the time of day. Run at
			' noon, the batch picks due dates up to noon 45 days back.
			.AppendLine("       And ContaAReceber.Dt_VencPro <= GetDate() - 45")
			.AppendLine("       And ContaAReceber.No_SituacaoPagamento <> 3")
			.AppendLine("       And ContaAReceber.Vl_Saldo > 0")
			' Unlike the block step, this does not require situation 2. A client blocked to 3
			' earlier in this same batch can therefore be cancelled to 4 here.
			.AppendLine("       And Cliente.No_SituacaoCredito < 4")
			.AppendLine("       And Cliente.Fl_CanCredito = 1")
			.AppendLine("GROUP BY ContaAReceber.Cd_Pessoa,")
			.AppendLine("         ContaAReceber.Cd_PessoaAvalista")
			.AppendLine("ORDER BY ContaAReceber.Cd_Pessoa")
			.AppendLine("")
			' Only Cd_Pessoa is joined here, so guarantors are not moved to situation 4.
			.AppendLine("UPDATE Cliente")
			.AppendLine("Set    No_SituacaoCredito = 4")
			.AppendLine("From   Cliente")
			.AppendLine("       INNER JOIN #CancelarCreditoDeCliente On #CancelarCreditoDeCliente.Cd_Pessoa = Cliente.Cd_Cliente ")
			.AppendLine("WHERE  Cliente.Cd_Cliente = #CancelarCreditoDeCliente.Cd_Pessoa")
			.AppendLine("       And Cliente.No_SituacaoCredito < 4")
			.AppendLine("")
			' The same guards as at the start remove both temp tables before the batch ends.
			.AppendLine("If object_id('tempdb..#BloqueioDoCreditoDosCliente') is not null")
			.AppendLine("DROP TABLE #BloqueioDoCreditoDosCliente")
			.AppendLine("")
			.AppendLine("If object_id('tempdb..#CancelarCreditoDeCliente') is not null")
			.AppendLine("DROP TABLE #CancelarCreditoDeCliente")
			.AppendLine("")
		End With
		Return sql.ToString
	End Function

	''' <summary>
	''' Writes Produto.Qt_Venda as a daily sales average: the type-20 quantity in the date window
	''' divided by the days since the first type-20 movement, capped at 30. For example, 45 units
	''' with a first sale 10 days ago gives 4.5, and with a first sale 100 days ago the cap gives
	''' 45/30 = 1.5.
	''' </summary>
	Friend Shared Function _calcularVendaMediaDeProdutosUltimos30DiasSQL() As String
		Dim sql As New StringBuilder
		With sql
			.AppendLine("if object_id('tempdb..#Venda') is not null")
			.AppendLine("   drop table #Venda")
			.AppendLine("")
			.AppendLine("CREATE TABLE #Venda(")
			.AppendLine("       Cd_PessoaUsuaria int NOT NULL,")
			.AppendLine("       Cd_Produto int NOT NULL,")
			.AppendLine("       Qt_Unidade float NULL,")
			.AppendLine("       Dt_PrimeiraVenda datetime NULL,")
			.AppendLine("       Qt_DiasVenda int NULL)")
			.AppendLine("")
			.AppendLine("INSERT INTO #Venda")
			.AppendLine("SELECT   Cd_PessoaUsuaria,")
			.AppendLine("         Cd_Produto,")
			.AppendLine("         Sum(Qt_Unidade) As Qt_Unidade,")
			' The first-sale date and day count start empty and are filled by the updates below.
			.AppendLine("         Null,")
			.AppendLine("         0")
			.AppendLine("FROM     Kardex")
			.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
			.AppendLine("         And Cd_TipoMovimentoKardex = 20")
			.AppendLine("         And Dt_Movimento Between @DtInicial  And  @DtFinal")
			.AppendLine("GROUP BY Cd_PessoaUsuaria,")
			.AppendLine("         Cd_Produto")
			.AppendLine("")
			.AppendLine("UPDATE   #Venda")
			' MIN looks at every type-20 movement, not only those in the date window, so the first
			' sale can fall before @DtInicial.
			.AppendLine("SET      Dt_PrimeiraVenda = (SELECT   MIN(B.Dt_Movimento)")
			.AppendLine("                             FROM     Kardex B")
			.AppendLine("                             WHERE    B.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
			.AppendLine("                                      And Cd_TipoMovimentoKardex = 20")
			.AppendLine("                                      And B.Cd_Produto = #Venda.Cd_Produto)")
			.AppendLine("")
			.AppendLine("UPDATE   #Venda")
			' DATEDIFF counts midnight boundaries, so a product first sold today gets 0 days.
			.AppendLine("SET      Qt_DiasVenda = (SELECT   DATEDIFF(DAY,Dt_PrimeiraVenda,GETDATE())")
			.AppendLine("                         FROM     #Venda B")
			.AppendLine("                         WHERE    B.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
			.AppendLine("                                  And B.Cd_Produto = #Venda.Cd_Produto)")
			.AppendLine("")
			' Caps the divisor so older products are averaged over at most 30 days.
			.AppendLine("UPDATE   #Venda")
			.AppendLine("Set      Qt_DiasVenda = 30")
			.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
			.AppendLine("         And Qt_DiasVenda > 30")
			.AppendLine("")
			.AppendLine("Update Produto")
			.AppendLine("SET      Qt_Venda = Round(#Venda.Qt_Unidade / #Venda.Qt_DiasVenda,1)")
			.AppendLine("FROM     #Venda")
			.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
			.AppendLine("                    And Produto.Cd_Produto = #Venda.Cd_Produto")
			' NULLIF stops the comparison from dividing by zero, and the > 0 filter skips products
			' first sold today. The inequality also avoids rewriting values that already round to
			' the same result.
			.AppendLine("WHERE    Round(#Venda.Qt_Unidade / NULLIF(#Venda.Qt_DiasVenda,0),1) <> Round(Produto.Qt_Venda,1)")
			.AppendLine("         And #Venda.Qt_DiasVenda > 0")
			.AppendLine("")
			.AppendLine("Update Produto")
			.AppendLine("Set    Qt_Venda = 0")
			.AppendLine("FROM   Produto")
			' This anti-join finds this company's products with no sales row in the window and
			' resets their average to 0.
			.AppendLine("       LEFT JOIN #Venda ON #Venda.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
			.AppendLine("                 And #Venda.Cd_Produto = Produto.Cd_Produto")
			.AppendLine("WHERE  #Venda.Cd_Produto IS NULL")
			.AppendLine("       And Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
			.AppendLine("       And Round(Qt_Venda,1) <> 0")
			.AppendLine("")
			.AppendLine("if object_id('tempdb..#Venda') is not null")
			.AppendLine("   drop table #Venda")
			.AppendLine("")
		End With
		Return sql.ToString
	End Function

	''' <summary>
	''' Reads Parametro.No_BD. The two tables are listed without a join, so each Parametro row is
	''' returned once per matching company row.
	''' </summary>
	Friend Shared Function _obterNumeroDoBancoDeDadosSQL() As String
		Dim sql As New StringBuilder
		sql.AppendLine("SELECT")
		sql.AppendLine("      Parametro.No_BD")
		sql.AppendLine("FROM  EmpresaUsuaria,Parametro")
		sql.AppendLine("WHERE EmpresaUsuaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
		Return sql.ToString
	End Function


End Class
