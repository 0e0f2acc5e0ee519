' Builds SQL Server command text for the PessoaIntegracao table as plain strings, which the caller
' executes with its own parameters. The read builders share one pattern: a fixed column list, plus
' a WHERE on Cd_Pessoa only when the code passed is non-zero, so zero returns every row. Reads
' bind @CdPessoa, while insert, update and delete bind @Cd_Pessoa, so parameter names must match
' the text being run. Some reads add BINARY_CHECKSUM(*) so a caller can compare a fetched row's
' checksum with a fresh one to see whether the row changed.
Imports System.Text
Friend Class PessoaIntegracaoDALSQL

#Region " Métodos Internos para SQL "
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim sbSQL As New System.Text.StringBuilder
		Return sbSQL.ToString
	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoa As Integer=0) As String
		Dim sbSQL As New System.Text.StringBuilder
		sbSQL.AppendLine("SELECT ")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_Operador,")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_Pessoa,")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_PessoaIntegracao,")
		sbSQL.AppendLine("       PessoaIntegracao.Ic_Sincronizado,")
		sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sbSQL.AppendLine("FROM   PessoaIntegracao")
		' blnWhere records whether WHERE has been written, so the first active filter opens the
		' clause and any later one is joined with And.
		Dim blnWhere As Boolean
		If CdPessoa<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PessoaIntegracao.Cd_Pessoa=@CdPessoa")
		End If

		Return sbSQL.ToString
	End Function

	''' <summary>
	''' Produces the same text as _consultarSQLSelect. CdPessoa is only read here, so the caller's
	''' variable is left unchanged.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoa As Integer) As String
		Dim sbSQL As New System.Text.StringBuilder
		sbSQL.AppendLine("SELECT ")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_Operador,")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_Pessoa,")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_PessoaIntegracao,")
		sbSQL.AppendLine("       PessoaIntegracao.Ic_Sincronizado,")
		sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sbSQL.AppendLine("FROM   PessoaIntegracao")
		Dim blnWhere As Boolean
		If CdPessoa<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PessoaIntegracao.Cd_Pessoa=@CdPessoa")
		End If

		Return sbSQL.ToString
	End Function

	''' <summary>
	''' Omits the checksum and lists Cd_Pessoa before Cd_Operador, so code reading this result by
	''' column position cannot reuse the ordinals of the other selects.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoa As Integer) As String
		Dim sbSQL As New System.Text.StringBuilder
		sbSQL.AppendLine("SELECT ")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_Pessoa,")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_Operador,")
		sbSQL.AppendLine("       PessoaIntegracao.Cd_PessoaIntegracao,")
		sbSQL.AppendLine("       PessoaIntegracao.Ic_Sincronizado")
		sbSQL.AppendLine("FROM   PessoaIntegracao")
		Dim blnWhere As Boolean
		If CdPessoa<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PessoaIntegracao.Cd_Pessoa=@CdPessoa")
		End If

		Return sbSQL.ToString
	End Function

	''' <summary>
	''' Returns only the row checksum, so a caller can compare it with a No_CheckSum read earlier
	''' without fetching the data again. With CdPessoa = 0 it yields one checksum per row.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoa As Integer) As String
		Dim SbSql As New StringBuilder
		Sbsql.AppendLine("SELECT ")
		Sbsql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		Sbsql.AppendLine("FROM   PessoaIntegracao")
		Dim blnWhere As Boolean
		If CdPessoa<>0 Then
			If Not blnWhere Then
				Sbsql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				Sbsql.AppendLine("         And ")
			End If
			Sbsql.AppendLine("PessoaIntegracao.Cd_Pessoa=@CdPessoa")
		End If

		Return sbSql.ToString
	End Function

	Friend Shared Function _consultarSQLInsert() As String

		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("INSERT INTO PessoaIntegracao")
		SbSql.AppendLine("           (Cd_Operador")
		SbSql.AppendLine("           ,Cd_Pessoa")
		SbSql.AppendLine("           ,Cd_PessoaIntegracao")
		SbSql.AppendLine("           ,Ic_Sincronizado)")
		SbSql.AppendLine("VALUES")
		SbSql.AppendLine("           (@Cd_Operador")
		SbSql.AppendLine("           ,@Cd_Pessoa")
		SbSql.AppendLine("           ,@Cd_PessoaIntegracao")
		SbSql.AppendLine("           ,@Ic_Sincronizado)")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' Cd_Pessoa appears only in the WHERE, so it picks the row and is never rewritten by this
	''' statement.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("Update PessoaIntegracao")
		SbSql.AppendLine("SET    Cd_Operador = @Cd_Operador")
        SbSql.AppendLine("      ,Cd_PessoaIntegracao = @Cd_PessoaIntegracao")
        SbSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		SbSql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' Filters on Cd_Pessoa alone, so every row with that code is removed.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("DELETE ")
		SbSql.AppendLine("FROM   PessoaIntegracao")
		SbSql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
		Return sbSql.ToString
	End Function
#End Region

End Class
