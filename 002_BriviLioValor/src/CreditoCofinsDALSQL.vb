''' <summary>
''' Builds the SQL text that a data-access layer runs against the CreditoCofins table. There is one
''' shared function per statement, and each assembles lines in a StringBuilder and returns the
''' string without touching a connection. The select builders share one pattern: a fixed column
''' list, then a WHERE clause grown from whichever of the five key arguments are non-zero, with
''' @-named parameters the caller must bind. Insert, update and delete always use the full
''' five-column key with underscore-style parameter names, so a caller must bind names that match
''' the statement it runs. Two pairs of statements store and later recheck checksums: a per-row
''' BINARY_CHECKSUM kept in No_CheckSumPAF, and a row count kept in CheckSumTabela.
''' </summary>
Friend Class CreditoCofinsDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim strSQL As New Text.StringBuilder

		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Each argument defaults to 0. Comparing an Integer with Nothing is comparing it with 0, so 0
	''' means "no filter on this column", and a stored 0 cannot be filtered for. The result reads
	''' every listed column plus BINARY_CHECKSUM(*) over the whole row, aliased No_CheckSum, which a
	''' caller can compare with a later read to see whether the row changed.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
				 Optional NoAnoApuracao As Integer = 0, Optional NoAnoCredito As Integer = 0, Optional NoMesApuracao As Integer = 0, Optional NoMesCredito As Integer = 0) As String
		Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       CreditoCofins.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       CreditoCofins.Ic_Sincronizado,")
		strSQL.AppendLine("       CreditoCofins.No_AnoApuracao,")
		strSQL.AppendLine("       CreditoCofins.No_AnoCredito,")
		strSQL.AppendLine("       CreditoCofins.No_MesApuracao,")
		strSQL.AppendLine("       CreditoCofins.No_MesCredito,")
		strSQL.AppendLine("       CreditoCofins.Vl_Credito,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoDisponivelParaUtilizacao,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoExtemporaneo,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoPeriodoFuturo,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoUtilizadoEmPeriodosAnteriores,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoUtilizadoNessePeriodo,")
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   CreditoCofins")
		' Tracks whether WHERE has been written yet, so the first active filter opens the clause
		' and every later one is joined with And. Example: CdPessoaUsuaria = 3, NoMesCredito = 4
		' and the rest 0 give "WHERE", "CreditoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria", "And",
		' "CreditoCofins.No_MesCredito=@NoMesCredito" on separate lines. With all five at 0, no
		' WHERE is written and every row is returned.
		Dim _Where As Boolean
		If Not CdPessoaUsuaria = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			' Only a parameter name goes into the text, never the value. The caller must therefore
			' add @CdPessoaUsuaria (no underscore) to the command whenever this argument is
			' non-zero.
			strSQL.AppendLine("CreditoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not NoAnoApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoApuracao=@NoAnoApuracao")
		End If
		If Not NoAnoCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoCredito=@NoAnoCredito")
		End If
		If Not NoMesApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesApuracao=@NoMesApuracao")
		End If
		If Not NoMesCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesCredito=@NoMesCredito")
		End If
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Produces the same text as _consultarSQLSelect for the same values, but takes all five
	''' arguments by reference with no defaults. The arguments are only read, never assigned, so the
	''' caller's variables keep their values. Zero still drops the matching filter, so narrowing to
	''' the five-column key used by update and delete needs all five non-zero.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As String
		Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       CreditoCofins.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       CreditoCofins.Ic_Sincronizado,")
		strSQL.AppendLine("       CreditoCofins.No_AnoApuracao,")
		strSQL.AppendLine("       CreditoCofins.No_AnoCredito,")
		strSQL.AppendLine("       CreditoCofins.No_MesApuracao,")
		strSQL.AppendLine("       CreditoCofins.No_MesCredito,")
		strSQL.AppendLine("       CreditoCofins.Vl_Credito,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoDisponivelParaUtilizacao,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoExtemporaneo,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoPeriodoFuturo,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoUtilizadoEmPeriodosAnteriores,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoUtilizadoNessePeriodo,")
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   CreditoCofins")
		Dim _Where As Boolean
		If Not CdPessoaUsuaria = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not NoAnoApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoApuracao=@NoAnoApuracao")
		End If
		If Not NoAnoCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoCredito=@NoAnoCredito")
		End If
		If Not NoMesApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesApuracao=@NoMesApuracao")
		End If
		If Not NoMesCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesCredito=@NoMesCredito")
		End If
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Uses the same filter building as _obterSQLSelect, but the column list stops at
	''' Vl_CreditoUtilizadoNessePeriodo with no checksum column. A caller testing for presence can
	''' check whether any row comes back.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As String
	Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       CreditoCofins.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       CreditoCofins.Ic_Sincronizado,")
		strSQL.AppendLine("       CreditoCofins.No_AnoApuracao,")
		strSQL.AppendLine("       CreditoCofins.No_AnoCredito,")
		strSQL.AppendLine("       CreditoCofins.No_MesApuracao,")
		strSQL.AppendLine("       CreditoCofins.No_MesCredito,")
		strSQL.AppendLine("       CreditoCofins.Vl_Credito,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoDisponivelParaUtilizacao,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoExtemporaneo,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoPeriodoFuturo,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoUtilizadoEmPeriodosAnteriores,")
		strSQL.AppendLine("       CreditoCofins.Vl_CreditoUtilizadoNessePeriodo")
		strSQL.AppendLine("FROM   CreditoCofins")
		Dim _Where As Boolean
		If Not CdPessoaUsuaria = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not NoAnoApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoApuracao=@NoAnoApuracao")
		End If
		If Not NoAnoCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoCredito=@NoAnoCredito")
		End If
		If Not NoMesApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesApuracao=@NoMesApuracao")
		End If
		If Not NoMesCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesCredito=@NoMesCredito")
		End If
		Return strSQL.ToString()
	End Function
	''' <summary>
	''' Returns only the checksum of each matching row, under the same zero-means-no-filter rule. A
	''' caller can compare it with the No_CheckSum read earlier through _consultarSQLSelect or
	''' _obterSQLSelect without fetching the values again.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As String
		Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("SELECT ")
		' BINARY_CHECKSUM(*) covers every column of the table, No_CheckSumPAF included. Running
		' the statement from _selectUpDateCheckSumDeRegistroPAFSQL on a row therefore also changes
		' the value returned here.
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   CreditoCofins")
		Dim _Where As Boolean
		If Not CdPessoaUsuaria = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not NoAnoApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoApuracao=@NoAnoApuracao")
		End If
		If Not NoAnoCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_AnoCredito=@NoAnoCredito")
		End If
		If Not NoMesApuracao = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesApuracao=@NoMesApuracao")
		End If
		If Not NoMesCredito = Nothing Then
			If Not _Where Then
				strSQL.AppendLine("WHERE    ")
				_Where = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("CreditoCofins.No_MesCredito=@NoMesCredito")
		End If
		Return strSQL.ToString()
	End Function
	Friend Shared Function _consultarSQLInsert() As String
		Dim strSQL As New Text.StringBuilder
		strSQL.AppendLine("INSERT INTO CreditoCofins")
		strSQL.AppendLine("           (Cd_PessoaUsuaria")
		strSQL.AppendLine("           ,Ic_Sincronizado")
		strSQL.AppendLine("           ,No_AnoApuracao")
		strSQL.AppendLine("           ,No_AnoCredito")
		strSQL.AppendLine("           ,No_MesApuracao")
		strSQL.AppendLine("           ,No_MesCredito")
		strSQL.AppendLine("           ,Vl_Credito")
		strSQL.AppendLine("           ,Vl_CreditoDisponivelParaUtilizacao")
		strSQL.AppendLine("           ,Vl_CreditoExtemporaneo")
		strSQL.AppendLine("           ,Vl_CreditoPeriodoFuturo")
		strSQL.AppendLine("           ,Vl_CreditoUtilizadoEmPeriodosAnteriores")
		strSQL.AppendLine("           ,Vl_CreditoUtilizadoNessePeriodo)")
		strSQL.AppendLine("VALUES")
		strSQL.AppendLine("           (@Cd_PessoaUsuaria")
		strSQL.AppendLine("           ,@Ic_Sincronizado")
		strSQL.AppendLine("           ,@No_AnoApuracao")
		strSQL.AppendLine("           ,@No_AnoCredito")
		strSQL.AppendLine("           ,@No_MesApuracao")
		strSQL.AppendLine("           ,@No_MesCredito")
		strSQL.AppendLine("           ,@Vl_Credito")
		strSQL.AppendLine("           ,@Vl_CreditoDisponivelParaUtilizacao")
		strSQL.AppendLine("           ,@Vl_CreditoExtemporaneo")
		strSQL.AppendLine("           ,@Vl_CreditoPeriodoFuturo")
		strSQL.AppendLine("           ,@Vl_CreditoUtilizadoEmPeriodosAnteriores")
		strSQL.AppendLine("           ,@Vl_CreditoUtilizadoNessePeriodo)")
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Changes the sync flag and the six Vl_ columns only. The five key columns appear solely in
	''' the WHERE clause, so a row's key cannot be changed through this statement.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("Update CreditoCofins")
		strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
		strSQL.AppendLine("      ,Vl_Credito = @Vl_Credito")
		strSQL.AppendLine("      ,Vl_CreditoDisponivelParaUtilizacao = @Vl_CreditoDisponivelParaUtilizacao")
		strSQL.AppendLine("      ,Vl_CreditoExtemporaneo = @Vl_CreditoExtemporaneo")
		strSQL.AppendLine("      ,Vl_CreditoPeriodoFuturo = @Vl_CreditoPeriodoFuturo")
		strSQL.AppendLine("      ,Vl_CreditoUtilizadoEmPeriodosAnteriores = @Vl_CreditoUtilizadoEmPeriodosAnteriores")
		strSQL.AppendLine("      ,Vl_CreditoUtilizadoNessePeriodo = @Vl_CreditoUtilizadoNessePeriodo")
		' All five key parameters are required here, unlike in the selects. If no row matches,
		' none is updated and the command reports zero rows affected. After an update, the stored
		' No_CheckSumPAF describes the old values until the row checksum statement runs again.
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
		strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
		strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
		strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Removes the rows matching all five key parameters and leaves the count in CheckSumTabela as
	''' it was. The table check then returns a negative difference until
	''' _selectUpDateCheckSumDeTabelaPAFSQL runs again: 10 stored and one row deleted gives 9 - 10 =
	''' -1.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("DELETE ")
		strSQL.AppendLine("FROM   CreditoCofins")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
		strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
		strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
		strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal, Ic_Sincronizado and
	''' the six Vl_ columns of one keyed row; the key columns themselves are not in the checksum. It
	''' has to run after each insert or update of that row for
	''' _selectValidarCheckSumDeRegistroPAFSQL to expect a zero difference.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
	Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("Update CreditoCofins")
		' The same literal and column list appear in the validation query. BINARY_CHECKSUM depends
		' on its arguments and their order, so changing one list without the other makes stored
		' and recomputed values disagree.
		strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
		strSQL.AppendLine("      ,Vl_Credito")
		strSQL.AppendLine("      ,Vl_CreditoDisponivelParaUtilizacao")
		strSQL.AppendLine("      ,Vl_CreditoExtemporaneo")
		strSQL.AppendLine("      ,Vl_CreditoPeriodoFuturo")
		strSQL.AppendLine("      ,Vl_CreditoUtilizadoEmPeriodosAnteriores")
		strSQL.AppendLine("      ,Vl_CreditoUtilizadoNessePeriodo)")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
		strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
		strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
		strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Records the current row count of CreditoCofins as the stored checksum on the CheckSumTabela
	''' row whose Nm_Tabela is 'CreditoCofins'. If that row does not exist, the statement updates
	''' nothing.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
	Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("UPDATE CheckSumTabela")
		' Count(*) already yields 0 for an empty table, so the stored value is simply the number
		' of rows at the moment of the call, for example 12.
		strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CreditoCofins)")
		strSQL.AppendLine("WHERE  Nm_Tabela = 'CreditoCofins'")
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Returns one row whose Qt_DiferencaCheckSum is the current row count minus the stored count.
	''' It is 0 when the count matches the last call to _selectUpDateCheckSumDeTabelaPAFSQL,
	''' positive after inserts not followed by that call (stored 10, now 12, gives 2), and negative
	''' after deletes. If CheckSumTabela has no 'CreditoCofins' row, the subquery is NULL and so is
	''' the difference. Only the count is compared, so one insert plus one delete leaves it at 0.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		strSQL.AppendLine("                             FROM   CheckSumTabela")
		strSQL.AppendLine("                            WHERE  Nm_Tabela = 'CreditoCofins') As Qt_DiferencaCheckSum")
		strSQL.AppendLine("FROM   CreditoCofins")
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' For each row matching the five key parameters, returns the stored No_ChecksumPAF minus a
	''' fresh checksum over the same literal and columns used by
	''' _selectUpDateCheckSumDeRegistroPAFSQL. A result of 0 means the values hash as they did when
	''' stored; any other number means they changed since. No row comes back if the key matches
	''' nothing, and a NULL stored checksum gives NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
	Dim strSQL As New Text.StringBuilder

		strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
		strSQL.AppendLine("      ,Vl_Credito")
		strSQL.AppendLine("      ,Vl_CreditoDisponivelParaUtilizacao")
		strSQL.AppendLine("      ,Vl_CreditoExtemporaneo")
		strSQL.AppendLine("      ,Vl_CreditoPeriodoFuturo")
		strSQL.AppendLine("      ,Vl_CreditoUtilizadoEmPeriodosAnteriores")
		strSQL.AppendLine("      ,Vl_CreditoUtilizadoNessePeriodo)")
		strSQL.AppendLine("FROM   CreditoCofins")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
		strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
		strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
		strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")
		Return strSQL.ToString()
	End Function




End Class
