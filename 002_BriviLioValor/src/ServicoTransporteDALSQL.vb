' Builds SQL command text for the ServicoTransporte table and returns it as strings that a caller
' runs with its own connection and parameter bindings. The filtered SELECT builders add the WHERE
' clause piece by piece, joining each active filter with And, so any mix of filters, or none,
' yields valid text. The read queries share one column list, and most add BINARY_CHECKSUM(*) so a
' stored checksum can later be compared with a fresh one from the checksum-only query. New keys
' come from the identifier builder, which reads and advances a shared counter in one transaction,
' and the insert then takes that key as a parameter.
Imports System.Text

Friend Class ServicoTransporteDALSQL

	''' <summary>
	''' Reads the counter row under UPDLOCK and HOLDLOCK inside one transaction, so a concurrent
	''' caller blocks until the increment commits and cannot read the same number. The returned
	''' value is the number before the increment, with Parametro.No_BD's digits appended as text:
	''' counter 15 and No_BD 3 give '15' + '3' = 153. The conversion to integer fails once the
	''' joined digits exceed the Int32 range.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New StringBuilder

		sql.AppendLine("BEGIN TRANSACTION")
		sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
		sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
		sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ServicoTransporte'")

		sql.AppendLine("UPDATE SequenciadorGeral ")
		sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
		sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ServicoTransporte'")
		sql.AppendLine("COMMIT TRANSACTION")

		Return sql.ToString

	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdServicoTransporte As Int32 = Nothing, Optional ByVal DsServicoTransporte As String = "") As String

		Dim sql As New StringBuilder
		' Set by the first active filter, so that filter writes WHERE and every later one writes
		' And instead.
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       ServicoTransporte.Cd_PessoaUsuaria,")
		sql.AppendLine("       ServicoTransporte.Cd_ServicoTransporte,")
		sql.AppendLine("       ServicoTransporte.Ds_ServicoTransporte,")
		sql.AppendLine("       ServicoTransporte.Ic_Sincronizado,")
		' BINARY_CHECKSUM(*) is computed over all of the row's columns, so a change to any column
		' normally yields a different No_CheckSum.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   ServicoTransporte")

		If CdPessoaUsuaria <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		If CdServicoTransporte <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_ServicoTransporte=@CdServicoTransporte")
		End If

		If DsServicoTransporte.Trim <> "" Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			' Only the column is upper-cased, so the caller must pass the pattern in upper case
			' and add any % wildcards itself, e.g. '%AEREO%' for a substring match.
			sql.AppendLine("Upper(ServicoTransporte.Ds_ServicoTransporte) Like @DsServicoTransporte")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Produces the same text as the filtered select limited to the two codes; the ByRef parameters
	''' are only read, never assigned, and 0 still drops a filter.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdServicoTransporte As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       ServicoTransporte.Cd_PessoaUsuaria,")
		sql.AppendLine("       ServicoTransporte.Cd_ServicoTransporte,")
		sql.AppendLine("       ServicoTransporte.Ds_ServicoTransporte,")
		sql.AppendLine("       ServicoTransporte.Ic_Sincronizado,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   ServicoTransporte")

		If CdPessoaUsuaria <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		If CdServicoTransporte <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_ServicoTransporte=@CdServicoTransporte")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Uses the same filter as _obterSQLSelect but leaves out the checksum column, so it returns
	''' only the row data for the matching codes.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdServicoTransporte As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       ServicoTransporte.Cd_PessoaUsuaria,")
		sql.AppendLine("       ServicoTransporte.Cd_ServicoTransporte,")
		sql.AppendLine("       ServicoTransporte.Ds_ServicoTransporte,")
		sql.AppendLine("       ServicoTransporte.Ic_Sincronizado")

		sql.AppendLine("FROM   ServicoTransporte")

		If CdPessoaUsuaria <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		If CdServicoTransporte <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_ServicoTransporte=@CdServicoTransporte")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns only the checksum for the rows matching the codes, so a caller can compare it with a
	''' No_CheckSum read earlier without fetching the row again.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdServicoTransporte As Int32) As String

		Dim sql As New StringBuilder
		Dim jáTemWhere As Boolean

		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   ServicoTransporte")

		If CdPessoaUsuaria <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		If CdServicoTransporte <> Nothing Then
			If Not jáTemWhere Then
				sql.AppendLine("WHERE    ")
				jáTemWhere = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("ServicoTransporte.Cd_ServicoTransporte=@CdServicoTransporte")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Both key parts come from parameters, Cd_ServicoTransporte being the value the identifier
	''' builder returned; the parameter names here carry underscores.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New StringBuilder

		sql.AppendLine("INSERT INTO ServicoTransporte")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_ServicoTransporte")
		sql.AppendLine("           ,Ds_ServicoTransporte")
		sql.AppendLine("           ,Ic_Sincronizado)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@Cd_ServicoTransporte")
		sql.AppendLine("           ,@Ds_ServicoTransporte")
		sql.AppendLine("           ,@Ic_Sincronizado)")

		Return sql.ToString

	End Function

	''' <summary>
	''' Both key columns appear only in the WHERE clause and are never set, so this statement cannot
	''' change a row's identity.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New StringBuilder

		sql.AppendLine("Update ServicoTransporte")
		sql.AppendLine("SET    Ds_ServicoTransporte = @Ds_ServicoTransporte")
		sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_ServicoTransporte = @Cd_ServicoTransporte")

		Return sql.ToString

	End Function

	''' <summary>
	''' Both key parts are required, so this statement removes at most the row with that exact pair.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   ServicoTransporte")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_ServicoTransporte = @Cd_ServicoTransporte")

		Return sql.ToString

	End Function

End Class
