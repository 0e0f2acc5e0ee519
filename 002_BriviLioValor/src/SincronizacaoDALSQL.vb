' Builds SQL text for the Sincronizacao table: filtered and keyed reads, insert, update and
' delete, plus statements that keep and check a row count in CheckSumTabela and a delete by event
' and key. The filtered select adds each active filter with WHERE or And and always ends with
' ORDER BY Id_Sincronizacao. The key-based reads return BINARY_CHECKSUM(*), so a stored value can
' be compared with the result of the checksum-only query. The table-level pair works together: the
' update stores the current row count, and the validation query returns the live count minus that
' stored count.
Imports System.Text

Friend Class SincronizacaoDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New StringBuilder

		Return sql.ToString

	End Function

	''' <summary>
	''' Any of these means no filter: a blank or whitespace-only string, an Id of 0, or a default
	''' DateTime. The date range applies only when both bounds are set, so a lone start or end date
	''' is ignored.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional ByVal DsChave As String = "", Optional ByVal DsEvento As String = "", Optional ByVal HrSincronizacaoInicial As DateTime = Nothing, Optional ByVal HrSincronizacaoFinal As DateTime = Nothing, Optional ByVal IdSincronizacao As Int32 = Nothing, Optional ByVal NmTabela As String = "") As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       Sincronizacao.Ds_Chave,")
		sql.AppendLine("       Sincronizacao.Ds_Evento,")
		sql.AppendLine("       Sincronizacao.Hr_Sincronizacao,")
		sql.AppendLine("       Sincronizacao.Id_Sincronizacao,")
		sql.AppendLine("       Sincronizacao.Nm_Tabela,")
		sql.AppendLine("       Sincronizacao.Nm_UsuarioDB,")
		sql.AppendLine("       Sincronizacao.No_BinaryChecksum,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   Sincronizacao")

		If DsChave.Trim <> "" Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			' Only the column is upper-cased, so the caller must pass the pattern in upper case
			' with its own % wildcards; the same holds for the event and table filters below.
			sql.AppendLine("Upper(Sincronizacao.Ds_Chave) Like @DsChave")
		End If

		If DsEvento.Trim <> "" Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Upper(Sincronizacao.Ds_Evento) Like @DsEvento")
		End If

		' Between includes both ends, so rows stamped exactly at either bound match.
		If (HrSincronizacaoInicial <> Nothing) And (HrSincronizacaoFinal <> Nothing) Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Sincronizacao.Hr_Sincronizacao Between @HrSincronizacaoInicial AND @HrSincronizacaoFinal")
		End If

		If IdSincronizacao <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Sincronizacao.Id_Sincronizacao=@IdSincronizacao")
		End If

		If NmTabela.Trim <> "" Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Upper(Sincronizacao.Nm_Tabela) Like @NmTabela")
		End If

		' Appended after all filters so that ORDER BY follows any WHERE. Rows come back in
		' ascending Id order even when no filter is active.
		sql.AppendLine("order By Id_Sincronizacao")

		Return sql.ToString

	End Function

	''' <summary>
	''' Unlike the filtered select, this adds no ORDER BY; an Id of 0 adds no WHERE and so returns
	''' every row.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef IdSincronizacao As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       Sincronizacao.Ds_Chave,")
		sql.AppendLine("       Sincronizacao.Ds_Evento,")
		sql.AppendLine("       Sincronizacao.Hr_Sincronizacao,")
		sql.AppendLine("       Sincronizacao.Id_Sincronizacao,")
		sql.AppendLine("       Sincronizacao.Nm_Tabela,")
		sql.AppendLine("       Sincronizacao.Nm_UsuarioDB,")
		sql.AppendLine("       Sincronizacao.No_BinaryChecksum,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   Sincronizacao")

		If IdSincronizacao <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Sincronizacao.Id_Sincronizacao=@IdSincronizacao")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns the stored No_BinaryChecksum column but not a computed BINARY_CHECKSUM(*), and lists
	''' the Id first. Readers that use column positions therefore see a different order here than in
	''' the other selects.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef IdSincronizacao As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       Sincronizacao.Id_Sincronizacao,")
		sql.AppendLine("       Sincronizacao.Ds_Chave,")
		sql.AppendLine("       Sincronizacao.Ds_Evento,")
		sql.AppendLine("       Sincronizacao.Hr_Sincronizacao,")
		sql.AppendLine("       Sincronizacao.Nm_Tabela,")
		sql.AppendLine("       Sincronizacao.Nm_UsuarioDB,")
		sql.AppendLine("       Sincronizacao.No_BinaryChecksum")

		sql.AppendLine("FROM   Sincronizacao")

		If IdSincronizacao <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Sincronizacao.Id_Sincronizacao=@IdSincronizacao")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns only the computed checksum, for comparing with a No_CheckSum read earlier without
	''' fetching the row again.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdSincronizacao As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   Sincronizacao")

		If IdSincronizacao <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Sincronizacao.Id_Sincronizacao=@IdSincronizacao")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' All seven columns come from parameters, including Id_Sincronizacao and No_BinaryChecksum;
	''' this statement generates none of them.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New StringBuilder

		sql.AppendLine("INSERT INTO Sincronizacao")
		sql.AppendLine("           (Ds_Chave")
		sql.AppendLine("           ,Ds_Evento")
		sql.AppendLine("           ,Hr_Sincronizacao")
		sql.AppendLine("           ,Id_Sincronizacao")
		sql.AppendLine("           ,Nm_Tabela")
		sql.AppendLine("           ,Nm_UsuarioDB")
		sql.AppendLine("           ,No_BinaryChecksum)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Ds_Chave")
		sql.AppendLine("           ,@Ds_Evento")
		sql.AppendLine("           ,@Hr_Sincronizacao")
		sql.AppendLine("           ,@Id_Sincronizacao")
		sql.AppendLine("           ,@Nm_Tabela")
		sql.AppendLine("           ,@Nm_UsuarioDB")
		sql.AppendLine("           ,@No_BinaryChecksum)")

		Return sql.ToString

	End Function

	''' <summary>
	''' Every column except the Id is overwritten, so the caller must pass all six values even when
	''' only one has changed.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New StringBuilder

		sql.AppendLine("Update Sincronizacao")
		sql.AppendLine("SET    Ds_Chave = @Ds_Chave")
		sql.AppendLine("      ,Ds_Evento = @Ds_Evento")
		sql.AppendLine("      ,Hr_Sincronizacao = @Hr_Sincronizacao")
		sql.AppendLine("      ,Nm_Tabela = @Nm_Tabela")
		sql.AppendLine("      ,Nm_UsuarioDB = @Nm_UsuarioDB")
		sql.AppendLine("      ,No_BinaryChecksum = @No_BinaryChecksum")
		sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

		Return sql.ToString

	End Function

	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   Sincronizacao")
		sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

		Return sql.ToString

	End Function

	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

		Dim sql As New StringBuilder

		sql.AppendLine("Update Sincronizacao")
		sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_Chave")
		sql.AppendLine("      ,Ds_Evento")
		sql.AppendLine("      ,Hr_Sincronizacao")
		sql.AppendLine("      ,Nm_Tabela")
		sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

		Return sql.ToString

	End Function

	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

		' Stores the current row count of Sincronizacao, not a hash, in the CheckSumTabela row
		' named 'Sincronizacao'. If that row is missing, nothing is updated.
		Dim sql As New StringBuilder

		sql.AppendLine("UPDATE CheckSumTabela")
		sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Sincronizacao)")
		sql.AppendLine("WHERE  Nm_Tabela = 'Sincronizacao'")

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns the live row count minus the stored count: 120 rows against a stored 118 gives 2,
	''' and 0 means the count is unchanged since the last store. With no 'Sincronizacao' row in
	''' CheckSumTabela, the subquery yields NULL and so does the difference.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

		Dim sql As New StringBuilder

		sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		sql.AppendLine("                             FROM   CheckSumTabela")
		sql.AppendLine("                            WHERE  Nm_Tabela = 'Sincronizacao') As Qt_DiferencaCheckSum")
		sql.AppendLine("FROM   Sincronizacao")

		Return sql.ToString

	End Function

	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

		Dim sql As New StringBuilder

		sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ds_Chave")
		sql.AppendLine("      ,Ds_Evento")
		sql.AppendLine("      ,Hr_Sincronizacao")
		sql.AppendLine("      ,Nm_Tabela")
		sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

		Return sql.ToString

	End Function

	''' <summary>
	''' Matches event and key by exact equality, unlike the LIKE filters of the select. It removes
	''' every row that has both values, which may be more than one.
	''' </summary>
	Friend Shared Function _excluirSincronizacaoSQL() As String

		Dim sql As New StringBuilder

		sql.AppendLine("Delete")
		sql.AppendLine("From  Sincronizacao")
		sql.AppendLine("Where Ds_Evento =@DsEvento")
		sql.AppendLine("      And Ds_Chave =@DsChave")

		Return sql.ToString

	End Function

End Class
