' Builds SQL Server statement text for OperacaoTEF, whose rows are identified by Nm_Rede plus
' No_TipoTransacao and link to TipoRecebimento through Cd_TipoRecebimento. The full selects
' left-join TipoRecebimento so that its name and Ds_CadastroECF come back with each operation. An
' operation whose code has no match keeps those two columns NULL. Filters are appended only for
' arguments that are set, with WHERE before the first and And before the rest. Insert, update and
' delete use the key columns with underscore parameter names, while the selects use @NmRede and
' @NoTipoTransacao.
Imports System.Data.SqlClient
Imports System.Text

Friend Class OperacaoTEFDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim SQL As New StringBuilder
		Return SQL.ToString
	End Function
	''' <summary>
	''' Byte defaults of Nothing are 0, so a receipt type or transaction type of 0 cannot be
	''' filtered for. NmRede filters only when it has non-blank text, and it must not be Nothing
	''' because Trim is called on it.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoRecebimento As Byte = Nothing, _
								Optional ByVal NmRede As String = "", _
								Optional ByVal NoTipoTransacao As Byte = Nothing) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       OperacaoTEF.Cd_TipoRecebimento,")
		SQL.AppendLine("       OperacaoTEF.Ic_Sincronizado,")
		SQL.AppendLine("       OperacaoTEF.Nm_Rede,")
		SQL.AppendLine("       OperacaoTEF.No_TipoTransacao,")
		SQL.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
		SQL.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   OperacaoTEF")
		SQL.AppendLine("       LEFT JOIN TipoRecebimento On TipoRecebimento.Cd_TipoRecebimento = OperacaoTEF.Cd_TipoRecebimento")
		Dim Parametro As Boolean
		If CdTipoRecebimento <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("OperacaoTEF.Cd_TipoRecebimento=@CdTipoRecebimento")
		End If
		If NmRede.Trim <> "" Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			' Only the column is uppercased. The bound @NmRede supplies its own case and any % or
			' _ wildcards, so a value such as 'REDE%' matches names starting with REDE, while a
			' value without wildcards must match the whole name.
			SQL.AppendLine("Upper(OperacaoTEF.Nm_Rede) Like @NmRede")
		End If
		If NoTipoTransacao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("OperacaoTEF.No_TipoTransacao=@NoTipoTransacao")
		End If
		Return SQL.ToString
	End Function
	''' <summary>
	''' Looks up a row by the two key parts. Unlike _consultarSQLSelect it has no Cd_TipoRecebimento
	''' filter, and a blank NmRede or a transaction type of 0 widens the match.
	''' </summary>
	Friend Shared Function _obterSQLSelect( _
						ByRef NmRede As String, _
						ByRef NoTipoTransacao As Byte) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       OperacaoTEF.Cd_TipoRecebimento,")
		SQL.AppendLine("       OperacaoTEF.Ic_Sincronizado,")
		SQL.AppendLine("       OperacaoTEF.Nm_Rede,")
		SQL.AppendLine("       OperacaoTEF.No_TipoTransacao,")
		SQL.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
		SQL.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   OperacaoTEF")
		SQL.AppendLine("       LEFT JOIN TipoRecebimento On TipoRecebimento.Cd_TipoRecebimento = OperacaoTEF.Cd_TipoRecebimento")
		Dim Parametro As Boolean
		If NmRede.Trim <> "" Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("Upper(OperacaoTEF.Nm_Rede) Like @NmRede")
		End If
		If NoTipoTransacao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("OperacaoTEF.No_TipoTransacao=@NoTipoTransacao")
		End If
		Return SQL.ToString
	End Function

	''' <summary>
	''' Reads OperacaoTEF alone, without the join or the checksum, and filters the same way as
	''' _obterSQLSelect.
	''' </summary>
	Friend Shared Function _existeSQLSelect( _
						ByRef NmRede As String, _
						ByRef NoTipoTransacao As Byte) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       OperacaoTEF.No_TipoTransacao,")
		SQL.AppendLine("       OperacaoTEF.Nm_Rede,")
		SQL.AppendLine("       OperacaoTEF.Cd_TipoRecebimento,")
		SQL.AppendLine("       OperacaoTEF.Ic_Sincronizado")
		SQL.AppendLine("FROM   OperacaoTEF")
		Dim Parametro As Boolean
		If NmRede.Trim <> "" Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("Upper(OperacaoTEF.Nm_Rede) Like @NmRede")
		End If
		If NoTipoTransacao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("OperacaoTEF.No_TipoTransacao=@NoTipoTransacao")
		End If
		Return SQL.ToString
	End Function
	''' <summary>
	''' Keeps the left join, so its checksum is computed over the same FROM clause as the
	''' No_CheckSum returned by the other selects.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect( _
						ByRef NmRede As String, _
						ByRef NoTipoTransacao As Byte) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   OperacaoTEF")
		SQL.AppendLine("       LEFT JOIN TipoRecebimento On TipoRecebimento.Cd_TipoRecebimento = OperacaoTEF.Cd_TipoRecebimento")
		Dim Parametro As Boolean
		If NmRede.Trim <> "" Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("Upper(OperacaoTEF.Nm_Rede) Like @NmRede")
		End If
		If NoTipoTransacao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("OperacaoTEF.No_TipoTransacao=@NoTipoTransacao")
		End If
		Return SQL.ToString
	End Function

	Friend Shared Function _consultarSQLInsert() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("INSERT INTO OperacaoTEF")
	SQL.AppendLine("           (Cd_TipoRecebimento")
	SQL.AppendLine("           ,Ic_Sincronizado")
	SQL.AppendLine("           ,Nm_Rede")
	SQL.AppendLine("           ,No_TipoTransacao)")
	SQL.AppendLine("VALUES")
	SQL.AppendLine("           (@Cd_TipoRecebimento")
	SQL.AppendLine("           ,@Ic_Sincronizado")
	SQL.AppendLine("           ,@Nm_Rede")
	SQL.AppendLine("           ,@No_TipoTransacao)")
	Return SQL.ToString
	End Function
	''' <summary>
	''' The key columns use plain equality here, while the selects match Nm_Rede with Like on an
	''' uppercased column. A pattern that finds a row there may therefore not locate it for update
	''' or delete.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("Update OperacaoTEF")
	SQL.AppendLine("SET    Cd_TipoRecebimento = @Cd_TipoRecebimento")
	SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
	SQL.AppendLine("WHERE  Nm_Rede = @Nm_Rede")
	SQL.AppendLine("       And No_TipoTransacao = @No_TipoTransacao")
	Return SQL.ToString
	End Function
	''' <summary>
	''' Deletes by exact match on both key columns, with the same parameter names as the update.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("DELETE ")
	SQL.AppendLine("FROM   OperacaoTEF")
	SQL.AppendLine("WHERE  Nm_Rede = @Nm_Rede")
	SQL.AppendLine("       And No_TipoTransacao = @No_TipoTransacao")
	Return SQL.ToString
	End Function
End Class
