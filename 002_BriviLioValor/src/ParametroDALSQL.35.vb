' Builds, as plain strings, the T-SQL for three reporting views: vConsumoCombustivel,
' vContaAReceber and vNotaSaida. Each view comes from a pair of shared functions. In each pair,
' one function returns ALTER VIEW and the other returns CREATE VIEW, with exactly the same body.
' Under SQL Server rules the ALTER text only runs when the view already exists and the CREATE text
' only runs when it does not, so a caller must pick the matching one. No function touches a
' connection or shares state, so they can be called in any order and any number of times.
Partial Friend Class ParametroDALSQL

#Region "Método _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2SQL"
    ''' <summary>
    ''' Returns the ALTER VIEW form of vConsumoCombustivel, built line by line. Every fragment goes
    ''' through AppendLine, and the resulting line breaks are the only separator between some
    ''' tokens. For example, "AS" and the following "with" would fuse into "ASwith" if the calls
    ''' were switched to Append.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2SQL() As String
        Dim _builder As New Text.StringBuilder
        _builder.AppendLine("ALTER VIEW vConsumoCombustivel")
        _builder.AppendLine("AS")
        ' The column list given to the CTE names the output columns by position, so both SELECT
        ' branches of the UNION must keep exactly these fifteen columns in this order. Adding or
        ' moving a column in one branch only would break the view.
        _builder.AppendLine("with Consumocombustivel_CTE (  [Cod Empresa]")
        _builder.AppendLine("      ,[Cod Cliente]")
        _builder.AppendLine("      ,[Cliente]")
        _builder.AppendLine("      ,[Placa]")
        _builder.AppendLine("      ,[Emissao]")
        _builder.AppendLine("      ,[Cupom Fiscal]")
        _builder.AppendLine("      ,[Nota Fiscal]")
        _builder.AppendLine("      ,[Numero Fatura]")
        _builder.AppendLine("      ,[Produto]")
        _builder.AppendLine("      ,[Quantidade]")
        _builder.AppendLine("      ,[Total]")
        _builder.AppendLine("      ,[Km Anterior]")
        _builder.AppendLine("      ,[Km Atual]")
        _builder.AppendLine("      ,[Km Rodado]")
        _builder.AppendLine("      ,[Consumo km])")
        _builder.AppendLine("")
        _builder.AppendLine("	  as  (")
        _builder.AppendLine("")
        ' The first branch reads fiscal coupons and their items; [Nota Fiscal] is a literal NULL
        ' here, so coupon rows are told apart from invoice rows by which of the two document
        ' columns is filled.
        _builder.AppendLine("SELECT       CupomFiscal.Cd_PessoaUsuaria AS [Cod Empresa], CupomFiscal.Cd_Cliente AS [Cod Cliente], Pessoa.Nm_Pessoa AS [Cliente], ")
        _builder.AppendLine("CupomFiscal.Cd_Veiculo AS [Placa], CupomFiscal.Dt_Emissao AS [Emissao], CupomFiscal.No_CupomFiscal AS [Cupom Fiscal], NULL AS [Nota Fiscal], CupomFiscal.Cd_ContaAReceber AS [Numero Fatura], Produto.Nm_Produto AS [Produto],")
        ' Each item total is rounded to two decimals before the Vl_TotalAltFinalCupom adjustment
        ' is taken off, and NULL adjustments count as zero. For example, 10.5 × 5.899 = 61.9395
        ' rounds to 61.94, minus an adjustment of 1.00 gives 60.94, and the item totals are then
        ' summed per group.
        _builder.AppendLine(" Sum(ItemCupomFiscal.Qt_Unidade) AS [Quantidade], Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) - IsNull(ItemCupomFiscal.Vl_TotalAltFinalCupom, 0)) AS [Total], ")
        ' The km and consumption columns are filled only when Produto.Fl_VendBomba is nonzero,
        ' with NULL treated as zero. For every other product they are NULL, even when the coupon
        ' itself carries km readings.
        _builder.AppendLine("CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.No_KmAnterior ELSE NULL END AS [Km Anterior], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.No_Km ELSE NULL END AS [Km Atual], ")
        ' The distance is given only when the current reading is not below the previous one. For
        ' example, 12500 against 12000 gives 500, while 11900 against 12000 gives NULL. If either
        ' reading is NULL, the comparison is unknown and the result is NULL too.
        _builder.AppendLine("CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 AND CupomFiscal.No_Km >= CupomFiscal.No_KmAnterior THEN CupomFiscal.No_Km - CupomFiscal.No_KmAnterior ELSE NULL END AS [Km Rodado], ")
        _builder.AppendLine("CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.Qt_MediaKmPorLitro ELSE NULL END AS [Consumo km]")
        _builder.AppendLine("FROM            CupomFiscal INNER JOIN")
        _builder.AppendLine("                         Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente INNER JOIN")
        ' Items are matched to their coupon on all four of company, printer, coupon number and
        ' issue date, so two coupons that share a number on different printers or dates keep their
        ' items apart.
        _builder.AppendLine("                         ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria AND ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora AND ")
        _builder.AppendLine("                         ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal AND ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao INNER JOIN")
        _builder.AppendLine("                         Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria AND Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' Coupons and items with a nonzero Ic_Excluido are left out, and a NULL flag counts as
        ' zero, so such rows stay in.
        _builder.AppendLine("WHERE        IsNull(CupomFiscal.Ic_Excluido, 0) = 0 AND IsNull(ItemCupomFiscal.Ic_Excluido, 0) = 0")
        ' The grouping collapses all items of one coupon that share a product name into one row,
        ' with summed quantity and total. The km fields are part of the key, which is valid
        ' because they come from the coupon header and are the same on every item of it.
        _builder.AppendLine("GROUP BY CupomFiscal.Cd_PessoaUsuaria, CupomFiscal.Cd_Cliente, Pessoa.Nm_Pessoa, CupomFiscal.Cd_Veiculo, CupomFiscal.Dt_Emissao, CupomFiscal.No_CupomFiscal, CupomFiscal.Cd_ContaAReceber, Produto.Nm_Produto, ")
        _builder.AppendLine("                         Produto.Fl_VendBomba, CupomFiscal.No_KmAnterior, CupomFiscal.No_Km, CupomFiscal.Qt_MediaKmPorLitro")
        ' UNION, unlike UNION ALL, also removes duplicate rows. If two result rows match on all
        ' fifteen columns, only one of them reaches the view.
        _builder.AppendLine("UNION")
        ' The second branch reads invoices (NotaSaida) in the same column layout. [Cupom Fiscal]
        ' is a literal NULL, and the customer comes from NotaSaida.Cd_Pessoa instead of a client
        ' column.
        _builder.AppendLine("SELECT        NotaSaida.Cd_PessoaUsuaria AS [Cod Empresa], NotaSaida.Cd_Pessoa AS [Cod Cliente], Pessoa.Nm_Pessoa AS [Cliente], ")
        _builder.AppendLine("NotaSaida.Cd_Veiculo AS [Placa], NotaSaida.Dt_Emissao AS [Emissao], NULL AS [Cupom Fiscal], NotaSaida.No_Nota AS [Nota Fiscal], NotaSaida.Cd_ContaAReceber AS [Numero Fatura], Produto.Nm_Produto AS [Produto], ")
        ' Unlike the coupon branch, invoice item totals have no adjustment taken off. Each item is
        ' only rounded to two decimals and then summed, for example 3 × 4.333 = 12.999 becomes
        ' 13.00.
        _builder.AppendLine("Sum(ItemNotaSaida.Qt_Unidade) AS [Quantidade], Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) AS [Total], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.No_KmAnterior ELSE NULL ")
        _builder.AppendLine("END AS [Km Anterior], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.No_Km ELSE NULL END AS [Km Atual], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 AND ")
        _builder.AppendLine("NotaSaida.No_Km >= NotaSaida.No_KmAnterior THEN NotaSaida.No_Km - NotaSaida.No_KmAnterior ELSE NULL END AS [Km Rodado], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.Qt_MediaKmPorLitro ELSE NULL ")
        _builder.AppendLine("END AS [Consumo km]")
        _builder.AppendLine("FROM            NotaSaida INNER JOIN")
        _builder.AppendLine("                         Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa INNER JOIN")
        ' Invoice items are matched on company, invoice type and invoice number; the issue date is
        ' not part of this key.
        _builder.AppendLine("                         ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria AND ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF AND ItemNotaSaida.No_Nota = NotaSaida.No_Nota INNER JOIN")
        _builder.AppendLine("                         Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria AND Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' Only invoices whose No_StatusNFe is one of the listed values and whose Cd_TipoNF equals
        ' the literal 104 are included. The join above carries that same type through to the
        ' items.
        _builder.AppendLine("WHERE        NotaSaida.No_StatusNFe IN (0, 1, 4) AND NotaSaida.Cd_TipoNF = 104")
        ' The invoice grouping also lists Qt_KmRodado, which is not selected, so rows that differ
        ' only in that column stay as separate groups.
        _builder.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria, NotaSaida.Cd_Pessoa, Pessoa.Nm_Pessoa, NotaSaida.Cd_Veiculo, NotaSaida.Dt_Emissao, NotaSaida.No_Nota, NotaSaida.Cd_ContaAReceber, Produto.Nm_Produto, Produto.Fl_VendBomba, ")
        _builder.AppendLine("                         No_KmAnterior, No_Km, Qt_KmRodado, Qt_MediaKmPorLitro")
        _builder.AppendLine(")")
        _builder.AppendLine("")
        ' Id is a row number ordered by company, client and issue date. Rows tied on all three
        ' have no fixed order among themselves, so the Id of a given row can change between
        ' queries or after data changes and should not be stored as a key.
        _builder.AppendLine("SELECT ROW_NUMBER() OVER(order by [Cod Empresa],[Cod Cliente],[Emissao]) Id, [Cod Empresa],[Cod Cliente]")
        _builder.AppendLine("      ,[Cliente]")
        _builder.AppendLine("      ,[Placa]")
        _builder.AppendLine("      ,[Emissao]")
        _builder.AppendLine("      ,[Cupom Fiscal]")
        _builder.AppendLine("      ,[Nota Fiscal]")
        _builder.AppendLine("      ,[Numero Fatura]")
        _builder.AppendLine("      ,[Produto]")
        _builder.AppendLine("      ,[Quantidade]")
        _builder.AppendLine("      ,[Total]")
        _builder.AppendLine("      ,[Km Anterior]")
        _builder.AppendLine("      ,[Km Atual]")
        _builder.AppendLine("      ,[Km Rodado]")
        _builder.AppendLine("      ,[Consumo km]")
        _builder.AppendLine("")
        _builder.AppendLine("FROM Consumocombustivel_CTE")
        _builder.AppendLine("")
        ' Returns the finished script; nothing is executed here.
        Return _builder.ToString
    End Function

#End Region

#Region "Método _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte22SQL"
    ''' <summary>
    ''' Returns the CREATE VIEW twin of the vConsumoCombustivel script above. The body is identical,
    ''' so any change to one of them has to be copied to the other or the two ways of producing the
    ''' view will drift apart.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte22SQL() As String
        Dim _builder As New Text.StringBuilder
        ' Under SQL Server rules CREATE VIEW must be the first statement of its batch and fails if
        ' the view already exists. This string therefore fits only a database where
        ' vConsumoCombustivel is absent.
        _builder.AppendLine("CREATE VIEW vConsumoCombustivel")
        _builder.AppendLine("AS")
        _builder.AppendLine("with Consumocombustivel_CTE (  [Cod Empresa]")
        _builder.AppendLine("      ,[Cod Cliente]")
        _builder.AppendLine("      ,[Cliente]")
        _builder.AppendLine("      ,[Placa]")
        _builder.AppendLine("      ,[Emissao]")
        _builder.AppendLine("      ,[Cupom Fiscal]")
        _builder.AppendLine("      ,[Nota Fiscal]")
        _builder.AppendLine("      ,[Numero Fatura]")
        _builder.AppendLine("      ,[Produto]")
        _builder.AppendLine("      ,[Quantidade]")
        _builder.AppendLine("      ,[Total]")
        _builder.AppendLine("      ,[Km Anterior]")
        _builder.AppendLine("      ,[Km Atual]")
        _builder.AppendLine("      ,[Km Rodado]")
        _builder.AppendLine("      ,[Consumo km])")
        _builder.AppendLine("")
        _builder.AppendLine("	  as  (")
        _builder.AppendLine("")
        _builder.AppendLine("SELECT       CupomFiscal.Cd_PessoaUsuaria AS [Cod Empresa], CupomFiscal.Cd_Cliente AS [Cod Cliente], Pessoa.Nm_Pessoa AS [Cliente], ")
        _builder.AppendLine("CupomFiscal.Cd_Veiculo AS [Placa], CupomFiscal.Dt_Emissao AS [Emissao], CupomFiscal.No_CupomFiscal AS [Cupom Fiscal], NULL AS [Nota Fiscal], CupomFiscal.Cd_ContaAReceber AS [Numero Fatura], Produto.Nm_Produto AS [Produto],")
        ' The same total rule as in the ALTER version: round each item to two decimals, subtract
        ' the NULL-as-zero adjustment, then sum.
        _builder.AppendLine(" Sum(ItemCupomFiscal.Qt_Unidade) AS [Quantidade], Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) - IsNull(ItemCupomFiscal.Vl_TotalAltFinalCupom, 0)) AS [Total], ")
        _builder.AppendLine("CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.No_KmAnterior ELSE NULL END AS [Km Anterior], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.No_Km ELSE NULL END AS [Km Atual], ")
        _builder.AppendLine("CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 AND CupomFiscal.No_Km >= CupomFiscal.No_KmAnterior THEN CupomFiscal.No_Km - CupomFiscal.No_KmAnterior ELSE NULL END AS [Km Rodado], ")
        _builder.AppendLine("CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN CupomFiscal.Qt_MediaKmPorLitro ELSE NULL END AS [Consumo km]")
        _builder.AppendLine("FROM            CupomFiscal INNER JOIN")
        _builder.AppendLine("                         Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente INNER JOIN")
        _builder.AppendLine("                         ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria AND ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora AND ")
        _builder.AppendLine("                         ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal AND ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao INNER JOIN")
        _builder.AppendLine("                         Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria AND Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        _builder.AppendLine("WHERE        IsNull(CupomFiscal.Ic_Excluido, 0) = 0 AND IsNull(ItemCupomFiscal.Ic_Excluido, 0) = 0")
        _builder.AppendLine("GROUP BY CupomFiscal.Cd_PessoaUsuaria, CupomFiscal.Cd_Cliente, Pessoa.Nm_Pessoa, CupomFiscal.Cd_Veiculo, CupomFiscal.Dt_Emissao, CupomFiscal.No_CupomFiscal, CupomFiscal.Cd_ContaAReceber, Produto.Nm_Produto, ")
        _builder.AppendLine("                         Produto.Fl_VendBomba, CupomFiscal.No_KmAnterior, CupomFiscal.No_Km, CupomFiscal.Qt_MediaKmPorLitro")
        ' This UNION likewise collapses fully identical rows from either branch.
        _builder.AppendLine("UNION")
        _builder.AppendLine("SELECT        NotaSaida.Cd_PessoaUsuaria AS [Cod Empresa], NotaSaida.Cd_Pessoa AS [Cod Cliente], Pessoa.Nm_Pessoa AS [Cliente], ")
        _builder.AppendLine("NotaSaida.Cd_Veiculo AS [Placa], NotaSaida.Dt_Emissao AS [Emissao], NULL AS [Cupom Fiscal], NotaSaida.No_Nota AS [Nota Fiscal], NotaSaida.Cd_ContaAReceber AS [Numero Fatura], Produto.Nm_Produto AS [Produto], ")
        _builder.AppendLine("Sum(ItemNotaSaida.Qt_Unidade) AS [Quantidade], Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) AS [Total], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.No_KmAnterior ELSE NULL ")
        _builder.AppendLine("END AS [Km Anterior], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.No_Km ELSE NULL END AS [Km Atual], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 AND ")
        _builder.AppendLine("NotaSaida.No_Km >= NotaSaida.No_KmAnterior THEN NotaSaida.No_Km - NotaSaida.No_KmAnterior ELSE NULL END AS [Km Rodado], CASE WHEN IsNull(Produto.Fl_VendBomba, 0) <> 0 THEN NotaSaida.Qt_MediaKmPorLitro ELSE NULL ")
        _builder.AppendLine("END AS [Consumo km]")
        _builder.AppendLine("FROM            NotaSaida INNER JOIN")
        _builder.AppendLine("                         Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa INNER JOIN")
        _builder.AppendLine("                         ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria AND ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF AND ItemNotaSaida.No_Nota = NotaSaida.No_Nota INNER JOIN")
        _builder.AppendLine("                         Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria AND Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' The same literal status and type filter as in the ALTER version, so both scripts define
        ' a view over the same rows.
        _builder.AppendLine("WHERE        NotaSaida.No_StatusNFe IN (0, 1, 4) AND NotaSaida.Cd_TipoNF = 104")
        _builder.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria, NotaSaida.Cd_Pessoa, Pessoa.Nm_Pessoa, NotaSaida.Cd_Veiculo, NotaSaida.Dt_Emissao, NotaSaida.No_Nota, NotaSaida.Cd_ContaAReceber, Produto.Nm_Produto, Produto.Fl_VendBomba, ")
        _builder.AppendLine("                         No_KmAnterior, No_Km, Qt_KmRodado, Qt_MediaKmPorLitro")
        _builder.AppendLine(")")
        _builder.AppendLine("")
        ' The same unstable row-number Id, ordered by company, client and issue date.
        _builder.AppendLine("SELECT ROW_NUMBER() OVER(order by [Cod Empresa],[Cod Cliente],[Emissao]) Id, [Cod Empresa],[Cod Cliente]")
        _builder.AppendLine("      ,[Cliente]")
        _builder.AppendLine("      ,[Placa]")
        _builder.AppendLine("      ,[Emissao]")
        _builder.AppendLine("      ,[Cupom Fiscal]")
        _builder.AppendLine("      ,[Nota Fiscal]")
        _builder.AppendLine("      ,[Numero Fatura]")
        _builder.AppendLine("      ,[Produto]")
        _builder.AppendLine("      ,[Quantidade]")
        _builder.AppendLine("      ,[Total]")
        _builder.AppendLine("      ,[Km Anterior]")
        _builder.AppendLine("      ,[Km Atual]")
        _builder.AppendLine("      ,[Km Rodado]")
        _builder.AppendLine("      ,[Consumo km]")
        _builder.AppendLine("")
        _builder.AppendLine("FROM Consumocombustivel_CTE")
        _builder.AppendLine("")
        Return _builder.ToString
    End Function

#End Region

#Region "Método _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3SQL"
    ''' <summary>
    ''' Returns the ALTER VIEW form of vContaAReceber, which gives one row per receivable with its
    ''' customer and document type. Both joins are inner joins, so a receivable whose Pessoa or
    ''' TipoContaAReceber row is missing does not appear.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3SQL() As String
        Dim _builder As New Text.StringBuilder
        _builder.AppendLine("ALTER VIEW vContaAReceber")
        _builder.AppendLine("AS")
        ' Unlike the other views, Id here is the receivable's own key rather than a computed row
        ' number, so it stays the same across queries.
        _builder.AppendLine("SELECT   ContaAReceber.Cd_ContaAreceber As Id,")
        _builder.AppendLine("         ContaAReceber.Cd_PessoaUsuaria As [Cod Empresa],")
        _builder.AppendLine("         ContaAReceber.Cd_Pessoa As [Cod Cliente],")
        _builder.AppendLine("		 Pessoa.Nm_Pessoa As [Cliente],")
        _builder.AppendLine("		 TipoContaAReceber.Nm_ContaReceber As [Tipo Documento],")
        _builder.AppendLine("		 ContaAReceber.Nm_IdDocumento As [Documento],")
        ' The emission and due dates are cut to Date, so any time of day is dropped from the view.
        _builder.AppendLine("		 Convert(Date,ContaAReceber.Dt_Emissao) As [Emissao],")
        _builder.AppendLine("		 Convert(Date,ContaAReceber.Dt_Vencimento) As [Vencimento],")
        _builder.AppendLine("		 ContaAReceber.Vl_Debito As Valor,")
        _builder.AppendLine("		 ContaAReceber.Vl_Pagamentos As Pago,")
        _builder.AppendLine("		 ContaAReceber.Vl_Saldo As Saldo,")
        _builder.AppendLine("		 No_SituacaoPagamento As [cod situacao],")
        ' Payment status codes 0 to 3 map to text, and 0 gives an empty string. Any other code
        ' matches no WHEN and yields NULL.
        _builder.AppendLine("		 Case No_SituacaoPagamento")
        _builder.AppendLine("		      When 0 Then ''")
        _builder.AppendLine("			  When 1 Then 'PENDENTE'")
        _builder.AppendLine("			  When 2 Then 'PAGO PARCIALMENTE'")
        _builder.AppendLine("			  When 3 Then 'LIQUIDADO'")
        _builder.AppendLine("		 End As Situacao,")
        ' Delay in days: 0 while the due date is today or later; otherwise the day count since the
        ' due date if a balance remains; otherwise 0. For example, a receivable due ten days
        ' before today with a balance of 50 gives 10, and the same receivable fully paid gives 0.
        _builder.AppendLine("		 Case When Convert(Date,ContaAReceber.Dt_Vencimento) >= Convert(Date,GetDate()) Then 0")
        ' Both sides are converted to Date before DateDiff, so the count is in whole calendar days
        ' and the time of the due date or of GetDate does not change it.
        _builder.AppendLine("		      When ContaAReceber.Vl_Saldo > 0 Then DateDiff(day,Convert(Date,ContaAReceber.Dt_Vencimento),Convert(Date,GetDate()))")
        _builder.AppendLine("		      Else 0")
        _builder.AppendLine("	     End As Atraso")
        _builder.AppendLine("FROM     ContaAReceber")
        ' The customer is joined only on Cd_Pessoa, without the company code, unlike the product
        ' and invoice type joins elsewhere in this class.
        _builder.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        _builder.AppendLine("		 INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        _builder.AppendLine("")
        Return _builder.ToString
    End Function

#End Region

#Region "Método _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte33SQL"
    ''' <summary>
    ''' Returns the CREATE VIEW twin of the vContaAReceber script, with the same body. It fits only
    ''' a database where the view does not yet exist, and it must be kept in step with the ALTER
    ''' version.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte33SQL() As String
        Dim _builder As New Text.StringBuilder
        ' CREATE VIEW fails if vContaAReceber already exists, and under SQL Server rules it must
        ' start its own batch.
        _builder.AppendLine("CREATE VIEW vContaAReceber")
        _builder.AppendLine("AS")
        _builder.AppendLine("SELECT   ContaAReceber.Cd_ContaAreceber As Id,")
        _builder.AppendLine("         ContaAReceber.Cd_PessoaUsuaria As [Cod Empresa],")
        _builder.AppendLine("         ContaAReceber.Cd_Pessoa As [Cod Cliente],")
        _builder.AppendLine("		 Pessoa.Nm_Pessoa As [Cliente],")
        _builder.AppendLine("		 TipoContaAReceber.Nm_ContaReceber As [Tipo Documento],")
        _builder.AppendLine("		 ContaAReceber.Nm_IdDocumento As [Documento],")
        _builder.AppendLine("		 Convert(Date,ContaAReceber.Dt_Emissao) As [Emissao],")
        _builder.AppendLine("		 Convert(Date,ContaAReceber.Dt_Vencimento) As [Vencimento],")
        _builder.AppendLine("		 ContaAReceber.Vl_Debito As Valor,")
        _builder.AppendLine("		 ContaAReceber.Vl_Pagamentos As Pago,")
        _builder.AppendLine("		 ContaAReceber.Vl_Saldo As Saldo,")
        _builder.AppendLine("		 No_SituacaoPagamento As [cod situacao],")
        _builder.AppendLine("		 Case No_SituacaoPagamento")
        _builder.AppendLine("		      When 0 Then ''")
        _builder.AppendLine("			  When 1 Then 'PENDENTE'")
        _builder.AppendLine("			  When 2 Then 'PAGO PARCIALMENTE'")
        _builder.AppendLine("			  When 3 Then 'LIQUIDADO'")
        _builder.AppendLine("		 End As Situacao,")
        ' The same delay rule as in the ALTER version, computed against GetDate each time the view
        ' is read, so Atraso for the same row grows day by day.
        _builder.AppendLine("		 Case When Convert(Date,ContaAReceber.Dt_Vencimento) >= Convert(Date,GetDate()) Then 0")
        _builder.AppendLine("		      When ContaAReceber.Vl_Saldo > 0 Then DateDiff(day,Convert(Date,ContaAReceber.Dt_Vencimento),Convert(Date,GetDate()))")
        _builder.AppendLine("		      Else 0")
        _builder.AppendLine("	     End As Atraso")
        _builder.AppendLine("FROM     ContaAReceber")
        _builder.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        _builder.AppendLine("		 INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        _builder.AppendLine("")
        Return _builder.ToString
    End Function

#End Region

#Region "Método _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4SQL"
    ''' <summary>
    ''' Returns the ALTER VIEW form of vNotaSaida, which gives one row per invoice with its type,
    ''' customer, date, time, operation text, invoice reference and net total.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4SQL() As String
        Dim _builder As New Text.StringBuilder
        _builder.AppendLine("ALTER VIEW vNotaSaida AS")
        ' Id is a row number ordered by invoice number, company and customer. Invoices that tie on
        ' these three, for example the same number under different types, have no fixed relative
        ' order, so Id is not a stable key.
        _builder.AppendLine("SELECT  ROW_NUMBER() OVER(order by NotaSaida.No_Nota,NotaSaida.Cd_PessoaUsuaria,notaSaida.Cd_Pessoa) Id,")
        _builder.AppendLine("       NotaSaida.Cd_PessoaUsuaria As [Cod Empresa],")
        _builder.AppendLine("       TipoNF.Cd_TipoNF As [Cod Tipo NF],")
        _builder.AppendLine("       TipoNF.Ds_TipoNF As [Tipo NF],")
        _builder.AppendLine("       NotaSaida.No_Nota As [Numero NF],")
        _builder.AppendLine("       NotaSaida.Cd_Pessoa As [Cod Cliente],")
        _builder.AppendLine("	   Pessoa.Nm_Pessoa As [Cliente],")
        _builder.AppendLine("	   NotaSaida.Cd_Veiculo As Placa,")
        _builder.AppendLine("	   Convert(Date,NotaSaida.Dt_Emissao) As Data,")
        ' Style 108 formats the time as hh:mi:ss. An issue time of exactly 00:00:00 becomes NULL,
        ' so a date stored without a time and one issued exactly at midnight both show no Hora.
        _builder.AppendLine("	   Case When Convert(Varchar,NotaSaida.Dt_Emissao,108) = '00:00:00' Then NULL")
        _builder.AppendLine("	        Else Convert(Varchar,NotaSaida.Dt_Emissao,108) ")
        _builder.AppendLine("	   End As Hora,")
        _builder.AppendLine("	   Convert(Date,NotaSaida.Dt_Vencimento) As Vencimento,")
        ' Operation codes are turned into text here. Any code not listed matches no WHEN and
        ' yields a NULL Operacao; the invoice itself stays in the view.
        _builder.AppendLine("       Case NotaSaida.Cd_Operacao")
        _builder.AppendLine("	        When 10 Then 'VENDA'")
        _builder.AppendLine("			When 11 Then 'VENDA IMOBILIZADO'")
        _builder.AppendLine("            When 12 Then 'TRANSF FILIAIS'")
        _builder.AppendLine("            When 13 Then 'PERDA DETERIORAÇÃO'")
        _builder.AppendLine("            When 30 Then 'DEVOLUCAO COMPRAS'")
        _builder.AppendLine("            When 31 Then 'DEVOLUCAO COMODATO'")
        _builder.AppendLine("            When 32 Then 'DEVOLUCAO DEMONSTRACAO'")
        _builder.AppendLine("            When 33 Then 'DEVOLUCAO GARANTIA'")
        _builder.AppendLine("            When 34 Then 'DEVOLUCAO CONSIGNACAO'")
        _builder.AppendLine("            When 35 Then 'NOTA COMPLEMENTAR'")
        _builder.AppendLine("            When 81 Then 'BONIFICAÇÃO OU BRINDE'")
        _builder.AppendLine("            When 90 Then 'OUTRAS SAIDAS'")
        _builder.AppendLine("            When 91 Then 'NOTA FATURAMENTO'")
        _builder.AppendLine("            When 92 Then 'REMESSA CONSERTO'")
        _builder.AppendLine("            When 93 Then 'RECLAMAÇÃO GARANTIA'")
        _builder.AppendLine("            When 94 Then 'VENDA ENTREGA FUTURA'")
        _builder.AppendLine("            When 95 Then 'REMESSA CONSIGNAÇÃO'")
        _builder.AppendLine("	   End As Operacao,")
        _builder.AppendLine("	   Cd_ContaAReceber As Fatura,")
        _builder.AppendLine("	   NotaSaida.Vl_TotalLiquido As Total")
        _builder.AppendLine("FROM   NotaSaida")
        ' The customer is a LEFT JOIN, so an invoice without a matching Pessoa row still appears,
        ' with a NULL Cliente.
        _builder.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        ' The invoice type is an INNER JOIN on company and type code, so an invoice whose type has
        ' no TipoNF row for its company is left out of the view.
        _builder.AppendLine("	   INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _builder.AppendLine("	              And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _builder.AppendLine("")
        Return _builder.ToString
    End Function

#End Region

#Region "Método _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte44SQL"
    ''' <summary>
    ''' Returns the CREATE VIEW twin of the vNotaSaida script, with the same body. It fits only a
    ''' database where the view is absent, and it must change together with the ALTER version.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte44SQL() As String
        Dim _builder As New Text.StringBuilder
        ' CREATE VIEW must be the first statement of its batch and fails if vNotaSaida already
        ' exists.
        _builder.AppendLine("CREATE VIEW vNotaSaida AS")
        _builder.AppendLine("SELECT  ROW_NUMBER() OVER(order by NotaSaida.No_Nota,NotaSaida.Cd_PessoaUsuaria,notaSaida.Cd_Pessoa) Id,")
        _builder.AppendLine("       NotaSaida.Cd_PessoaUsuaria As [Cod Empresa],")
        _builder.AppendLine("       TipoNF.Cd_TipoNF As [Cod Tipo NF],")
        _builder.AppendLine("       TipoNF.Ds_TipoNF As [Tipo NF],")
        _builder.AppendLine("       NotaSaida.No_Nota As [Numero NF],")
        _builder.AppendLine("       NotaSaida.Cd_Pessoa As [Cod Cliente],")
        _builder.AppendLine("	   Pessoa.Nm_Pessoa As [Cliente],")
        _builder.AppendLine("	   NotaSaida.Cd_Veiculo As Placa,")
        _builder.AppendLine("	   Convert(Date,NotaSaida.Dt_Emissao) As Data,")
        _builder.AppendLine("	   Case When Convert(Varchar,NotaSaida.Dt_Emissao,108) = '00:00:00' Then NULL")
        _builder.AppendLine("	        Else Convert(Varchar,NotaSaida.Dt_Emissao,108) ")
        _builder.AppendLine("	   End As Hora,")
        _builder.AppendLine("	   Convert(Date,NotaSaida.Dt_Vencimento) As Vencimento,")
        _builder.AppendLine("       Case NotaSaida.Cd_Operacao")
        _builder.AppendLine("	        When 10 Then 'VENDA'")
        _builder.AppendLine("			When 11 Then 'VENDA IMOBILIZADO'")
        _builder.AppendLine("            When 12 Then 'TRANSF FILIAIS'")
        _builder.AppendLine("            When 13 Then 'PERDA DETERIORAÇÃO'")
        _builder.AppendLine("            When 30 Then 'DEVOLUCAO COMPRAS'")
        _builder.AppendLine("            When 31 Then 'DEVOLUCAO COMODATO'")
        _builder.AppendLine("            When 32 Then 'DEVOLUCAO DEMONSTRACAO'")
        _builder.AppendLine("            When 33 Then 'DEVOLUCAO GARANTIA'")
        _builder.AppendLine("            When 34 Then 'DEVOLUCAO CONSIGNACAO'")
        _builder.AppendLine("            When 35 Then 'NOTA COMPLEMENTAR'")
        _builder.AppendLine("            When 81 Then 'BONIFICAÇÃO OU BRINDE'")
        _builder.AppendLine("            When 90 Then 'OUTRAS SAIDAS'")
        _builder.AppendLine("            When 91 Then 'NOTA FATURAMENTO'")
        _builder.AppendLine("            When 92 Then 'REMESSA CONSERTO'")
        _builder.AppendLine("            When 93 Then 'RECLAMAÇÃO GARANTIA'")
        _builder.AppendLine("            When 94 Then 'VENDA ENTREGA FUTURA'")
        _builder.AppendLine("            When 95 Then 'REMESSA CONSIGNAÇÃO'")
        _builder.AppendLine("	   End As Operacao,")
        _builder.AppendLine("	   Cd_ContaAReceber As Fatura,")
        _builder.AppendLine("	   NotaSaida.Vl_TotalLiquido As Total")
        _builder.AppendLine("FROM   NotaSaida")
        ' As in the ALTER version, the LEFT JOIN keeps invoices without a customer, while the
        ' following INNER JOIN on TipoNF drops invoices without a matching type.
        _builder.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        _builder.AppendLine("	   INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _builder.AppendLine("	              And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _builder.AppendLine("")
        Return _builder.ToString
    End Function

#End Region

End Class
