Friend Class ConsumoComandaEletronicaDALSQL
	''' <summary>
	''' Returns a batch that reads the current sequence value and then increments it, both inside
	''' one transaction, so the number read is handed out once and the stored counter moves on to
	''' the next one.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("BEGIN TRAN")
		' Appends No_BD, left-padded to two digits, after the sequence and converts the text to an
		' integer. For example, sequence 57 with No_BD 3 gives '57' + '0' + '3' = 5703, and No_BD
		' 12 gives 5712. When No_BD has more than two digits, REPLICATE gets a negative count and
		' returns NULL, so the whole result is NULL. The concatenation must fit in an integer or
		' the conversion raises an error.
		oSelect.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
		' UPDLOCK with HOLDLOCK keeps the sequence row locked from this read until COMMIT, so a
		' concurrent batch cannot read the same value before the UPDATE below runs. Parametro is
		' joined with no condition, so each Parametro row yields one result row.
		oSelect.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
		oSelect.AppendLine("WHERE  Nm_Atributo = 'No_ConsumoComandaEletronica'")

		' Must follow the SELECT inside the same transaction. Done in the other order, the caller
		' would receive the already incremented value.
		oSelect.AppendLine("UPDATE SequenciadorGeral ")
		oSelect.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
		oSelect.AppendLine("WHERE  Nm_Atributo = 'No_ConsumoComandaEletronica'")
		oSelect.AppendLine("COMMIT TRAN")

		Return oSelect.ToString
	End Function

	''' <summary>
	''' A zero argument means "no filter" for that column, so calling with all defaults returns
	''' every consumption joined to its product. Ds_Andamento maps states 1, 2 and 3 to text and is
	''' NULL for any other value. No_CheckSum is BINARY_CHECKSUM over all columns of the joined row,
	''' which can later be compared with the value from _obterNoCheckSumSQLSelect.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, Optional NoComandaEletronica As Integer = 0, Optional NoConsumoComandaEletronica As Integer = 0) As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("SELECT ")
		oSelect.AppendLine("       ConsumoComandaEletronica.Cd_PessoaUsuaria,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Cd_Produto,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Dt_Emissao,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Ic_Sincronizado,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Andamento,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_ComandaEletronica,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_ConsumoComandaEletronica,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_CupomFiscal,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Impressora,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Item,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Qt_Unidade,")
		oSelect.AppendLine("       Produto.Nm_Produto,")
		oSelect.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE' When 2 Then 'EMITIDO CUPOM FISCAL' When 3 Then 'EXCLUIDO' End As Ds_Andamento,")
		oSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		oSelect.AppendLine("FROM   ConsumoComandaEletronica")
		' The INNER JOIN drops consumption rows whose Cd_Produto has no Produto row.
		oSelect.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ConsumoComandaEletronica.Cd_Produto")

		' Starts False. The first nonzero filter emits WHERE and sets it, and every later filter
		' is prefixed with And. For example, (0, 5, 9) produces "WHERE
		' No_ComandaEletronica=@NoComandaEletronica And
		' No_ConsumoComandaEletronica=@NoConsumoComandaEletronica".
		Dim fl_primeiro_filtro As Boolean

		If CdPessoaUsuaria <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
		End If
		If NoConsumoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ConsumoComandaEletronica=@NoConsumoComandaEletronica")
		End If

		Return oSelect.ToString
	End Function
	''' <summary>
	''' Produces the same text as _consultarSQLSelect, but all three arguments are required. They
	''' are declared ByRef and are only read. A zero still omits that condition.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer, ByRef NoConsumoComandaEletronica As Integer) As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("SELECT ")
		oSelect.AppendLine("       ConsumoComandaEletronica.Cd_PessoaUsuaria,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Cd_Produto,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Dt_Emissao,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Ic_Sincronizado,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Andamento,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_ComandaEletronica,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_ConsumoComandaEletronica,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_CupomFiscal,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Impressora,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Item,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Qt_Unidade,")
		oSelect.AppendLine("       Produto.Nm_Produto,")
		oSelect.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE' When 2 Then 'EMITIDO CUPOM FISCAL' When 3 Then 'EXCLUIDO' End As Ds_Andamento,")
		oSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		oSelect.AppendLine("FROM   ConsumoComandaEletronica")
		oSelect.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ConsumoComandaEletronica.Cd_Produto")

		Dim fl_primeiro_filtro As Boolean

		If CdPessoaUsuaria <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
		End If
		If NoConsumoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ConsumoComandaEletronica=@NoConsumoComandaEletronica")
		End If

		Return oSelect.ToString
	End Function
	''' <summary>
	''' Selects only the table's own columns, with no Produto join, no Ds_Andamento and no checksum.
	''' Because there is no join, this can find rows that the two joined selects would not return.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer, ByRef NoConsumoComandaEletronica As Integer) As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("SELECT ")
		oSelect.AppendLine("       ConsumoComandaEletronica.Cd_PessoaUsuaria,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Cd_Produto,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Dt_Emissao,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Ic_Sincronizado,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Andamento,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_ComandaEletronica,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_ConsumoComandaEletronica,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_CupomFiscal,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Impressora,")
		oSelect.AppendLine("       ConsumoComandaEletronica.No_Item,")
		oSelect.AppendLine("       ConsumoComandaEletronica.Qt_Unidade")
		oSelect.AppendLine("FROM   ConsumoComandaEletronica")

		' Uses the same WHERE/And chaining as the other selects, so zero arguments again widen the
		' match.
		Dim fl_primeiro_filtro As Boolean

		If CdPessoaUsuaria <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
		End If
		If NoConsumoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ConsumoComandaEletronica=@NoConsumoComandaEletronica")
		End If

		Return oSelect.ToString

	End Function
	''' <summary>
	''' Returns only No_CheckSum over the same joined FROM as the full selects. With the same keys
	''' bound, it gives the same per-row value as their No_CheckSum column. A row changed since it
	''' was read then shows a different number, unless the checksum happens to collide.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer, ByRef NoConsumoComandaEletronica As Integer) As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("SELECT ")
		oSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		oSelect.AppendLine("FROM   ConsumoComandaEletronica")
		oSelect.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ConsumoComandaEletronica.Cd_Produto")

		Dim fl_primeiro_filtro As Boolean

		' All zeros returns one checksum per joined row rather than a single value.
		If CdPessoaUsuaria <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
		End If
		If NoConsumoComandaEletronica <> 0 Then
			If Not fl_primeiro_filtro Then
				fl_primeiro_filtro = True
				oSelect.AppendLine("WHERE    ")
			Else
				oSelect.AppendLine("         And ")
			End If
			oSelect.AppendLine("ConsumoComandaEletronica.No_ConsumoComandaEletronica=@NoConsumoComandaEletronica")
		End If

		Return oSelect.ToString

	End Function
	''' <summary>
	''' Every column, including the key No_ConsumoComandaEletronica, is supplied by the caller. No
	''' value is generated here, so the caller obtains it first, for example from
	''' _consultarSQLSelectIdentificador.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("INSERT INTO ConsumoComandaEletronica")
		oSelect.AppendLine("           (Cd_PessoaUsuaria")
		oSelect.AppendLine("           ,Cd_Produto")
		oSelect.AppendLine("           ,Dt_Emissao")
		oSelect.AppendLine("           ,Ic_Sincronizado")
		oSelect.AppendLine("           ,No_Andamento")
		oSelect.AppendLine("           ,No_ComandaEletronica")
		oSelect.AppendLine("           ,No_ConsumoComandaEletronica")
		oSelect.AppendLine("           ,No_CupomFiscal")
		oSelect.AppendLine("           ,No_Impressora")
		oSelect.AppendLine("           ,No_Item")
		oSelect.AppendLine("           ,Qt_Unidade)")
		oSelect.AppendLine("VALUES")
		' The parameter names here carry underscores, unlike the filter parameters of the select
		' methods.
		oSelect.AppendLine("           (@Cd_PessoaUsuaria")
		oSelect.AppendLine("           ,@Cd_Produto")
		oSelect.AppendLine("           ,@Dt_Emissao")
		oSelect.AppendLine("           ,@Ic_Sincronizado")
		oSelect.AppendLine("           ,@No_Andamento")
		oSelect.AppendLine("           ,@No_ComandaEletronica")
		oSelect.AppendLine("           ,@No_ConsumoComandaEletronica")
		oSelect.AppendLine("           ,@No_CupomFiscal")
		oSelect.AppendLine("           ,@No_Impressora")
		oSelect.AppendLine("           ,@No_Item")
		oSelect.AppendLine("           ,@Qt_Unidade)")

		Return oSelect.ToString

	End Function
	''' <summary>
	''' Overwrites every non-key column. The three key columns are only matched in WHERE and are
	''' never changed, so moving a row to another user or comanda needs a delete and an insert. If
	''' no row matches, zero rows are affected and no error is raised.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("Update ConsumoComandaEletronica")
		oSelect.AppendLine("SET    Cd_Produto = @Cd_Produto")
		oSelect.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
		oSelect.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		oSelect.AppendLine("      ,No_Andamento = @No_Andamento")
		oSelect.AppendLine("      ,No_CupomFiscal = @No_CupomFiscal")
		oSelect.AppendLine("      ,No_Impressora = @No_Impressora")
		oSelect.AppendLine("      ,No_Item = @No_Item")
		oSelect.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
		' All three conditions are always present, so the caller must bind all three key
		' parameters, even those that are zero.
		oSelect.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		oSelect.AppendLine("       And No_ComandaEletronica = @No_ComandaEletronica")
		oSelect.AppendLine("       And No_ConsumoComandaEletronica = @No_ConsumoComandaEletronica")

		Return oSelect.ToString

	End Function
	''' <summary>
	''' Physically removes the single row matched by the full three-column key, using the same WHERE
	''' as the update. Setting No_Andamento to 3 through the update is a separate operation that
	''' keeps the row.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim oSelect As New System.Text.StringBuilder

		oSelect.AppendLine("DELETE ")
		oSelect.AppendLine("FROM   ConsumoComandaEletronica")
		oSelect.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		oSelect.AppendLine("       And No_ComandaEletronica = @No_ComandaEletronica")
		oSelect.AppendLine("       And No_ConsumoComandaEletronica = @No_ConsumoComandaEletronica")


		Return oSelect.ToString

	End Function
End Class
