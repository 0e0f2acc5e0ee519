' Builds SQL Server statement text for the PAFECF table, whose rows are identified by No_Release
' and No_Versao and carry Dt_Instalacao and Ic_Sincronizado. The select builders add a condition
' for each number that is not 0, and the caller binds @NoRelease and @NoVersao only as they
' appear. Insert, update, delete and the PAF statements bind @No_Release and @No_Versao instead.
' Two integrity marks are kept: a per-row No_CheckSumPAF over the two non-key columns, and the
' table row count stored in CheckSumTabela under 'PAFECF'. Each mark is paired with a query
' returning its difference from the current data.
Imports System.Data.SqlClient
Imports System.Text

Friend Class PAFECFDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim SQL As New StringBuilder
		Return SQL.ToString
	End Function
	Friend Shared Function _consultarSQLSelect( _
						Optional ByVal NoRelease As Integer = Nothing, _
						Optional ByVal NoVersao As Integer = Nothing) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       PAFECF.Dt_Instalacao,")
		SQL.AppendLine("       PAFECF.Ic_Sincronizado,")
		SQL.AppendLine("       PAFECF.No_Release,")
		SQL.AppendLine("       PAFECF.No_Versao,")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   PAFECF")
		' Parametro records whether WHERE has already been written, so a second condition is
		' joined with And instead of a second WHERE.
		Dim Parametro As Boolean
		If NoRelease <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("PAFECF.No_Release=@NoRelease")
		End If
		If NoVersao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("PAFECF.No_Versao=@NoVersao")
		End If
		Return SQL.ToString
	End Function
	''' <summary>
	''' Same text as _consultarSQLSelect; the ByRef arguments are only read, and a 0 still drops its
	''' condition.
	''' </summary>
	Friend Shared Function _obterSQLSelect( _
						ByRef NoRelease As Integer, _
						ByRef NoVersao As Integer) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       PAFECF.Dt_Instalacao,")
		SQL.AppendLine("       PAFECF.Ic_Sincronizado,")
		SQL.AppendLine("       PAFECF.No_Release,")
		SQL.AppendLine("       PAFECF.No_Versao,")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   PAFECF")
		Dim Parametro As Boolean
		If NoRelease <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("PAFECF.No_Release=@NoRelease")
		End If
		If NoVersao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("PAFECF.No_Versao=@NoVersao")
		End If
		Return SQL.ToString
	End Function

	''' <summary>
	''' Returns the four columns without the checksum and filters as _obterSQLSelect does.
	''' </summary>
	Friend Shared Function _existeSQLSelect( _
						ByRef NoRelease As Integer, _
						ByRef NoVersao As Integer) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       PAFECF.No_Release,")
		SQL.AppendLine("       PAFECF.Dt_Instalacao,")
		SQL.AppendLine("       PAFECF.Ic_Sincronizado,")
		SQL.AppendLine("       PAFECF.No_Versao")
		SQL.AppendLine("FROM   PAFECF")
		Dim Parametro As Boolean
		If NoRelease <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("PAFECF.No_Release=@NoRelease")
		End If
		If NoVersao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("PAFECF.No_Versao=@NoVersao")
		End If
		Return SQL.ToString
	End Function
	''' <summary>
	''' Returns only BINARY_CHECKSUM(*) under the same filters, matching the No_CheckSum column of
	''' the full selects.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect( _
						ByRef NoRelease As Integer, _
						ByRef NoVersao As Integer) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   PAFECF")
		Dim Parametro As Boolean
		If NoRelease <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("PAFECF.No_Release=@NoRelease")
		End If
		If NoVersao <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("PAFECF.No_Versao=@NoVersao")
		End If
		Return SQL.ToString
	End Function

	Friend Shared Function _consultarSQLInsert() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("INSERT INTO PAFECF")
	SQL.AppendLine("           (Dt_Instalacao")
	SQL.AppendLine("           ,Ic_Sincronizado")
	SQL.AppendLine("           ,No_Release")
	SQL.AppendLine("           ,No_Versao)")
	SQL.AppendLine("VALUES")
	SQL.AppendLine("           (@Dt_Instalacao")
	SQL.AppendLine("           ,@Ic_Sincronizado")
	SQL.AppendLine("           ,@No_Release")
	SQL.AppendLine("           ,@No_Versao)")
	Return SQL.ToString
	End Function
	''' <summary>
	''' Changes only Dt_Instalacao and Ic_Sincronizado, the two columns hashed into No_CheckSumPAF.
	''' Once they change, the record checksum must be refreshed with
	''' _selectUpDateCheckSumDeRegistroPAFSQL for validation to return 0.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("Update PAFECF")
	SQL.AppendLine("SET    Dt_Instalacao = @Dt_Instalacao")
	SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
	SQL.AppendLine("WHERE  No_Release = @No_Release")
	SQL.AppendLine("       And No_Versao = @No_Versao")
	Return SQL.ToString
	End Function
	Friend Shared Function _consultarSQLDelete() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("DELETE ")
	SQL.AppendLine("FROM   PAFECF")
	SQL.AppendLine("WHERE  No_Release = @No_Release")
	SQL.AppendLine("       And No_Versao = @No_Versao")
	Return SQL.ToString
	End Function
	''' <summary>
	''' Stores BINARY_CHECKSUM of a fixed literal plus Dt_Instalacao and Ic_Sincronizado. The
	''' literal and the column order must match _selectValidarCheckSumDeRegistroPAFSQL exactly,
	''' because validation subtracts this same expression.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("Update PAFECF")
		SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Dt_Instalacao")
		SQL.AppendLine("      ,Ic_Sincronizado)")
		SQL.AppendLine("WHERE  No_Release = @No_Release")
		SQL.AppendLine("       And No_Versao = @No_Versao")
		Return SQL.ToString
	End Function
	''' <summary>
	''' Stores the current row count, not a hash, in the CheckSumTabela row named 'PAFECF'. If that
	''' row does not exist, nothing is updated.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("UPDATE CheckSumTabela")
		SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PAFECF)")
		SQL.AppendLine("WHERE  Nm_Tabela = 'PAFECF'")
		Return SQL.ToString
	End Function
	''' <summary>
	''' Returns the current count minus the stored count. Example: 2 stored and 3 present gives 1,
	''' while an update that changes no row count gives 0. Without a 'PAFECF' row in CheckSumTabela
	''' the result is NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		SQL.AppendLine("                             FROM   CheckSumTabela")
		SQL.AppendLine("                            WHERE  Nm_Tabela = 'PAFECF') As Qt_DiferencaCheckSum")
		SQL.AppendLine("FROM   PAFECF")
		Return SQL.ToString
	End Function
	''' <summary>
	''' Returns the stored No_ChecksumPAF minus a fresh checksum for one release and version. The
	''' result is 0 when both hashed columns still match what was recorded, and no row comes back
	''' when the key is absent.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Dt_Instalacao")
		SQL.AppendLine("      ,Ic_Sincronizado)")
		SQL.AppendLine("FROM   PAFECF")
		SQL.AppendLine("WHERE  No_Release = @No_Release")
		SQL.AppendLine("       And No_Versao = @No_Versao")
		Return SQL.ToString
	End Function
End Class
