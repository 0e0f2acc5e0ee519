' Builds the SQL text that a data-access layer runs against the FecDiario table and against the
' Kardex and Produto stock tables. Every function is Shared, keeps no state and only returns a
' string, so the caller creates the command, binds the named parameters and executes it. The
' select builders share one pattern: a fixed column list, then a WHERE clause holding only the key
' filters whose arguments differ from their defaults. Insert, update and delete address rows by
' both Cd_PessoaUsuaria and Dt_FecDiario through underscored parameter names, while the select
' builders use @CdPessoaUsuaria and @DtFecDiario, so binding must follow the text of the builder
' used. The stock-checking batch creates a temporary table and must run as one command.
Imports System.Globalization
Imports System.Text
Imports System.Transactions

Imports BriviLio.Valor.ComumExt


''' <summary>
''' Holds only Shared builders, so callers use it through the class name without creating an
''' instance.
''' </summary>
Friend Class FecDiarioDALSQL


#Region "ConsultarSQL"

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim _sql As New StringBuilder

		Return _sql.ToString()
	End Function


	''' <summary>
	''' Returns the full-row select with a checksum column; the optional arguments default to 0 and
	''' Nothing, and either default means that key is not filtered, so calling with no arguments
	''' reads the whole table.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtFecDiario As Date = Nothing) As String
		Dim _sql As New StringBuilder

		_sql.AppendLine("SELECT ")
		_sql.AppendLine("       FecDiario.Cd_PessoaUsuaria,")
		_sql.AppendLine("       FecDiario.Dt_FecDiario,")
		_sql.AppendLine("       FecDiario.Ds_Resultado,")
		_sql.AppendLine("       FecDiario.Ic_Sincronizado,")
		_sql.AppendLine("       FecDiario.Vl_AcrFat,")
		_sql.AppendLine("       FecDiario.Vl_CobDig,")
		_sql.AppendLine("       FecDiario.Vl_CobFat,")
		_sql.AppendLine("       FecDiario.Vl_CupomDig,")
		_sql.AppendLine("       FecDiario.Vl_CupomFat,")
		_sql.AppendLine("       FecDiario.Vl_DesFat,")
		_sql.AppendLine("       FecDiario.Vl_InsRecDia,")
		_sql.AppendLine("       FecDiario.Vl_JurosRec,")
		_sql.AppendLine("       FecDiario.Vl_NovInsDia,")
		_sql.AppendLine("       FecDiario.Vl_PagCob,")
		_sql.AppendLine("       FecDiario.Vl_ProvInsDia,")
		_sql.AppendLine("       FecDiario.Vl_SalAntCob,")
		_sql.AppendLine("       FecDiario.Vl_SalAntCupom,")
		_sql.AppendLine("       FecDiario.Vl_SalAntProIns,")
		_sql.AppendLine("       FecDiario.Vl_SalAtuProIns,")
		' BINARY_CHECKSUM(*) is computed over every column of the row, so No_CheckSum changes when
		' a stored value changes and can be compared with a later read to spot edits, although
		' equal checksums do not prove the rows are identical.
		_sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")


		_sql.AppendLine("FROM   FecDiario")
		' _where starts False, so the first active filter writes WHERE and any later one writes
		' And; for example CdPessoaUsuaria 0 with a real date yields only "WHERE
		' FecDiario.Dt_FecDiario=@DtFecDiario", and both defaults yield no WHERE at all.
		Dim _where As Boolean
		If CdPessoaUsuaria <> 0 Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		' Nothing for a Date is Date.MinValue, so the date filter is dropped only when the caller
		' passes that default value; any other date adds the equality test against @DtFecDiario.
		If DtFecDiario <> Nothing Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Dt_FecDiario=@DtFecDiario")
		End If

		Return _sql.ToString()
	End Function


	''' <summary>
	''' Produces the same text as _consultarSQLSelect but both arguments are required; they are
	''' ByRef yet only read, so the caller's variables stay unchanged, and passing 0 or Nothing
	''' still drops that filter, which can return more than one row.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As String
		Dim _sql As New StringBuilder

		_sql.AppendLine("SELECT ")
		_sql.AppendLine("       FecDiario.Cd_PessoaUsuaria,")
		_sql.AppendLine("       FecDiario.Dt_FecDiario,")
		_sql.AppendLine("       FecDiario.Ds_Resultado,")
		_sql.AppendLine("       FecDiario.Ic_Sincronizado,")
		_sql.AppendLine("       FecDiario.Vl_AcrFat,")
		_sql.AppendLine("       FecDiario.Vl_CobDig,")
		_sql.AppendLine("       FecDiario.Vl_CobFat,")
		_sql.AppendLine("       FecDiario.Vl_CupomDig,")
		_sql.AppendLine("       FecDiario.Vl_CupomFat,")
		_sql.AppendLine("       FecDiario.Vl_DesFat,")
		_sql.AppendLine("       FecDiario.Vl_InsRecDia,")
		_sql.AppendLine("       FecDiario.Vl_JurosRec,")
		_sql.AppendLine("       FecDiario.Vl_NovInsDia,")
		_sql.AppendLine("       FecDiario.Vl_PagCob,")
		_sql.AppendLine("       FecDiario.Vl_ProvInsDia,")
		_sql.AppendLine("       FecDiario.Vl_SalAntCob,")
		_sql.AppendLine("       FecDiario.Vl_SalAntCupom,")
		_sql.AppendLine("       FecDiario.Vl_SalAntProIns,")
		_sql.AppendLine("       FecDiario.Vl_SalAtuProIns,")
		_sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		_sql.AppendLine("FROM   FecDiario")
		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If DtFecDiario <> Nothing Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Dt_FecDiario=@DtFecDiario")
		End If


		Return _sql.ToString()
	End Function


	''' <summary>
	''' Lists the same columns without the checksum and with Ds_Resultado ahead of Dt_FecDiario, so
	''' code reading this result by ordinal position cannot reuse the positions of the other
	''' selects; the filter rules are the same.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As String
		Dim _sql As New StringBuilder

		_sql.AppendLine("SELECT ")
		_sql.AppendLine("       FecDiario.Cd_PessoaUsuaria,")
		_sql.AppendLine("       FecDiario.Ds_Resultado,")
		_sql.AppendLine("       FecDiario.Dt_FecDiario,")
		_sql.AppendLine("       FecDiario.Ic_Sincronizado,")
		_sql.AppendLine("       FecDiario.Vl_AcrFat,")
		_sql.AppendLine("       FecDiario.Vl_CobDig,")
		_sql.AppendLine("       FecDiario.Vl_CobFat,")
		_sql.AppendLine("       FecDiario.Vl_CupomDig,")
		_sql.AppendLine("       FecDiario.Vl_CupomFat,")
		_sql.AppendLine("       FecDiario.Vl_DesFat,")
		_sql.AppendLine("       FecDiario.Vl_InsRecDia,")
		_sql.AppendLine("       FecDiario.Vl_JurosRec,")
		_sql.AppendLine("       FecDiario.Vl_NovInsDia,")
		_sql.AppendLine("       FecDiario.Vl_PagCob,")
		_sql.AppendLine("       FecDiario.Vl_ProvInsDia,")
		_sql.AppendLine("       FecDiario.Vl_SalAntCob,")
		_sql.AppendLine("       FecDiario.Vl_SalAntCupom,")
		_sql.AppendLine("       FecDiario.Vl_SalAntProIns,")
		_sql.AppendLine("       FecDiario.Vl_SalAtuProIns")
		_sql.AppendLine("FROM   FecDiario")
		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If DtFecDiario <> Nothing Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Dt_FecDiario=@DtFecDiario")
		End If

		Return _sql.ToString()
	End Function


	''' <summary>
	''' Returns only No_CheckSum for rows matching the filters, letting a caller fetch a row's
	''' current checksum without its data and compare it with the value read earlier through
	''' _obterSQLSelect.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As String
		Dim _sql As New StringBuilder

		_sql.AppendLine("SELECT ")
		_sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		_sql.AppendLine("FROM   FecDiario")
		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If DtFecDiario <> Nothing Then
			If Not _where Then
				_sql.AppendLine("WHERE    ")
				_where = True
			Else
				_sql.AppendLine("         And ")
			End If
			_sql.AppendLine("FecDiario.Dt_FecDiario=@DtFecDiario")
		End If

		Return _sql.ToString()
	End Function
#End Region


	''' <summary>
	''' Inserts one row with all nineteen columns supplied, the two key columns included, so every
	''' underscored parameter must be bound before execution.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String
		Dim _sql As New StringBuilder
		_sql.AppendLine("INSERT INTO FecDiario")
		_sql.AppendLine("           (Cd_PessoaUsuaria")
		_sql.AppendLine("           ,Ds_Resultado")
		_sql.AppendLine("           ,Dt_FecDiario")
		_sql.AppendLine("           ,Ic_Sincronizado")
		_sql.AppendLine("           ,Vl_AcrFat")
		_sql.AppendLine("           ,Vl_CobDig")
		_sql.AppendLine("           ,Vl_CobFat")
		_sql.AppendLine("           ,Vl_CupomDig")
		_sql.AppendLine("           ,Vl_CupomFat")
		_sql.AppendLine("           ,Vl_DesFat")
		_sql.AppendLine("           ,Vl_InsRecDia")
		_sql.AppendLine("           ,Vl_JurosRec")
		_sql.AppendLine("           ,Vl_NovInsDia")
		_sql.AppendLine("           ,Vl_PagCob")
		_sql.AppendLine("           ,Vl_ProvInsDia")
		_sql.AppendLine("           ,Vl_SalAntCob")
		_sql.AppendLine("           ,Vl_SalAntCupom")
		_sql.AppendLine("           ,Vl_SalAntProIns")
		_sql.AppendLine("           ,Vl_SalAtuProIns)")
		_sql.AppendLine("VALUES")
		_sql.AppendLine("           (@Cd_PessoaUsuaria")
		_sql.AppendLine("           ,@Ds_Resultado")
		_sql.AppendLine("           ,@Dt_FecDiario")
		_sql.AppendLine("           ,@Ic_Sincronizado")
		_sql.AppendLine("           ,@Vl_AcrFat")
		_sql.AppendLine("           ,@Vl_CobDig")
		_sql.AppendLine("           ,@Vl_CobFat")
		_sql.AppendLine("           ,@Vl_CupomDig")
		_sql.AppendLine("           ,@Vl_CupomFat")
		_sql.AppendLine("           ,@Vl_DesFat")
		_sql.AppendLine("           ,@Vl_InsRecDia")
		_sql.AppendLine("           ,@Vl_JurosRec")
		_sql.AppendLine("           ,@Vl_NovInsDia")
		_sql.AppendLine("           ,@Vl_PagCob")
		_sql.AppendLine("           ,@Vl_ProvInsDia")
		_sql.AppendLine("           ,@Vl_SalAntCob")
		_sql.AppendLine("           ,@Vl_SalAntCupom")
		_sql.AppendLine("           ,@Vl_SalAntProIns")
		_sql.AppendLine("           ,@Vl_SalAtuProIns)")
		Return _sql.ToString
	End Function


	''' <summary>
	''' Overwrites every non-key column of rows whose Cd_PessoaUsuaria and Dt_FecDiario both match;
	''' the keys are absent from SET, so a row's key cannot change through this text, and a key that
	''' matches nothing updates zero rows without raising an error.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim _sql As New StringBuilder

		_sql.AppendLine("Update FecDiario")
		_sql.AppendLine("SET    Ds_Resultado = @Ds_Resultado")
		_sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		_sql.AppendLine("      ,Vl_AcrFat = @Vl_AcrFat")
		_sql.AppendLine("      ,Vl_CobDig = @Vl_CobDig")
		_sql.AppendLine("      ,Vl_CobFat = @Vl_CobFat")
		_sql.AppendLine("      ,Vl_CupomDig = @Vl_CupomDig")
		_sql.AppendLine("      ,Vl_CupomFat = @Vl_CupomFat")
		_sql.AppendLine("      ,Vl_DesFat = @Vl_DesFat")
		_sql.AppendLine("      ,Vl_InsRecDia = @Vl_InsRecDia")
		_sql.AppendLine("      ,Vl_JurosRec = @Vl_JurosRec")
		_sql.AppendLine("      ,Vl_NovInsDia = @Vl_NovInsDia")
		_sql.AppendLine("      ,Vl_PagCob = @Vl_PagCob")
		_sql.AppendLine("      ,Vl_ProvInsDia = @Vl_ProvInsDia")
		_sql.AppendLine("      ,Vl_SalAntCob = @Vl_SalAntCob")
		_sql.AppendLine("      ,Vl_SalAntCupom = @Vl_SalAntCupom")
		_sql.AppendLine("      ,Vl_SalAntProIns = @Vl_SalAntProIns")
		_sql.AppendLine("      ,Vl_SalAtuProIns = @Vl_SalAtuProIns")

		_sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		_sql.AppendLine("       And Dt_FecDiario = @Dt_FecDiario")
		Return _sql.ToString
	End Function


	''' <summary>
	''' Deletes by the same two-part key; both parameters must be bound, and a key with no match
	''' affects zero rows.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim _sql As New StringBuilder
		_sql.AppendLine("DELETE ")
		_sql.AppendLine("FROM   FecDiario")
		_sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		_sql.AppendLine("       And Dt_FecDiario = @Dt_FecDiario")
		Return _sql.ToString
	End Function


	Friend Shared Function SelectEstoqueKardexSQL() As String
		Dim _sql As New StringBuilder
		' TOP 1 ordered by Dt_Movimento Desc then Cd_Kardex Desc picks the latest movement
		' strictly before the cutoff, breaking ties on the same timestamp by the highest
		' Cd_Kardex; IsNull falls back to Produto.Qt_EstoqueInicial when the product has no
		' earlier movement.
		_sql.AppendLine("SELECT   IsNull((SELECT   TOP 1 Kardex2.Qt_Estoque")
		_sql.AppendLine("                 FROM     Kardex As Kardex2")
		_sql.AppendLine("                 WHERE Kardex2.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		_sql.AppendLine("                          And Kardex2.Cd_Produto = Produto.Cd_Produto")
		_sql.AppendLine("                          And Kardex2.Dt_Movimento <  @Dt_InicialDeAtualizacao")
		_sql.AppendLine("                 ORDER BY Kardex2.Cd_PessoaUsuaria,")
		_sql.AppendLine("                          Kardex2.Cd_Produto,")
		_sql.AppendLine("                          Kardex2.Dt_Movimento Desc,")
		_sql.AppendLine("                          Kardex2.Cd_Kardex Desc),Produto.Qt_EstoqueInicial) As Qt_EstoqueAnt,")

		' Repeats the same latest-earlier-movement lookup for Vl_CustoMedio, with the same IsNull
		' fallback column when no earlier movement exists.
		_sql.AppendLine("         IsNull((SELECT   TOP 1 Kardex2.Vl_CustoMedio")
		_sql.AppendLine("                 FROM     Kardex As Kardex2")
		_sql.AppendLine("                 WHERE Kardex2.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		_sql.AppendLine("                          And Kardex2.Cd_Produto = Produto.Cd_Produto")
		_sql.AppendLine("                          And Kardex2.Dt_Movimento < @Dt_InicialDeAtualizacao")
		_sql.AppendLine("                 ORDER BY Kardex2.Cd_PessoaUsuaria,")
		_sql.AppendLine("                          Kardex2.Cd_Produto,")
		_sql.AppendLine("                          Kardex2.Dt_Movimento Desc,")
		_sql.AppendLine("                          Kardex2.Cd_Kardex Desc),Produto.Qt_EstoqueInicial) As Vl_CustoMedioAnt")
		_sql.AppendLine("FROM     Produto")
		_sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		_sql.AppendLine("         And Produto.Cd_Produto = @Cd_Produto")
		Return _sql.ToString
	End Function


	''' <summary>
	''' Job que confere se o estoque inicial de 6 meses atras + as entradas - saidas do periodo é igual ao estoque final. 
	''' Se for diferente é registrado o produto para emetir um relatorio da divergencia e ajustar manualmente.
	''' </summary>
	Friend Shared Function SelectConferirCalculoEstoqueSQL(ByRef DtInicialDeAtualizacao As Date) As String

		' Builds a three-statement batch for one product: fill #Estoque with opening balance,
		' entries, exits and closing balance, derive any missing closing balance, then return the
		' row only if it diverges; @Cd_PessoaUsuaria and @Cd_Produto must be bound.
		Dim _sql As New StringBuilder

		_sql.AppendLine("SELECT   Produto.Cd_Produto,")
		_sql.AppendLine("         IsNull((SELECT   TOP 1 Kardex2.Qt_Estoque")
		_sql.AppendLine("                 FROM     Kardex As Kardex2")
		_sql.AppendLine("                 WHERE    Kardex2.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		_sql.AppendLine("                          And Kardex2.Cd_Produto = Produto.Cd_Produto")
		' The cutoff is six calendar months before DtInicialDeAtualizacao, written into the text
		' as a literal rather than a parameter; the yyyyMMdd HH:mm:ss pattern with
		' InvariantCulture keeps the literal independent of the thread culture, and DateAdd clamps
		' the day, so the 31st of a month whose sixth-earlier month has 30 days becomes the 30th.
		' The same expression is repeated in each subquery so all four share one cutoff.
		_sql.AppendLine("                          And Kardex2.Dt_Movimento < ").AppendLine("'" & DateAdd("m", -6, DtInicialDeAtualizacao).ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
		_sql.AppendLine("                 ORDER BY Kardex2.Cd_PessoaUsuaria, ")
		_sql.AppendLine("                          Kardex2.Cd_Produto, ")
		_sql.AppendLine("                          Kardex2.Dt_Movimento Desc,")
		_sql.AppendLine("                          Kardex2.Cd_Kardex Desc),Produto.Qt_EstoqueInicial) As Qt_EstoqueInicial,")

		' Entries are movements of types 10 through 19 on or after the cutoff, with no upper date
		' bound, summed as Decimal(18,4); IsNull turns "no movements" into 0 so the later
		' arithmetic does not become NULL.
		_sql.AppendLine("         IsNull((SELECT   Sum(Convert(Decimal(18,4),Kardex2.Qt_Unidade))")
		_sql.AppendLine("                 FROM     Kardex As Kardex2")
		_sql.AppendLine("                 WHERE    Kardex2.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		_sql.AppendLine("                          And Kardex2.Cd_Produto = Produto.Cd_Produto")
		_sql.AppendLine("                          And Kardex2.Dt_Movimento >= ").AppendLine("'" & DateAdd("m", -6, DtInicialDeAtualizacao).ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
		_sql.AppendLine("                          And Kardex2.Cd_TipoMovimentoKardex Between 10 And 19),0) As Qt_Entrada,")

		' Exits use the same window with types 20 through 29; movement types outside both ranges
		' are counted in neither sum.
		_sql.AppendLine("         IsNull((SELECT   Sum(Convert(Decimal(18,4),Kardex2.Qt_Unidade))")
		_sql.AppendLine("                 FROM     Kardex As Kardex2")
		_sql.AppendLine("                 WHERE    Kardex2.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		_sql.AppendLine("                          And Kardex2.Cd_Produto = Produto.Cd_Produto")
		_sql.AppendLine("                          And Kardex2.Dt_Movimento >= ").AppendLine("'" & DateAdd("m", -6, DtInicialDeAtualizacao).ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
		_sql.AppendLine("                          And Kardex2.Cd_TipoMovimentoKardex Between 20 And 29),0) As Qt_Saida,")
		' Qt_EstoqueFinal is the balance on the latest movement at or after the cutoff and is NULL
		' when there is none, which the UPDATE below relies on.
		_sql.AppendLine("         (SELECT   TOP 1 Kardex2.Qt_Estoque")
		_sql.AppendLine("          FROM     Kardex As Kardex2")
		_sql.AppendLine("          WHERE    Kardex2.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
		_sql.AppendLine("                   And Kardex2.Cd_Produto = Produto.Cd_Produto")
		_sql.AppendLine("                   And Kardex2.Dt_Movimento >= ").AppendLine("'" & DateAdd("m", -6, DtInicialDeAtualizacao).ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
		_sql.AppendLine("          ORDER BY Kardex2.Cd_PessoaUsuaria,")
		_sql.AppendLine("                   Kardex2.Cd_Produto, ")
		_sql.AppendLine("                   Kardex2.Dt_Movimento Desc,")
		_sql.AppendLine("                   Kardex2.Cd_Kardex Desc) As Qt_EstoqueFinal")

		' SELECT INTO creates #Estoque in the current session, so the UPDATE and the final SELECT
		' must run in the same batch on the same connection.
		_sql.AppendLine("INTO     #Estoque")
		_sql.AppendLine("FROM     Produto")
		_sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		_sql.AppendLine("         And Produto.Cd_Produto = @Cd_Produto")
		_sql.AppendLine("ORDER BY Produto.Cd_PessoaUsuaria,")
		_sql.AppendLine("         Produto.Cd_Produto")
		_sql.AppendLine("")
		' With no movement in the window the closing balance is derived as opening + entries -
		' exits, which makes the difference exactly zero, so such products are never reported.
		_sql.AppendLine("UPDATE   #Estoque")
		_sql.AppendLine("SET      Qt_EstoqueFinal = Qt_EstoqueInicial + Qt_Entrada - Qt_Saida")
		_sql.AppendLine("WHERE    Qt_EstoqueFinal Is Null")
		_sql.AppendLine("")

		' Qt_Diferenca is opening + entries - exits - closing: opening 10, entries 5, exits 3 and
		' closing 12 give 0 and are filtered out, while a closing balance of 8 gives 4 and the row
		' is returned.
		_sql.AppendLine("SELECT   Cd_Produto,")
		_sql.AppendLine("         Qt_EstoqueInicial,")
		_sql.AppendLine("         Qt_Entrada,")
		_sql.AppendLine("         Qt_Saida,")
		_sql.AppendLine("         Qt_EstoqueFinal,")
		_sql.AppendLine("         Qt_EstoqueInicial + Qt_Entrada - Qt_Saida - Qt_EstoqueFinal As Qt_Diferenca")
		_sql.AppendLine("FROM     #Estoque")
		' Only absolute differences above 1 are returned, so a gap of exactly one unit, or any
		' fraction up to one, counts as a match.
		_sql.AppendLine("WHERE    Abs(Qt_EstoqueInicial + Qt_Entrada - Qt_Saida - Qt_EstoqueFinal) > 1")
		Return _sql.ToString
	End Function


#Region " Métodos para validações do PAF com SQLServer "


	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim _sql As New StringBuilder


		Return _sql.ToString
	End Function


	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String


		Dim _sql As New StringBuilder

		Return _sql.ToString
	End Function


	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String


		Dim _sql As New StringBuilder

		Return _sql.ToString
	End Function


	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim _sql As New StringBuilder

		Return _sql.ToString
	End Function
#End Region

End Class
