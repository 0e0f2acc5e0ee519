' Builds SQL Server upgrade scripts. Each shared function fills a StringBuilder and returns the
' whole script as one string without running it, so nothing is shared between the functions. The
' view scripts hold only their CREATE VIEW or ALTER VIEW statement, because SQL Server requires
' that statement to stand alone in its batch. The other scripts chain several statements separated
' by blank lines. Their schema changes (index drop, new columns, the foreign key) each sit behind
' an existence check, so a repeated run skips them, but the plain UPDATE statements run again
' every time.
Partial Friend Class ParametroDALSQL

	''' <summary>
	''' Returns the vCartaFrete definition. It has no existence guard, so running it on a database
	''' that already has the view raises an error.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte3Sql() As String

		Dim sql As New System.Text.StringBuilder

		' Text is appended with AppendLine, so each fragment ends in a newline. That newline is
		' what keeps adjacent keywords and column names apart in the final statement.
		sql.AppendLine("CREATE View vCartaFrete As ")
		sql.AppendLine("SELECT   CartaFrete.Cd_PessoaUsuaria As [Cod Empresa],")
		sql.AppendLine("         CartaFrete.Cd_Cliente As [Cod Cliente],")
		sql.AppendLine("		 Pessoa.Nm_Pessoa As [Cliente],")
		sql.AppendLine("         TipoCartaFrete.Nm_TipoCartaFrete As [Tipo],")
		sql.AppendLine("		 CartaFrete.No_SituacaoCartaFrete As [Cod Situacao],")
		' Codes 1 to 3 map to the three labels; any other code, including NULL, gives an empty
		' string rather than NULL.
		sql.AppendLine("		 Case CartaFrete.No_SituacaoCartaFrete ")
		sql.AppendLine("		      When 1 Then 'DIGITADO'")
		sql.AppendLine("		      When 2 Then 'RECEBIDO'")
		sql.AppendLine("		      When 3 Then 'FATURADO'")
		sql.AppendLine("              Else ''")
		sql.AppendLine("		 End As [Situacao],")
		sql.AppendLine("		 CartaFrete.Cd_ContaAReceber As [Cod Fatura],")
		sql.AppendLine("         CartaFrete.Ds_CartaFrete As [Numero],")
		' Convert(Date, ...) drops the time part, so the view exposes calendar dates only.
		sql.AppendLine("         Convert(Date,CartaFrete.Dt_Vencimento) As [Vencimento],")
		sql.AppendLine("         Convert(Date,Recebimento.Dt_Lancamento) As [Lancamento],")
		sql.AppendLine("         Convert(Date,CartaFrete.Dt_Faturamento) As [Faturamento],")
		sql.AppendLine("         CartaFrete.Vl_FretePeso As [Frete Peso],")
		' Desconto adds seven columns. In SQL arithmetic one NULL component makes the whole sum
		' NULL. For example, 10 + 5 + 0 + 2 + 3 + 0 + 0 gives 20.
		sql.AppendLine("         CartaFrete.Vl_DescontoQuebra + CartaFrete.Vl_IRRF + CartaFrete.Vl_Seguro + CartaFrete.Vl_SestSenat + CartaFrete.Vl_RetencaoINSS + CartaFrete.Vl_Adiantamento + CartaFrete.Vl_FaltaMercadoria As [Desconto], ")
		' Reembolso adds four amounts on the same NULL-propagating rule, for example 12 + 0 + 30 +
		' 8 = 50.
		sql.AppendLine("         CartaFrete.Vl_ICMS + CartaFrete.Vl_Classificacao + CartaFrete.Vl_Estadia + Vl_ValePedagio As [Reembolso],")
		sql.AppendLine("         CartaFrete.Vl_CartaFrete As [Valor]")
		sql.AppendLine("FROM     CartaFrete")
		sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
		sql.AppendLine("         INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
		' Because this is an inner join, a carta with no Recebimento row is left out. A carta with
		' several Recebimento rows appears once per row, each with its own Lancamento date.
		sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_SequencialCartaFrete = CartaFrete.Cd_SequencialCartaFrete")

		Return sql.ToString

	End Function

	''' <summary>
	''' Registers report codes 277 and 288 as Relatorio rows, one per EmpresaUsuaria row.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte5Sql() As String

		Dim sql As New System.Text.StringBuilder

		' In T-SQL, IF governs only the single statement that follows, so this check covers just
		' the INSERT below it. It tests the report code across all companies, so if any row with
		' code 277 exists, no company receives a new one.
		sql.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 277)")
		sql.AppendLine("INSERT INTO Relatorio (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,")
		sql.AppendLine("                       Nm_ArquivoRelatorio,Ds_Relatorio,Ds_Agrupamento,Ic_Ativo,No_LocalChamada,")
		sql.AppendLine("					   Ic_UtilizadoSistema01,Ic_ExigirSincronizacao)")
		' INSERT ... SELECT copies every EmpresaUsuaria row into Relatorio with constant values.
		' With three companies this inserts three rows that differ only in Cd_PessoaUsuaria.
		sql.AppendLine("SELECT Cd_PessoaUsuaria")
		sql.AppendLine("      ,277 As Cd_Relatorio")
		sql.AppendLine("      ,1 As Cd_FiltroRelatorio")
		sql.AppendLine("      ,'Transacao TEF' As Ds_LocalRelatorio")
		sql.AppendLine("      ,'TransacaoTEF03.rpt' As Nm_ArquivoRelatorio")
		sql.AppendLine("      ,'Transacao TEF por caixa' As Ds_Relatorio")
		sql.AppendLine("      ,'-' As Ds_Agrupamento")
		sql.AppendLine("      ,1 As Ic_Ativo")
		sql.AppendLine("      ,1 As No_LocalChamada")
		sql.AppendLine("      ,1 As Ic_UtilizadoSistema01")
		sql.AppendLine("      ,0 Ic_ExigirSincronizacao")
		sql.AppendLine("FROM   EmpresaUsuaria")
		sql.AppendLine("")
		' This is a second, independently guarded insert with the same constants but code 288. Its
		' check looks only at 288, so it runs even when 277 already existed.
		sql.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 288)")
		sql.AppendLine("INSERT INTO Relatorio (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,")
		sql.AppendLine("                       Nm_ArquivoRelatorio,Ds_Relatorio,Ds_Agrupamento,Ic_Ativo,No_LocalChamada,")
		sql.AppendLine("					   Ic_UtilizadoSistema01,Ic_ExigirSincronizacao)")
		sql.AppendLine("SELECT Cd_PessoaUsuaria")
		sql.AppendLine("      ,288 As Cd_Relatorio")
		sql.AppendLine("      ,1 As Cd_FiltroRelatorio")
		sql.AppendLine("      ,'Transacao TEF' As Ds_LocalRelatorio")
		sql.AppendLine("      ,'TransacaoTEF03.rpt' As Nm_ArquivoRelatorio")
		sql.AppendLine("      ,'Transacao TEF por caixa' As Ds_Relatorio")
		sql.AppendLine("      ,'-' As Ds_Agrupamento")
		sql.AppendLine("      ,1 As Ic_Ativo")
		sql.AppendLine("      ,1 As No_LocalChamada")
		sql.AppendLine("      ,1 As Ic_UtilizadoSistema01")
		sql.AppendLine("      ,0 Ic_ExigirSincronizacao")
		sql.AppendLine("FROM   EmpresaUsuaria")

		Return sql.ToString

	End Function

	''' <summary>
	''' Drops an index if present, adds two EmpresaUsuaria columns if absent, then resets a setting
	''' on every Computador row.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1465Sql() As String

		Dim sql As New System.Text.StringBuilder

		' sys.indexes is filtered on both the index name and the table's object id. The DROP
		' therefore runs only when that exact index exists on ItemNotaSaida, which avoids the
		' error DROP INDEX raises for a missing index.
		sql.AppendLine("IF Exists(SELECT *")
		sql.AppendLine("          FROM sys.indexes")
		sql.AppendLine("          WHERE name='XAK1ItemNotaSaida' AND object_id = OBJECT_ID('ItemNotaSaida'))")
		sql.AppendLine("DROP INDEX  XAK1ItemNotaSaida ON ItemNotaSaida")
		sql.AppendLine("")
		' INFORMATION_SCHEMA.COLUMNS is matched on table and column name only, with no schema
		' filter. A table of the same name in another schema would satisfy the check.
		sql.AppendLine("If Not Exists(Select *")
		sql.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
		sql.AppendLine("			  Where  TABLE_NAME = 'EmpresaUsuaria'")
		sql.AppendLine("			         And COLUMN_NAME = 'Fl_ProAdmCobrança')")
		sql.AppendLine("Alter Table EmpresaUsuaria")
		sql.AppendLine("Add   Fl_ProAdmCobrança tinyint NULL")
		sql.AppendLine("")
		' This check and the one above test different column names, so each ALTER runs or is
		' skipped on its own result.
		sql.AppendLine("If Not Exists(Select *")
		sql.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
		sql.AppendLine("			  Where  TABLE_NAME = 'EmpresaUsuaria'")
		sql.AppendLine("			         And COLUMN_NAME = 'Fl_ProAdmCobranca')")
		sql.AppendLine("Alter Table EmpresaUsuaria")
		sql.AppendLine("Add   Fl_ProAdmCobranca tinyint NULL")
		sql.AppendLine("")
		' There is no WHERE clause, so every Computador row gets 10 on each run of this script.
		sql.AppendLine("UpDAte Computador")
		sql.AppendLine("Set    Qt_MinutoNfeOffLine = 10")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Adds a nullable Bit column to Parametro when missing; existing rows get NULL in it.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte1Sql() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("If Not Exists (Select *")
		sql.AppendLine("               From   INFORMATION_SCHEMA.COLUMNS")
		sql.AppendLine("			   Where  TABLE_NAME = 'Parametro'")
		sql.AppendLine("			          And COLUMN_NAME = 'Ic_PermitirSomenteCaixaSequencial1')")
		sql.AppendLine("Alter Table Parametro")
		sql.AppendLine("Add Ic_PermitirSomenteCaixaSequencial1 Bit NULL")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns the vContaAReceber definition. Like the other CREATE VIEW scripts it has no guard
	''' and errors if the view already exists.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte2Sql() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("CREATE VIEW [dbo].[vContaAReceber]")
		sql.AppendLine("AS")
		sql.AppendLine("SELECT   ContaAReceber.Cd_ContaAreceber As Id,")
		sql.AppendLine("         ContaAReceber.Cd_PessoaUsuaria As [Cod Empresa],")
		sql.AppendLine("         ContaAReceber.Cd_Pessoa As [Cod Cliente],")
		sql.AppendLine("		 Pessoa.Nm_Pessoa As [Cliente],")
		sql.AppendLine("		 TipoContaAReceber.Nm_ContaReceber As [Tipo Documento],")
		sql.AppendLine("		 ContaAReceber.Nm_IdDocumento As [Documento],")
		sql.AppendLine("		 Convert(Date,ContaAReceber.Dt_Emissao) As [Emissao],")
		sql.AppendLine("		 Convert(Date,ContaAReceber.Dt_Vencimento) As [Vencimento],")
		sql.AppendLine("		 ContaAReceber.Vl_Debito As Valor,")
		sql.AppendLine("		 ContaAReceber.Vl_Pagamentos As Pago,")
		sql.AppendLine("		 ContaAReceber.Vl_Saldo As Saldo,")
		sql.AppendLine("		 No_SituacaoPagamento As [cod situacao],")
		' There is no Else branch, so any situation code other than 0 to 3 yields NULL in Situacao
		' rather than an empty string.
		sql.AppendLine("		 Case No_SituacaoPagamento")
		sql.AppendLine("		      When 0 Then ''")
		sql.AppendLine("			  When 1 Then 'PENDENTE'")
		sql.AppendLine("			  When 2 Then 'PAGO PARCIALMENTE'")
		sql.AppendLine("			  When 3 Then 'LIQUIDADO'")
		sql.AppendLine("		 End As Situacao,")
		' Both sides are converted to Date, so a title due today counts as not late. The first
		' matching WHEN wins, so future or same-day due dates give 0 even when a balance remains.
		sql.AppendLine("		 Case When Convert(Date,ContaAReceber.Dt_Vencimento) >= Convert(Date,GetDate()) Then 0")
		' The delay is whole days from due date to today, counted only while a balance is open.
		' Due on the 10th, checked on the 15th with a balance of 50, gives DateDiff = 5. A zero or
		' negative balance falls to Else and gives 0.
		sql.AppendLine("		      When ContaAReceber.Vl_Saldo > 0 Then DateDiff(day,Convert(Date,ContaAReceber.Dt_Vencimento),Convert(Date,GetDate()))")
		sql.AppendLine("		      Else 0")
		sql.AppendLine("	     End As Atraso")
		sql.AppendLine("FROM     ContaAReceber")
		' Both joins are inner, so a title whose person or document type has no matching row is
		' dropped from the view.
		sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
		sql.AppendLine("		 INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Redefines vConsumoCombustivel with ALTER VIEW. The view must already exist, and the
	''' statement stands alone in its batch.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte3Sql() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("ALTER VIEW vConsumoCombustivel")
		sql.AppendLine("AS")
		' The CTE declares its column list up front. Both SELECTs in the UNION must supply these
		' fifteen columns in this order, since UNION matches columns by position.
		sql.AppendLine("with Consumocombustivel_CTE (  ")
		sql.AppendLine("       [Cod Empresa]")
		sql.AppendLine("      ,[Cod Cliente]")
		sql.AppendLine("      ,[Cliente]")
		sql.AppendLine("      ,[Placa]")
		sql.AppendLine("      ,[Emissao]")
		sql.AppendLine("      ,[Cupom Fiscal]")
		sql.AppendLine("      ,[Nota Fiscal]")
		sql.AppendLine("      ,[Numero Fatura]")
		sql.AppendLine("      ,[Produto]")
		sql.AppendLine("      ,[Quantidade]")
		sql.AppendLine("      ,[Total]")
		sql.AppendLine("      ,[Km Anterior]")
		sql.AppendLine("      ,[Km Atual]")
		sql.AppendLine("      ,[Km Rodado]")
		sql.AppendLine("      ,[Consumo km])")
		sql.AppendLine("as  (")
		' This first branch reads fiscal coupons. Nota Fiscal is a NULL placeholder here, and
		' Cupom Fiscal is the NULL placeholder in the second branch.
		sql.AppendLine("SELECT   CupomFiscal.Cd_PessoaUsuaria AS [Cod Empresa], ")
		sql.AppendLine("         CupomFiscal.Cd_Cliente AS [Cod Cliente], ")
		sql.AppendLine("	     Pessoa.Nm_Pessoa AS [Cliente], ")
		sql.AppendLine("         CupomFiscal.Cd_Veiculo AS [Placa], ")
		sql.AppendLine("	     CupomFiscal.Dt_Emissao AS [Emissao], ")
		sql.AppendLine("	     CupomFiscal.No_CupomFiscal AS [Cupom Fiscal], ")
		sql.AppendLine("	     NULL AS [Nota Fiscal], ")
		sql.AppendLine("	     CupomFiscal.Cd_ContaAReceber AS [Numero Fatura], ")
		sql.AppendLine("	     Produto.Nm_Produto AS [Produto],")
		sql.AppendLine("         Sum(ItemCupomFiscal.Qt_Unidade) AS [Quantidade], ")
		' Each item is rounded to cents before its final adjustment is subtracted. Quantity 40.5
		' at 5.499 gives 222.7095, rounded to 222.71; an adjustment of 1.00 leaves 221.71. A NULL
		' adjustment counts as 0 through IsNull.
		sql.AppendLine("	     Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) - IsNull(ItemCupomFiscal.Vl_TotalAltFinalCupom, 0)) AS [Total], ")
		' Km figures appear only when the product's Fl_VendBomba flag is non-zero, with NULL
		' counting as zero. Other products show NULL in all four km columns.
		sql.AppendLine("         CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.No_KmAnterior ")
		sql.AppendLine("	          ELSE NULL ")
		sql.AppendLine("	     END AS [Km Anterior], ")
		sql.AppendLine("	     CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.No_Km ")
		sql.AppendLine("	          ELSE NULL ")
		sql.AppendLine("	     END AS [Km Atual], ")
		' Kilometres driven is the current reading minus the previous one. 1500 and 1200 give 300.
		' A current reading below the previous one, or a NULL reading, gives NULL instead of a
		' negative figure.
		sql.AppendLine("         CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 AND CupomFiscal.No_Km >= CupomFiscal.No_KmAnterior THEN CupomFiscal.No_Km - CupomFiscal.No_KmAnterior ")
		sql.AppendLine("	          ELSE NULL ")
		sql.AppendLine("	     END AS [Km Rodado], ")
		sql.AppendLine("         CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.Qt_MediaKmPorLitro ")
		sql.AppendLine("	          ELSE NULL ")
		sql.AppendLine("	     END AS [Consumo km]")
		' Coupon items are joined on four key columns, company, printer, coupon number and
		' emission date. Products are joined on company and product code, so each item resolves
		' within its own company.
		sql.AppendLine("FROM     CupomFiscal ")
		sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente ")
		sql.AppendLine("	     INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria ")
		sql.AppendLine("	                AND ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora ")
		sql.AppendLine("		  		    AND ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal ")
		sql.AppendLine("		  		    AND ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao ")
		sql.AppendLine("	     INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria ")
		sql.AppendLine("	                AND Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
		' IsNull(...,0) = 0 treats a NULL deletion flag as not deleted, so only rows whose flag is
		' explicitly non-zero are excluded.
		sql.AppendLine("WHERE    IsNull(CupomFiscal.Ic_Excluido, 0) = 0 ")
		sql.AppendLine("         AND IsNull(ItemCupomFiscal.Ic_Excluido, 0) = 0")
		' Grouping by product name and the km columns merges several items of the same product
		' within one coupon into a single row with summed Quantidade and Total.
		sql.AppendLine("GROUP BY CupomFiscal.Cd_PessoaUsuaria, ")
		sql.AppendLine("         CupomFiscal.Cd_Cliente, ")
		sql.AppendLine("		 Pessoa.Nm_Pessoa, ")
		sql.AppendLine("		 CupomFiscal.Cd_Veiculo, ")
		sql.AppendLine("		 CupomFiscal.Dt_Emissao, ")
		sql.AppendLine("		 CupomFiscal.No_CupomFiscal, ")
		sql.AppendLine("		 CupomFiscal.Cd_ContaAReceber, ")
		sql.AppendLine("		 Produto.Nm_Produto, ")
		sql.AppendLine("         Produto.Fl_VendBomba, ")
		sql.AppendLine("		 CupomFiscal.No_KmAnterior, ")
		sql.AppendLine("		 CupomFiscal.No_Km, ")
		sql.AppendLine("		 CupomFiscal.Qt_MediaKmPorLitro")
		sql.AppendLine("")
		' UNION rather than UNION ALL removes rows that are identical in every column across the
		' combined result.
		sql.AppendLine("UNION")
		sql.AppendLine("")
		sql.AppendLine("SELECT   NotaSaida.Cd_PessoaUsuaria AS [Cod Empresa], ")
		sql.AppendLine("         NotaSaida.Cd_Pessoa AS [Cod Cliente], ")
		sql.AppendLine("		 Pessoa.Nm_Pessoa AS [Cliente], ")
		sql.AppendLine("         NotaSaida.Cd_Veiculo AS [Placa], ")
		sql.AppendLine("		 NotaSaida.Dt_Emissao AS [Emissao], ")
		sql.AppendLine("		 NULL AS [Cupom Fiscal], ")
		sql.AppendLine("		 NotaSaida.No_Nota AS [Nota Fiscal], ")
		sql.AppendLine("		 NotaSaida.Cd_ContaAReceber AS [Numero Fatura], ")
		sql.AppendLine("		 Produto.Nm_Produto AS [Produto], ")
		sql.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) AS [Quantidade], ")
		sql.AppendLine("		 Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) AS [Total], ")
		sql.AppendLine("		 CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.No_KmAnterior ")
		sql.AppendLine("		      ELSE NULL ")
		sql.AppendLine("         END AS [Km Anterior], ")
		sql.AppendLine("		 CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.No_Km ")
		sql.AppendLine("		      ELSE NULL ")
		sql.AppendLine("		 END AS [Km Atual], ")
		sql.AppendLine("		 CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 AND NotaSaida.No_Km >= NotaSaida.No_KmAnterior THEN NotaSaida.No_Km - NotaSaida.No_KmAnterior ")
		sql.AppendLine("		      ELSE NULL ")
		sql.AppendLine("		 END AS [Km Rodado], ")
		sql.AppendLine("		 CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.Qt_MediaKmPorLitro ")
		sql.AppendLine("		      ELSE NULL ")
		sql.AppendLine("         END AS [Consumo km]")
		sql.AppendLine("FROM     NotaSaida ")
		sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa ")
		sql.AppendLine("		 INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria ")
		sql.AppendLine("		            AND ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF ")
		sql.AppendLine("					AND ItemNotaSaida.No_Nota = NotaSaida.No_Nota ")
		sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria ")
		sql.AppendLine("		            AND Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
		' The nota branch takes only notes with status 0, 1 or 4 and type 104. Its Total has no
		' final-adjustment deduction, unlike the coupon branch.
		sql.AppendLine("WHERE    NotaSaida.No_StatusNFe IN (0, 1, 4) ")
		sql.AppendLine("         AND NotaSaida.Cd_TipoNF = 104")
		sql.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria, ")
		sql.AppendLine("         NotaSaida.Cd_Pessoa, ")
		sql.AppendLine("		 Pessoa.Nm_Pessoa, ")
		sql.AppendLine("		 NotaSaida.Cd_Veiculo, ")
		sql.AppendLine("		 NotaSaida.Dt_Emissao, ")
		sql.AppendLine("		 NotaSaida.No_Nota, ")
		sql.AppendLine("		 NotaSaida.Cd_ContaAReceber, ")
		sql.AppendLine("		 Produto.Nm_Produto, ")
		sql.AppendLine("		 Produto.Fl_VendBomba, ")
		sql.AppendLine("         No_KmAnterior, ")
		sql.AppendLine("		 No_Km, ")
		sql.AppendLine("		 Qt_KmRodado, ")
		sql.AppendLine("		 Qt_MediaKmPorLitro)")
		sql.AppendLine("")
		' ROW_NUMBER assigns Id in order of company, client and emission date. Rows that tie on
		' all three get numbers in no fixed order, so an Id can change between queries.
		sql.AppendLine("SELECT   ROW_NUMBER() OVER(order by [Cod Empresa],[Cod Cliente],[Emissao]) Id, ")
		sql.AppendLine("         [Cod Empresa],")
		sql.AppendLine("		 [Cod Cliente]")
		sql.AppendLine("        ,[Cliente]")
		sql.AppendLine("        ,[Placa]")
		sql.AppendLine("        ,[Emissao]")
		sql.AppendLine("        ,[Cupom Fiscal]")
		sql.AppendLine("        ,[Nota Fiscal]")
		sql.AppendLine("        ,[Numero Fatura]")
		sql.AppendLine("        ,[Produto]")
		sql.AppendLine("        ,[Quantidade]")
		sql.AppendLine("        ,[Total]")
		sql.AppendLine("        ,[Km Anterior]")
		sql.AppendLine("        ,[Km Atual]")
		sql.AppendLine("        ,[Km Rodado]")
		sql.AppendLine("        ,[Consumo km]")
		sql.AppendLine("FROM     Consumocombustivel_CTE")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Updates Parametro and one PIS tax-group row with fixed values. Neither statement is guarded,
	''' so each run rewrites the same values.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1470SQL() As String

		Dim sql As New System.Text.StringBuilder

		' There is no WHERE clause, so all three minimum-version columns become 1470 in every
		' Parametro row.
		sql.AppendLine("UpDate Parametro")
		sql.AppendLine("Set    No_VersaoMinimaPermitidaPDV = 1470")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = 1470")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial = 1470")
		sql.AppendLine("")
		' Only the row with Cd_GrupoTributacaoPis = 37 changes. If no such row exists, the
		' statement updates nothing and raises no error.
		sql.AppendLine("UPDATE GrupoTributacaoPIS")
		sql.AppendLine("SET    No_CstSaida = 7,")
		sql.AppendLine("       No_NaturezaReceita = 999")
		sql.AppendLine("WHERE  Cd_GrupoTributacaoPis = 37")

		Return sql.ToString

	End Function

	''' <summary>
	''' Copies acquirer transaction numbers from ExtratoTEF into matching TransacaoTEF rows.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte1SQL() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("UPDATE TransacaoTEF")
		sql.AppendLine("SET    TransacaoTEF.No_Transacao = ExtratoTEF.No_TransacaoAdquirente")
		sql.AppendLine("FROM   TransacaoTEF")
		' The join requires company, authorization, amount and transaction number all to match,
		' and the WHERE clause narrows it further. A TransacaoTEF row with no matching extract row
		' is left unchanged.
		sql.AppendLine("       INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                            And ExtratoTEF.Ds_Autorizacao = TransacaoTEF.Ds_Autorizacao")
		sql.AppendLine("                            And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
		' TransacaoTEF.No_Transacao is matched here against the extract's No_TransacaoTefHouse and
		' then overwritten. An updated row stops matching, unless both extract numbers are equal,
		' so a rerun usually leaves it alone.
		sql.AppendLine("                            And ExtratoTEF.No_TransacaoTefHouse = TransacaoTEF.No_Transacao")
		' Only calendar dates are compared. A local transaction time of 23:59 matches an extract
		' entry from any time on that same day.
		sql.AppendLine("                            And CONVERT(Date, ExtratoTEF.Dt_Transacao) = CONVERT(Date, TransacaoTEF.Hr_TransacaoLocal)")
		' The filter mixes columns from both tables. If several extract rows satisfy it for one
		' transaction, SQL Server applies one of their values with no defined choice.
		sql.AppendLine("WHERE No_AndamentoTransacaoTEF IN (11, 12)")
		sql.AppendLine("      And TransacaoTEF.Nm_Rede = 'ER'")
		sql.AppendLine("      And TransacaoTEF.Nm_Bandeira = 'CARDSE'")
		sql.AppendLine("      And ExtratoTEF.Ds_EstadoTransacao = 'Efetuada PDV'")

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns the vNotaSaida definition as a standalone CREATE VIEW with no existence guard.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte2SQL() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("CREATE VIEW vNotaSaida AS")
		sql.AppendLine("SELECT NotaSaida.Cd_PessoaUsuaria As [Cod Empresa],")
		sql.AppendLine("       TipoNF.Cd_TipoNF As [Cod Tipo NF],")
		sql.AppendLine("       TipoNF.Ds_TipoNF As [Tipo NF],")
		sql.AppendLine("       NotaSaida.No_Nota As [Numero NF],")
		sql.AppendLine("       NotaSaida.Cd_Pessoa As [Cod Cliente],")
		sql.AppendLine("	   Pessoa.Nm_Pessoa As [Cliente],")
		sql.AppendLine("	   NotaSaida.Cd_Veiculo As Placa,")
		sql.AppendLine("	   Convert(Date,NotaSaida.Dt_Emissao) As Data,")
		' Convert style 108 renders the time as hh:mi:ss. An emission stored at exactly midnight
		' is reported as NULL in Hora; any other time is returned as text, for example '14:30:05'.
		sql.AppendLine("	   Case When Convert(Varchar,NotaSaida.Dt_Emissao,108) = '00:00:00' Then NULL")
		sql.AppendLine("	        Else Convert(Varchar,NotaSaida.Dt_Emissao,108) ")
		sql.AppendLine("	   End As Hora,")
		sql.AppendLine("	   Convert(Date,NotaSaida.Dt_Vencimento) As Vencimento,")
		' The CASE maps the listed operation codes to labels. It has no Else, so any other code
		' yields NULL in Operacao.
		sql.AppendLine("       Case NotaSaida.Cd_Operacao")
		sql.AppendLine("	        When 10 Then 'VENDA'")
		sql.AppendLine("			When 11 Then 'VENDA IMOBILIZADO'")
		sql.AppendLine("            When 12 Then 'TRANSF FILIAIS'")
		sql.AppendLine("            When 13 Then 'PERDA DETERIORAÇÃO'")
		sql.AppendLine("            When 30 Then 'DEVOLUCAO COMPRAS'")
		sql.AppendLine("            When 31 Then 'DEVOLUCAO COMODATO'")
		sql.AppendLine("            When 32 Then 'DEVOLUCAO DEMONSTRACAO'")
		sql.AppendLine("            When 33 Then 'DEVOLUCAO GARANTIA'")
		sql.AppendLine("            When 34 Then 'DEVOLUCAO CONSIGNACAO'")
		sql.AppendLine("            When 35 Then 'NOTA COMPLEMENTAR'")
		sql.AppendLine("            When 81 Then 'BONIFICAÇÃO OU BRINDE'")
		sql.AppendLine("            When 90 Then 'OUTRAS SAIDAS'")
		sql.AppendLine("            When 91 Then 'NOTA FATURAMENTO'")
		sql.AppendLine("            When 92 Then 'REMESSA CONSERTO'")
		sql.AppendLine("            When 93 Then 'RECLAMAÇÃO GARANTIA'")
		sql.AppendLine("            When 94 Then 'VENDA ENTREGA FUTURA'")
		sql.AppendLine("            When 95 Then 'REMESSA CONSIGNAÇÃO'")
		sql.AppendLine("	   End As Operacao,")
		sql.AppendLine("	   Cd_ContaAReceber As Fatura,")
		sql.AppendLine("	   NotaSaida.Vl_TotalLiquido As Total")
		sql.AppendLine("FROM   NotaSaida")
		' The left join keeps notes whose Cd_Pessoa has no Pessoa row; those notes show NULL in
		' Cliente.
		sql.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
		' TipoNF is joined on company and type code, and the join is inner, so a note without a
		' matching type row for its own company is dropped.
		sql.AppendLine("	   INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
		sql.AppendLine("	              And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Adds Dt_Afericao to Abastecimento when it is missing, then sets the filter of report 262 to
	''' 1.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte3SQL() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("If Not Exists(Select *")
		sql.AppendLine("              From INFORMATION_SCHEMA.Columns")
		sql.AppendLine("	          Where TABLE_NAME = 'Abastecimento'")
		sql.AppendLine("                     And COLUMN_NAME = 'Dt_Afericao')")
		sql.AppendLine("ALTER TABLE Abastecimento")
		sql.AppendLine("ADD Dt_Afericao Datetime")
		sql.AppendLine("")
		' This UPDATE is unguarded and reapplies the same value on every run; with no report 262
		' it changes nothing.
		sql.AppendLine("UPDATE Relatorio")
		sql.AppendLine("SET    Cd_FiltroRelatorio = 1")
		sql.AppendLine("WHERE  Cd_Relatorio = 262")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Adds the Cd_Caixa column to TransacaoTEF and then a foreign key from it to Caixa. The column
	''' is added first because the constraint refers to it.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte4SQL() As String

		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("IF Not Exists(Select *")
		sql.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
		sql.AppendLine("			  Where  TABLE_NAME = 'TransacaoTEF'")
		sql.AppendLine("			         And COLUMN_NAME = 'Cd_Caixa')")
		sql.AppendLine("ALTER TABLE TransacaoTEF")
		sql.AppendLine("Add Cd_Caixa Int NULL")
		sql.AppendLine("")
		' The constraint check searches sys.objects by name alone across the database, not limited
		' to TransacaoTEF.
		sql.AppendLine("IF Not Exists(Select *")
		sql.AppendLine("              From    sys.objects As A")
		sql.AppendLine("			  Where   A.name = 'Caixa_TransacaoTEF')")
		' WITH CHECK validates existing rows when the constraint is created. The new column is
		' NULL on existing rows, and SQL Server does not check NULL foreign-key values, so those
		' rows pass.
		sql.AppendLine("ALTER TABLE TransacaoTEF  WITH CHECK ADD  CONSTRAINT Caixa_TransacaoTEF FOREIGN KEY(Cd_Caixa)")
		sql.AppendLine("REFERENCES Caixa (Cd_Caixa)")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Sets one flag column on Usuario rows.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1473Parte1SQL() As String

		Dim sql As New System.Text.StringBuilder

		' There is no WHERE clause, so FlCProdutos_C becomes 1 for every user on each run.
		sql.AppendLine("UpDate Usuario")
		sql.AppendLine("Set    FlCProdutos_C = 1")

		Return sql.ToString

	End Function

End Class
