Friend Class EstoqueDALSQL
	''' <summary>
	''' Nothing is appended before ToString, so callers receive a string with no SQL statement in
	''' it.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim str As New Text.StringBuilder

		Return str.ToString
	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdTipoKardex As Int32 = 0, Optional ByVal DtMovimento As Date = #12:00:00 AM#) As String
		Dim str As New Text.StringBuilder
		str.AppendLine("SELECT ")
		str.AppendLine("       Estoque.Cd_PessoaUsuaria,")
		str.AppendLine("       Estoque.Cd_Produto,")
		str.AppendLine("       Estoque.Cd_TipoKardex,")
		str.AppendLine("       Estoque.Dt_Movimento,")
		str.AppendLine("       Estoque.Ic_Sincronizado,")
		str.AppendLine("       Estoque.Qt_Entradas,")
		str.AppendLine("       Estoque.Qt_EstoqueFinal,")
		str.AppendLine("       Estoque.Qt_EstoqueInicial,")
		str.AppendLine("       Estoque.Qt_Saidas,")
		str.AppendLine("       Estoque.Vl_CustoMedioEntrada,")
		str.AppendLine("       Estoque.Vl_CustoMedioFinal,")
		str.AppendLine("       Estoque.Vl_CustoMedioInicial,")
		' BINARY_CHECKSUM(*) is a SQL Server function that computes one integer over all columns
		' of the row. A change in any column usually changes it, so comparing a stored No_CheckSum
		' with a fresh one can reveal that the row was modified in the meantime. Equal checksums
		' are not proof that nothing changed.
		str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		str.AppendLine("FROM   Estoque")
		' The flag starts False by VB default, so the first active filter writes WHERE and each
		' later one writes And. For example, CdPessoaUsuaria = 3 and CdTipoKardex = 2 produce
		' "WHERE Estoque.Cd_PessoaUsuaria=@CdPessoaUsuaria And
		' Estoque.Cd_TipoKardex=@CdTipoKardex".
		Dim clausulaWhere As Boolean
		If (CdPessoaUsuaria <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If (CdProduto <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_Produto=@CdProduto")
		End If
		If (CdTipoKardex <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_TipoKardex=@CdTipoKardex")
		End If
		' #12:00:00 AM# is midnight of the Date default (1/1/0001), the same value as an
		' unassigned Date, so only an untouched date skips the filter. The condition is exact
		' equality, so a DtMovimento that carries a time of day matches only rows stored with that
		' same time.
		If (DtMovimento <> #12:00:00 AM#) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Dt_Movimento=@DtMovimento")
		End If
		Return str.ToString
	End Function

	''' <summary>
	''' Produces exactly the same text as _consultarSQLSelect for the same argument values. Here all
	''' four keys are required, though the same zero/default rule still drops a condition. The ByRef
	''' arguments are only read, never assigned, so the caller's variables come back unchanged.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdTipoKardex As Int32, ByRef DtMovimento As Date) As String
		Dim str As New Text.StringBuilder
		str.AppendLine("SELECT ")
		str.AppendLine("       Estoque.Cd_PessoaUsuaria,")
		str.AppendLine("       Estoque.Cd_Produto,")
		str.AppendLine("       Estoque.Cd_TipoKardex,")
		str.AppendLine("       Estoque.Dt_Movimento,")
		str.AppendLine("       Estoque.Ic_Sincronizado,")
		str.AppendLine("       Estoque.Qt_Entradas,")
		str.AppendLine("       Estoque.Qt_EstoqueFinal,")
		str.AppendLine("       Estoque.Qt_EstoqueInicial,")
		str.AppendLine("       Estoque.Qt_Saidas,")
		str.AppendLine("       Estoque.Vl_CustoMedioEntrada,")
		str.AppendLine("       Estoque.Vl_CustoMedioFinal,")
		str.AppendLine("       Estoque.Vl_CustoMedioInicial,")
		str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		str.AppendLine("FROM   Estoque")
		Dim clausulaWhere As Boolean
		If (CdPessoaUsuaria <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If (CdProduto <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_Produto=@CdProduto")
		End If
		If (CdTipoKardex <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_TipoKardex=@CdTipoKardex")
		End If
		If (DtMovimento <> #12:00:00 AM#) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Dt_Movimento=@DtMovimento")
		End If
		Return str.ToString
	End Function

	''' <summary>
	''' Same column list and WHERE rules as _obterSQLSelect, but without the No_CheckSum column. If
	''' all four keys are at their defaults there is no WHERE at all, so any non-empty table yields
	''' rows.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdTipoKardex As Int32, ByRef DtMovimento As Date) As String
		Dim str As New Text.StringBuilder
		str.AppendLine("SELECT ")
		str.AppendLine("       Estoque.Cd_PessoaUsuaria,")
		str.AppendLine("       Estoque.Cd_Produto,")
		str.AppendLine("       Estoque.Cd_TipoKardex,")
		str.AppendLine("       Estoque.Dt_Movimento,")
		str.AppendLine("       Estoque.Ic_Sincronizado,")
		str.AppendLine("       Estoque.Qt_Entradas,")
		str.AppendLine("       Estoque.Qt_EstoqueFinal,")
		str.AppendLine("       Estoque.Qt_EstoqueInicial,")
		str.AppendLine("       Estoque.Qt_Saidas,")
		str.AppendLine("       Estoque.Vl_CustoMedioEntrada,")
		str.AppendLine("       Estoque.Vl_CustoMedioFinal,")
		str.AppendLine("       Estoque.Vl_CustoMedioInicial")
		str.AppendLine("FROM   Estoque")
		Dim clausulaWhere As Boolean
		If (CdPessoaUsuaria <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If (CdProduto <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_Produto=@CdProduto")
		End If
		If (CdTipoKardex <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_TipoKardex=@CdTipoKardex")
		End If
		If (DtMovimento <> #12:00:00 AM#) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Dt_Movimento=@DtMovimento")
		End If
		Return str.ToString
	End Function

	''' <summary>
	''' Returns only the checksum column for the rows chosen by the same conditional WHERE. This
	''' lets a caller compare the current checksum against the No_CheckSum read earlier through
	''' _obterSQLSelect or _consultarSQLSelect without loading the whole row again.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdTipoKardex As Int32, ByRef DtMovimento As Date) As String
		Dim str As New Text.StringBuilder
		str.AppendLine("SELECT ")
		str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		str.AppendLine("FROM   Estoque")
		Dim clausulaWhere As Boolean
		If (CdPessoaUsuaria <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If (CdProduto <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_Produto=@CdProduto")
		End If
		If (CdTipoKardex <> 0) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Cd_TipoKardex=@CdTipoKardex")
		End If
		If (DtMovimento <> #12:00:00 AM#) Then
			If clausulaWhere = False Then
				str.AppendLine("WHERE    ")
				clausulaWhere = True
			Else
				str.AppendLine("         And ")
			End If
			str.AppendLine("Estoque.Dt_Movimento=@DtMovimento")
		End If
		Return str.ToString
	End Function

	''' <summary>
	''' Writes all twelve Estoque columns. Each column needs a parameter of the same name prefixed
	''' with @, so twelve parameters must be bound, including the four key columns.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String
		Dim str As New Text.StringBuilder
		str.AppendLine("INSERT INTO Estoque")
		str.AppendLine("           (Cd_PessoaUsuaria")
		str.AppendLine("           ,Cd_Produto")
		str.AppendLine("           ,Cd_TipoKardex")
		str.AppendLine("           ,Dt_Movimento")
		str.AppendLine("           ,Ic_Sincronizado")
		str.AppendLine("           ,Qt_Entradas")
		str.AppendLine("           ,Qt_EstoqueFinal")
		str.AppendLine("           ,Qt_EstoqueInicial")
		str.AppendLine("           ,Qt_Saidas")
		str.AppendLine("           ,Vl_CustoMedioEntrada")
		str.AppendLine("           ,Vl_CustoMedioFinal")
		str.AppendLine("           ,Vl_CustoMedioInicial)")
		str.AppendLine("VALUES")
		str.AppendLine("           (@Cd_PessoaUsuaria")
		str.AppendLine("           ,@Cd_Produto")
		str.AppendLine("           ,@Cd_TipoKardex")
		str.AppendLine("           ,@Dt_Movimento")
		str.AppendLine("           ,@Ic_Sincronizado")
		str.AppendLine("           ,@Qt_Entradas")
		str.AppendLine("           ,@Qt_EstoqueFinal")
		str.AppendLine("           ,@Qt_EstoqueInicial")
		str.AppendLine("           ,@Qt_Saidas")
		str.AppendLine("           ,@Vl_CustoMedioEntrada")
		str.AppendLine("           ,@Vl_CustoMedioFinal")
		str.AppendLine("           ,@Vl_CustoMedioInicial)")
		Return str.ToString
	End Function

	''' <summary>
	''' Changes only the eight non-key columns and locates the row by all four key columns. A key
	''' value therefore cannot be altered by this statement. If no row matches the key, zero rows
	''' are affected and no error is raised by the statement itself.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim str As New Text.StringBuilder
		str.AppendLine("Update Estoque")
		str.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
		str.AppendLine("      ,Qt_Entradas = @Qt_Entradas")
		str.AppendLine("      ,Qt_EstoqueFinal = @Qt_EstoqueFinal")
		str.AppendLine("      ,Qt_EstoqueInicial = @Qt_EstoqueInicial")
		str.AppendLine("      ,Qt_Saidas = @Qt_Saidas")
		str.AppendLine("      ,Vl_CustoMedioEntrada = @Vl_CustoMedioEntrada")
		str.AppendLine("      ,Vl_CustoMedioFinal = @Vl_CustoMedioFinal")
		str.AppendLine("      ,Vl_CustoMedioInicial = @Vl_CustoMedioInicial")
		' Unlike the select builders, all four key conditions are always present, so every key
		' parameter must be bound even when its value is 0.
		str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		str.AppendLine("       And Cd_Produto = @Cd_Produto")
		str.AppendLine("       And Cd_TipoKardex = @Cd_TipoKardex")
		str.AppendLine("       And Dt_Movimento = @Dt_Movimento")
		Return str.ToString
	End Function

	''' <summary>
	''' Removes only rows matching all four key parameters, which must all be bound. A key
	''' combination with no row deletes nothing.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim str As New Text.StringBuilder
		str.AppendLine("DELETE ")
		str.AppendLine("FROM   Estoque")
		str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		str.AppendLine("       And Cd_Produto = @Cd_Produto")
		str.AppendLine("       And Cd_TipoKardex = @Cd_TipoKardex")
		str.AppendLine("       And Dt_Movimento = @Dt_Movimento")
		Return str.ToString
	End Function

	Friend Shared Function _registro88STESSQL() As String
		Dim str As New Text.StringBuilder
		' SELECT ... INTO fails if #Registro88 already exists. The table can still be present on
		' the same connection if an earlier run stopped before its final drop, so it is dropped
		' first whenever object_id finds it in tempdb.
		str.AppendLine("if object_id('tempdb..#Registro88') is not null")
		str.AppendLine("   drop table #Registro88")
		str.AppendLine("")
		str.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
		str.AppendLine("         Produto.Cd_Produto,")
		str.AppendLine("         Produto.Nm_Produto,")
		str.AppendLine("         (SELECT Top 1 ")
		str.AppendLine("                 Cd_CodBarras ")
		str.AppendLine("          FROM   EAN13 ")
		str.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
		str.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
		' Takes Qt_EstoqueFinal of the newest movement dated on or before @DtEstoque (TOP 1 with
		' Dt_Movimento Desc). The INNER JOIN means only movements that have a matching
		' IcmsStDoEstoque row count. When there is none, IsNull yields 0, and the product is later
		' filtered out.
		str.AppendLine("         IsNull((SELECT   TOP 1")
		str.AppendLine("                          Estoque.Qt_EstoqueFinal")
		str.AppendLine("                 FROM     Estoque")
		str.AppendLine("                          INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
		str.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
		str.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
		str.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
		str.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		str.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
		str.AppendLine("                          And Estoque.Dt_Movimento <= @DtEstoque")
		str.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
		' Uses the same filter and ordering as the quantity subquery, so both values are read from
		' the newest qualifying movement. A product with no such movement gets 0 here as well.
		str.AppendLine("         IsNull((SELECT   TOP 1")
		str.AppendLine("                          IcmsStdoEstoque.Vl_IcmsStInicialPorUnidade")
		str.AppendLine("                 FROM     Estoque")
		str.AppendLine("                          INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
		str.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
		str.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
		str.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
		str.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		str.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
		str.AppendLine("                          And Estoque.Dt_Movimento <= @DtEstoque")
		str.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_IcmsStInicialPorUnidade")
		' SELECT ... INTO creates #Registro88 with the columns and types of this select list. The
		' table is local to the current session.
		str.AppendLine("INTO     #Registro88")
		str.AppendLine("FROM     Produto")
		str.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
		str.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		str.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		str.AppendLine("         And Produto.No_Tipo IN (1,4)")
		' Ordering rows inserted with SELECT ... INTO does not fix the order of the later read,
		' which is why the final select repeats its own ORDER BY.
		str.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
		str.AppendLine("         Produto.Nm_Produto,")
		str.AppendLine("         Produto.Cd_Unidade,")
		str.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
		str.AppendLine("")
		str.AppendLine("SELECT   Nm_GrupoProduto,")
		str.AppendLine("         Cd_Produto,")
		str.AppendLine("         Nm_Produto,")
		str.AppendLine("         Qt_Estoque As Qt_EstoqueInicial,")
		' The value is rounded to two decimals before conversion to Money. For example, Qt_Estoque
		' 12 times 1.2345 gives 14.814, which rounds to 14.81.
		str.AppendLine("         Convert(Money,Round(Qt_Estoque * Vl_IcmsStInicialPorUnidade,2)) As Vl_IcmsStInicial")
		str.AppendLine("FROM     #Registro88")
		' Drops products with zero stock, including those whose subqueries found no movement and
		' fell back to 0, and products with negative stock.
		str.AppendLine("WHERE    Qt_Estoque > 0 ")
		str.AppendLine("ORDER BY Nm_GrupoProduto,")
		str.AppendLine("         Nm_Produto")
		str.AppendLine("")
		str.AppendLine("if object_id('tempdb..#Registro88') is not null")
		str.AppendLine("   drop table #Registro88")
		str.AppendLine("")
		Return str.ToString
	End Function

	Friend Shared Function _registro88EANSQL() As String
		Dim str As New Text.StringBuilder
		str.AppendLine("SELECT   Distinct")
		str.AppendLine("         Estoque.Cd_Produto,")
		str.AppendLine("         Produto.Nm_Produto,")
		str.AppendLine("		 Produto.Cd_Unidade,")
		' IsNull turns a product without any EAN13 row into an empty string instead of NULL in
		' Cd_CodBarras.
		str.AppendLine("		 IsNull((SELECT TOP 1")
		str.AppendLine("		                Cd_CodBarras")
		str.AppendLine("		         FROM   EAN13")
		str.AppendLine("       		     WHERE  EAN13.Cd_PessoaUsuaria	 = Estoque.Cd_PessoaUsuaria")
		str.AppendLine("		                And EAN13.Cd_Produto = Estoque.Cd_Produto),'') As Cd_CodBarras")
		str.AppendLine("FROM     Estoque")
		str.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
		str.AppendLine("		            And Produto.Cd_Produto = Estoque.Cd_Produto")
		str.AppendLine("         INNER JOIN IcmsStdoEstoque ON IcmsStdoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
		str.AppendLine("		            And IcmsStdoEstoque.Cd_Produto = Estoque.Cd_Produto")
		str.AppendLine("		 		    And IcmsStdoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
		str.AppendLine("		 		    And IcmsStdoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
		str.AppendLine("WHERE    Estoque.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		str.AppendLine("         And Estoque.Dt_Movimento Between @DtInicial And @DtFinal")
		str.AppendLine("ORDER BY Estoque.Cd_Produto")
		Return str.ToString
	End Function

	Friend Shared Function _regisIcmsStdoEstoqueSQL() As String
		Dim str As New Text.StringBuilder
		str.AppendLine("SELECT   Produto.Cd_Produto,")
		str.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
		' Convert to Varchar is required because adding a string to an int with + makes SQL Server
		' attempt a numeric conversion of the text. Name "Arroz" with code 15 gives "Arroz - 15".
		str.AppendLine("         Produto.Nm_Produto + ' - ' + Convert(Varchar,Produto.Cd_Produto) As Nm_Produto,")
		str.AppendLine("		 Produto.Cd_Unidade,")
		' Example: Vl_TotalVendido 200 at rate 18 gives 36.00, and Qt_Saidas 10 at 3.20 per unit
		' gives 32.00. Since 36.00 > 32.00, this movement adds 10 to Qt_APagar and 4.00 to
		' Vl_APagar, and adds 0 to both restitution sums.
		str.AppendLine("		 Sum(Case When Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) > Round(Estoque.Qt_Saidas * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) Then ")
		str.AppendLine("		               Estoque.Qt_Saidas ")
		str.AppendLine("			      Else 0")
		str.AppendLine("		     End) As Qt_APagar,")
		str.AppendLine("		 Sum(Case When Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) > Round(Estoque.Qt_Saidas * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) Then ")
		str.AppendLine("		               Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) - Round(Estoque.Qt_Saidas * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2)")
		str.AppendLine("			      Else 0")
		str.AppendLine("		     End) As Vl_APagar,")
		' Vl_FemPagar and Vl_FemRestituir are fixed at 0 in every row, so their values never
		' depend on the data.
		str.AppendLine("		 0 As Vl_FemPagar,")
		str.AppendLine("		 Sum(Case When Round(Estoque.Qt_Saidas * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) > Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) Then ")
		str.AppendLine("		               Estoque.Qt_Saidas")
		str.AppendLine("			      Else 0")
		str.AppendLine("		     End) As Qt_ARestituir,")
		str.AppendLine("		 Sum(Case When Round(Estoque.Qt_Saidas * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) > Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) Then ")
		str.AppendLine("		               Round(Estoque.Qt_Saidas * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) - Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2)")
		str.AppendLine("			      Else 0")
		str.AppendLine("		     End) As Vl_ARestituir,")
		str.AppendLine("		 0 As Vl_FemRestituir")
		str.AppendLine("FROM     IcmsStdoEstoque")
		str.AppendLine("         INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
		str.AppendLine("		            And Estoque.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
		str.AppendLine("		 			And Estoque.Dt_Movimento = IcmsStdoEstoque.Dt_Movimento")
		str.AppendLine("		 			And Estoque.Cd_TipoKardex = IcmsStdoEstoque.Cd_TipoKardex")
		str.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
		str.AppendLine("	                And Produto.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
		' The rate row is chosen by the month and year of @DtInicial only, so a range crossing
		' months still uses the first month's Tx_IcmsStAnterior. Products with no
		' ClassificacaoFiscalProduto row for that month are left out by the INNER JOIN.
		str.AppendLine("         INNER JOIN ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		str.AppendLine("	                And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicial)")
		str.AppendLine("				    And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicial)")
		str.AppendLine("	                And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
		str.AppendLine("WHERE    IcmsStdoEstoque.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		str.AppendLine("         And IcmsStdoEstoque.Dt_Movimento Between @DtInicial And @DtFinal")
		' Grouping also by Tx_IcmsStAnterior and IcmsStdoEstoque.Cd_TipoKardex lets one product
		' appear in several result rows, one for each kardex type present in the range.
		str.AppendLine("GROUP BY Produto.Cd_Produto,")
		str.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
		str.AppendLine("         Produto.Nm_Produto,")
		str.AppendLine("		 Cd_Unidade,")
		str.AppendLine("		 ClassificacaoFiscalProduto.Tx_IcmsStAnterior,")
		str.AppendLine("		 IcmsStdoEstoque.Cd_TipoKardex")
		' ORDER BY 1 sorts by the first select column, Produto.Cd_Produto.
		str.AppendLine("ORDER BY 1")
		Return str.ToString
	End Function

End Class
