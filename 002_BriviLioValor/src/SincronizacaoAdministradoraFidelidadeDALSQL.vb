' Builds SQL text for the SincronizacaoAdministradoraFidelidade table, which is keyed by a single
' Id column. The select builders share a column list and add a WHERE on the Id only when it is
' non-zero, so an Id of 0 returns all rows. The read queries include BINARY_CHECKSUM(*), so a
' caller can compare a stored checksum with the one from the checksum-only query. The insert takes
' the Id as a parameter, while the update and delete match on it.
Imports System.Text

Friend Class SincronizacaoAdministradoraFidelidadeDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New StringBuilder

		Return sql.ToString

	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal IdSincronizacaoAdministradoraFidelidade As Int32 = Nothing) As String

		Dim sql As New StringBuilder
		' There is only one filter, so the And branch below is never reached; the flag keeps the
		' same shape as the multi-filter builders.
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Ds_Chave,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Hr_Sincronizacao,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Nm_Tabela,")
		' The checksum covers every column of the row, so it normally changes when any of the four
		' fields changes.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   SincronizacaoAdministradoraFidelidade")

		If IdSincronizacaoAdministradoraFidelidade <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Produces the same text as _consultarSQLSelect; the ByRef Id is only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Ds_Chave,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Hr_Sincronizacao,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Nm_Tabela,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   SincronizacaoAdministradoraFidelidade")

		If IdSincronizacaoAdministradoraFidelidade <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Leaves out the checksum column. With Id 0 there is no WHERE, so a non-empty result then says
	''' only that the table has rows.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Ds_Chave,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Hr_Sincronizacao,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade,")
		sql.AppendLine("       SincronizacaoAdministradoraFidelidade.Nm_Tabela")

		sql.AppendLine("FROM   SincronizacaoAdministradoraFidelidade")

		If IdSincronizacaoAdministradoraFidelidade <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns only the checksum, for a cheap comparison against a No_CheckSum read earlier through
	''' _obterSQLSelect.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   SincronizacaoAdministradoraFidelidade")

		If IdSincronizacaoAdministradoraFidelidade <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("SincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
		End If

		Return sql.ToString

	End Function

	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New StringBuilder

		sql.AppendLine("INSERT INTO SincronizacaoAdministradoraFidelidade")
		sql.AppendLine("           (Ds_Chave")
		sql.AppendLine("           ,Hr_Sincronizacao")
		' The Id is supplied by the caller rather than generated by this statement.
		sql.AppendLine("           ,Id_SincronizacaoAdministradoraFidelidade")
		sql.AppendLine("           ,Nm_Tabela)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Ds_Chave")
		sql.AppendLine("           ,@Hr_Sincronizacao")
		sql.AppendLine("           ,@Id_SincronizacaoAdministradoraFidelidade")
		sql.AppendLine("           ,@Nm_Tabela)")

		Return sql.ToString

	End Function

	''' <summary>
	''' Every column except the Id is overwritten, so the caller must pass all three values and not
	''' only the changed ones.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New StringBuilder

		sql.AppendLine("Update SincronizacaoAdministradoraFidelidade")
		sql.AppendLine("SET    Ds_Chave = @Ds_Chave")
		sql.AppendLine("      ,Hr_Sincronizacao = @Hr_Sincronizacao")
		sql.AppendLine("      ,Nm_Tabela = @Nm_Tabela")
		sql.AppendLine("WHERE  Id_SincronizacaoAdministradoraFidelidade = @Id_SincronizacaoAdministradoraFidelidade")

		Return sql.ToString

	End Function

	''' <summary>
	''' Matches on the single Id column, so at most the rows with that Id are removed.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   SincronizacaoAdministradoraFidelidade")
		sql.AppendLine("WHERE  Id_SincronizacaoAdministradoraFidelidade = @Id_SincronizacaoAdministradoraFidelidade")

		Return sql.ToString

	End Function

End Class
