' Builds SQL Server statement text for the IdentificacaoDoCliente table, keyed by Cd_Cliente,
' Cd_PessoaUsuaria and Id_CampoExtraCF; callers bind every @ parameter a text names. The select
' builders add a WHERE condition for each key argument that is nonzero or not blank. The insert,
' update, delete and record-checksum texts always need all three key parameters. A per-row
' No_CheckSumPAF over the two non-key columns and a row count in CheckSumTabela are each stored by
' one builder and compared with current data by another.
Imports System.Text

Friend Class IdentificacaoDoClienteDALSQL



	''' <summary>
	''' Appends nothing, so no identifier query is built for this table.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New StringBuilder()

		Return sql.ToString()
	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0 , Optional ByVal IdCampoExtraCF As String = "" ) As String

		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       IdentificacaoDoCliente.Cd_Cliente,")
		sql.AppendLine("       IdentificacaoDoCliente.Cd_PessoaUsuaria,")
		sql.AppendLine("       IdentificacaoDoCliente.Ic_Sincronizado,")
		sql.AppendLine("       IdentificacaoDoCliente.Id_CampoExtraCF,")
		sql.AppendLine("       IdentificacaoDoCliente.Nm_IdentificacaoDoCliente,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   IdentificacaoDoCliente")

		Dim bAND As Boolean
		If CdCliente <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_Cliente=@CdCliente")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		' Trim only decides whether to add the condition; the value bound to @IdCampoExtraCF is
		' whatever the caller supplies, untrimmed by this code.
		If IdCampoExtraCF.Trim() <> "" Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			' The column is upper-cased before the comparison, so under a case-sensitive collation
			' the bound value must be upper case to match: a stored 'ab1' matches 'AB1' but not
			' 'ab1'.
			sql.AppendLine("Upper(IdentificacaoDoCliente.Id_CampoExtraCF) =@IdCampoExtraCF")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Builds the same text as _consultarSQLSelect, with all three filter arguments required; the
	''' ByRef arguments are only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As String
	  
		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       IdentificacaoDoCliente.Cd_Cliente,")
		sql.AppendLine("       IdentificacaoDoCliente.Cd_PessoaUsuaria,")
		sql.AppendLine("       IdentificacaoDoCliente.Ic_Sincronizado,")
		sql.AppendLine("       IdentificacaoDoCliente.Id_CampoExtraCF,")
		sql.AppendLine("       IdentificacaoDoCliente.Nm_IdentificacaoDoCliente,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   IdentificacaoDoCliente")
		Dim bAND As Boolean
		If CdCliente <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_Cliente=@CdCliente")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If IdCampoExtraCF.Trim() <> "" Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Upper(IdentificacaoDoCliente.Id_CampoExtraCF) =@IdCampoExtraCF")
		End If
		Return sql.ToString()
	End Function

	''' <summary>
	''' Uses the same filters but returns only the stored columns, with Cd_PessoaUsuaria first and
	''' no checksum.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As String

		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       IdentificacaoDoCliente.Cd_PessoaUsuaria,")
		sql.AppendLine("       IdentificacaoDoCliente.Cd_Cliente,")
		sql.AppendLine("       IdentificacaoDoCliente.Ic_Sincronizado,")
		sql.AppendLine("       IdentificacaoDoCliente.Id_CampoExtraCF,")
		sql.AppendLine("       IdentificacaoDoCliente.Nm_IdentificacaoDoCliente")
		sql.AppendLine("FROM   IdentificacaoDoCliente")
		Dim bAND As Boolean
		If CdCliente <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_Cliente=@CdCliente")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If IdCampoExtraCF.Trim() <> "" Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Upper(IdentificacaoDoCliente.Id_CampoExtraCF) =@IdCampoExtraCF")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Returns only BINARY_CHECKSUM(*), which covers every column, so a caller can compare it with
	''' an earlier No_CheckSum without loading the row.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As String

		Dim sql As New StringBuilder()
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   IdentificacaoDoCliente")
		Dim bAND As Boolean
		If CdCliente <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_Cliente=@CdCliente")
		End If
		If CdPessoaUsuaria <> 0 Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("IdentificacaoDoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If IdCampoExtraCF.Trim() <> "" Then
			If bAND = False Then
				sql.AppendLine("WHERE    ")
				bAND = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("Upper(IdentificacaoDoCliente.Id_CampoExtraCF) =@IdCampoExtraCF")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' No_CheckSumPAF is not set, so a new row needs _selectUpDateCheckSumDeRegistroPAFSQL before
	''' its record validation returns 0. The count in CheckSumTabela also needs storing again.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New StringBuilder()
		If (1 = 1) Then
			sql.AppendLine("INSERT INTO IdentificacaoDoCliente")
			sql.AppendLine("           (Cd_Cliente")
			sql.AppendLine("           ,Cd_PessoaUsuaria")
			sql.AppendLine("           ,Ic_Sincronizado")
			sql.AppendLine("           ,Id_CampoExtraCF")
			sql.AppendLine("           ,Nm_IdentificacaoDoCliente)")
			sql.AppendLine("VALUES")
			sql.AppendLine("           (@Cd_Cliente")
			sql.AppendLine("           ,@Cd_PessoaUsuaria")
			sql.AppendLine("           ,@Ic_Sincronizado")
			sql.AppendLine("           ,@Id_CampoExtraCF")
			sql.AppendLine("           ,@Nm_IdentificacaoDoCliente)")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Only Ic_Sincronizado and Nm_IdentificacaoDoCliente change. Id_CampoExtraCF is compared
	''' exactly here, without the Upper used by the selects, so the bound value must match the
	''' stored case. The record checksum must be stored again afterwards.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New StringBuilder()
		If (0 = 0) Then
			sql.AppendLine("Update IdentificacaoDoCliente")
			sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
			sql.AppendLine("      ,Nm_IdentificacaoDoCliente = @Nm_IdentificacaoDoCliente")
			sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
			sql.AppendLine("       And Id_CampoExtraCF = @Id_CampoExtraCF")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' Matches on all three keys, with the same exact-case Id_CampoExtraCF comparison as the
	''' update; removing a row changes the count kept in CheckSumTabela.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New StringBuilder()
		If (0 = 0) Then
			sql.AppendLine("DELETE ")
			sql.AppendLine("FROM   IdentificacaoDoCliente")
			sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
			sql.AppendLine("       And Id_CampoExtraCF = @Id_CampoExtraCF")
		End If
		Return sql.ToString()

	End Function

	''' <summary>
	''' The checksum covers the fixed literal and then only the two non-key columns. The literal and
	''' the order must equal those in _selectValidarCheckSumDeRegistroPAFSQL, or an untouched row
	''' validates as nonzero.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

		Dim sql As New StringBuilder()
		If (0 = 0) Then
			sql.AppendLine("Update IdentificacaoDoCliente")
			sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
			sql.AppendLine("      ,Nm_IdentificacaoDoCliente)")
			sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
			sql.AppendLine("       And Id_CampoExtraCF = @Id_CampoExtraCF")
		End If
		Return sql.ToString()

	End Function
	''' <summary>
	''' Stores the row count as the table checksum, so 40 rows gives 40. Only the CheckSumTabela row
	''' named 'IdentificacaoDoCliente' changes, and if that row is missing nothing is updated.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

		Dim sql As new StringBuilder()
		sql.AppendLine("UPDATE CheckSumTabela")
		sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM IdentificacaoDoCliente)")
		sql.AppendLine("WHERE  Nm_Tabela = 'IdentificacaoDoCliente'")
		Return sql.ToString()

	End Function

	''' <summary>
	''' Qt_DiferencaCheckSum is the current count minus the stored count: 41 rows against a stored
	''' 40 gives 1, and 0 means the counts are equal. A missing CheckSumTabela row gives NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

		Dim sql As new StringBuilder()
		sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		sql.AppendLine("                             FROM   CheckSumTabela")
		sql.AppendLine("                            WHERE  Nm_Tabela = 'IdentificacaoDoCliente') As Qt_DiferencaCheckSum")
		sql.AppendLine("FROM   IdentificacaoDoCliente")
		Return sql.ToString()

	End Function
	''' <summary>
	''' Returns the stored checksum minus the recomputed one for one row, giving 0 while both
	''' non-key columns still produce the stored value. The key columns are not in the checksum, so
	''' changes to them are not detected here.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

		Dim sql As New StringBuilder()
		If (0 = 0) Then
			sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
			sql.AppendLine("      ,Nm_IdentificacaoDoCliente)")
			sql.AppendLine("FROM   IdentificacaoDoCliente")
			sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
			sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
			sql.AppendLine("       And Id_CampoExtraCF = @Id_CampoExtraCF")
		End If
		Return sql.ToString()

	End Function


End Class
