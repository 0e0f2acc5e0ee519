' Builds SQL Server statement text for the HorarioTrabalho table as plain strings. Nothing here
' opens a connection or binds values, so callers must add every @ parameter a text names. The
' select builders add a WHERE condition only for key arguments that are nonzero, while the insert,
' update and delete texts always need both key parameters. Integrity rests on two checks: a
' per-row No_CheckSumPAF over the non-key columns, and a row count kept in CheckSumTabela. Each
' check has one builder that stores its value and another that returns its difference from the
' current data.
Imports System.Text

Friend Class HorarioTrabalhoDALSQL



	''' <summary>
	''' Appends nothing, so no identifier query is built for this table.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New StringBuilder()

		Return sql.ToString()
	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdHorarioTrabalho As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0 ) As String

		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       HorarioTrabalho.Cd_HorarioTrabalho,")
		sql.AppendLine("       HorarioTrabalho.Cd_PessoaUsuaria,")
		sql.AppendLine("       HorarioTrabalho.Hr_Final_AI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Final_DI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Inicial_AI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Inicial_DI,")
		sql.AppendLine("       HorarioTrabalho.Ic_Sincronizado,")
		sql.AppendLine("       HorarioTrabalho.Qt_DivisaoDaJornadaDiaria,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosIntervaloDiluido,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosPermanenciaEmpresa,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosTrabalhado,")
		' Style 114 gives hh:mi:ss:mmm and varchar(8) keeps only hh:mi:ss, so a start of 08:00 and
		' an end of 12:00 read as 08:00:00 à 12:00:00; only the AI pair is shown.
		sql.AppendLine("       Convert(varchar(8),Hr_Inicial_AI,114) + ' à ' + Convert(Varchar(8),Hr_Final_AI,114) As Ds_HorarioTrabalho,")
		' BINARY_CHECKSUM(*) covers every column of the row, including unlisted ones, so any
		' change to the row alters No_CheckSum.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   HorarioTrabalho")

		' bAND starts False, so the first active filter writes WHERE and a later one writes And;
		' with both keys nonzero the text ends WHERE
		' HorarioTrabalho.Cd_HorarioTrabalho=@CdHorarioTrabalho And
		' HorarioTrabalho.Cd_PessoaUsuaria=@CdPessoaUsuaria.
		Dim bAND As Boolean
		If CdHorarioTrabalho <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_HorarioTrabalho=@CdHorarioTrabalho")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Builds the same text as _consultarSQLSelect; the keys are passed ByRef but are only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As String
	  
		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       HorarioTrabalho.Cd_HorarioTrabalho,")
		sql.AppendLine("       HorarioTrabalho.Cd_PessoaUsuaria,")
		sql.AppendLine("       HorarioTrabalho.Hr_Final_AI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Final_DI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Inicial_AI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Inicial_DI,")
		sql.AppendLine("       HorarioTrabalho.Ic_Sincronizado,")
		sql.AppendLine("       HorarioTrabalho.Qt_DivisaoDaJornadaDiaria,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosIntervaloDiluido,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosPermanenciaEmpresa,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosTrabalhado,")
		sql.AppendLine("       Convert(varchar(8),Hr_Inicial_AI,114) + ' à ' + Convert(Varchar(8),Hr_Final_AI,114) As Ds_HorarioTrabalho,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   HorarioTrabalho")
		Dim bAND As Boolean
		If CdHorarioTrabalho <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_HorarioTrabalho=@CdHorarioTrabalho")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return sql.ToString()
	End Function

	''' <summary>
	''' Uses the same filters but returns only the stored columns, without the description and
	''' checksum, and with the two key columns in swapped order, which matters to callers that read
	''' by position.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As String

		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       HorarioTrabalho.Cd_PessoaUsuaria,")
		sql.AppendLine("       HorarioTrabalho.Cd_HorarioTrabalho,")
		sql.AppendLine("       HorarioTrabalho.Hr_Final_AI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Final_DI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Inicial_AI,")
		sql.AppendLine("       HorarioTrabalho.Hr_Inicial_DI,")
		sql.AppendLine("       HorarioTrabalho.Ic_Sincronizado,")
		sql.AppendLine("       HorarioTrabalho.Qt_DivisaoDaJornadaDiaria,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosIntervaloDiluido,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosPermanenciaEmpresa,")
		sql.AppendLine("       HorarioTrabalho.Qt_MinutosTrabalhado")
		sql.AppendLine("FROM   HorarioTrabalho")
		Dim bAND As Boolean
		If CdHorarioTrabalho <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_HorarioTrabalho=@CdHorarioTrabalho")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Returns only the row checksum for the filtered rows, so a caller can compare it with a
	''' No_CheckSum read earlier without loading the other columns.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As String

		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   HorarioTrabalho")
		Dim bAND As Boolean
		If CdHorarioTrabalho <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_HorarioTrabalho=@CdHorarioTrabalho")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("HorarioTrabalho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' The column list and the VALUES list are matched by position, so they must stay in the same
	''' order. No_CheckSumPAF is not set here, so a new row needs
	''' _selectUpDateCheckSumDeRegistroPAFSQL afterwards, and the count in CheckSumTabela needs
	''' _selectUpDateCheckSumDeTabelaPAFSQL.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New StringBuilder()
		If (1 = 1) Then
			sql.AppendLine("INSERT INTO HorarioTrabalho")
			sql.AppendLine("           (Cd_HorarioTrabalho")
			sql.AppendLine("           ,Cd_PessoaUsuaria")
			sql.AppendLine("           ,Hr_Final_AI")
			sql.AppendLine("           ,Hr_Final_DI")
			sql.AppendLine("           ,Hr_Inicial_AI")
			sql.AppendLine("           ,Hr_Inicial_DI")
			sql.AppendLine("           ,Ic_Sincronizado")
			sql.AppendLine("           ,Qt_DivisaoDaJornadaDiaria")
			sql.AppendLine("           ,Qt_MinutosIntervaloDiluido")
			sql.AppendLine("           ,Qt_MinutosPermanenciaEmpresa")
			sql.AppendLine("           ,Qt_MinutosTrabalhado)")
			sql.AppendLine("VALUES")
			sql.AppendLine("           (@Cd_HorarioTrabalho")
			sql.AppendLine("           ,@Cd_PessoaUsuaria")
			sql.AppendLine("           ,@Hr_Final_AI")
			sql.AppendLine("           ,@Hr_Final_DI")
			sql.AppendLine("           ,@Hr_Inicial_AI")
			sql.AppendLine("           ,@Hr_Inicial_DI")
			sql.AppendLine("           ,@Ic_Sincronizado")
			sql.AppendLine("           ,@Qt_DivisaoDaJornadaDiaria")
			sql.AppendLine("           ,@Qt_MinutosIntervaloDiluido")
			sql.AppendLine("           ,@Qt_MinutosPermanenciaEmpresa")
			sql.AppendLine("           ,@Qt_MinutosTrabalhado)")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Both keys appear only in the WHERE clause, so they pick the row and are never changed.
	''' No_CheckSumPAF is left as it was, so the record checksum must be stored again afterwards, or
	''' its validation stops returning 0.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New StringBuilder()
		If True Then
			sql.AppendLine("Update HorarioTrabalho")
			sql.AppendLine("SET    Hr_Final_AI = @Hr_Final_AI")
			sql.AppendLine("      ,Hr_Final_DI = @Hr_Final_DI")
			sql.AppendLine("      ,Hr_Inicial_AI = @Hr_Inicial_AI")
			sql.AppendLine("      ,Hr_Inicial_DI = @Hr_Inicial_DI")
			sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
			sql.AppendLine("      ,Qt_DivisaoDaJornadaDiaria = @Qt_DivisaoDaJornadaDiaria")
			sql.AppendLine("      ,Qt_MinutosIntervaloDiluido = @Qt_MinutosIntervaloDiluido")
			sql.AppendLine("      ,Qt_MinutosPermanenciaEmpresa = @Qt_MinutosPermanenciaEmpresa")
			sql.AppendLine("      ,Qt_MinutosTrabalhado = @Qt_MinutosTrabalhado")
			sql.AppendLine("WHERE  Cd_HorarioTrabalho = @Cd_HorarioTrabalho")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Removing a row changes the count, so the table checksum in CheckSumTabela must be stored
	''' again afterwards.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New StringBuilder()
		If (1 = 1) Then
			sql.AppendLine("DELETE ")
			sql.AppendLine("FROM   HorarioTrabalho")
			sql.AppendLine("WHERE  Cd_HorarioTrabalho = @Cd_HorarioTrabalho")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Stores a checksum of a fixed leading literal followed by every non-key column. The literal
	''' and the column order must match _selectValidarCheckSumDeRegistroPAFSQL exactly, or an
	''' untouched row validates as nonzero.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

		Dim sql As New StringBuilder()
		If (1 = 1) Then
			sql.AppendLine("Update HorarioTrabalho")
			sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Hr_Final_AI")
			sql.AppendLine("      ,Hr_Final_DI")
			sql.AppendLine("      ,Hr_Inicial_AI")
			sql.AppendLine("      ,Hr_Inicial_DI")
			sql.AppendLine("      ,Ic_Sincronizado")
			sql.AppendLine("      ,Qt_DivisaoDaJornadaDiaria")
			sql.AppendLine("      ,Qt_MinutosIntervaloDiluido")
			sql.AppendLine("      ,Qt_MinutosPermanenciaEmpresa")
			sql.AppendLine("      ,Qt_MinutosTrabalhado)")
			sql.AppendLine("WHERE  Cd_HorarioTrabalho = @Cd_HorarioTrabalho")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		End If
		Return sql.ToString()

	End Function
	''' <summary>
	''' The table checksum is just the row count: with 12 rows No_CheckSum becomes 12. Only the
	''' CheckSumTabela row named 'HorarioTrabalho' is touched, and if that row is missing nothing is
	''' updated.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

		Dim sql As new StringBuilder()
		sql.AppendLine("UPDATE CheckSumTabela")
		sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM HorarioTrabalho)")
		sql.AppendLine("WHERE  Nm_Tabela = 'HorarioTrabalho'")
		Return sql.ToString()

	End Function

	''' <summary>
	''' Qt_DiferencaCheckSum is the current count minus the stored count. A stored 12 against 13
	''' rows gives 1, against 11 rows gives -1, and 0 means the counts match. With no
	''' 'HorarioTrabalho' row in CheckSumTabela, the subquery and the result are NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

		Dim sql As new StringBuilder()
		sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		sql.AppendLine("                             FROM   CheckSumTabela")
		sql.AppendLine("                            WHERE  Nm_Tabela = 'HorarioTrabalho') As Qt_DiferencaCheckSum")
		sql.AppendLine("FROM   HorarioTrabalho")
		Return sql.ToString()

	End Function
	''' <summary>
	''' Returns the stored checksum minus the recomputed one for the row picked by both keys. 0
	''' means the non-key columns still give the stored value, and any other number means they
	''' differ. No row comes back if the keys match nothing, and a NULL No_CheckSumPAF gives NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

		Dim sql As New StringBuilder()
		If (1 = 1) Then
			sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Hr_Final_AI")
			sql.AppendLine("      ,Hr_Final_DI")
			sql.AppendLine("      ,Hr_Inicial_AI")
			sql.AppendLine("      ,Hr_Inicial_DI")
			sql.AppendLine("      ,Ic_Sincronizado")
			sql.AppendLine("      ,Qt_DivisaoDaJornadaDiaria")
			sql.AppendLine("      ,Qt_MinutosIntervaloDiluido")
			sql.AppendLine("      ,Qt_MinutosPermanenciaEmpresa")
			sql.AppendLine("      ,Qt_MinutosTrabalhado)")
			sql.AppendLine("FROM   HorarioTrabalho")
			sql.AppendLine("WHERE  Cd_HorarioTrabalho = @Cd_HorarioTrabalho")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		End If
		Return sql.ToString()

	End Function


End Class
