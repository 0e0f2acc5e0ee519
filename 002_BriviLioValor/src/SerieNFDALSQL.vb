''' <summary>
''' Builds parameterized SQL text for the SerieNF table; callers run the returned string and bind
''' the @ parameters themselves. The four select builders share one column list and add a WHERE
''' clause from whichever key arguments are non-zero, joined with And. Insert, update and delete are
''' fixed statements keyed on Cd_PessoaUsuaria and Cd_Serie. The last four methods keep two
''' integrity values: a per-row hash in No_CheckSumPAF and a row count stored in CheckSumTabela,
''' each written by one statement and compared by another. No state is kept; every method is Shared
''' and starts from a new StringBuilder.
''' </summary>
Friend Class SerieNFDALSQL

#Region "Métodos Construtor"

	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New Text.StringBuilder

		Return sql.ToString

	End Function

#Region "SQLs Gerados pelo Gerador de Códigos"

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdSerie As Byte = Nothing) As String

		Dim sql As New Text.StringBuilder


		sql.AppendLine("SELECT ")
		sql.AppendLine("       SerieNF.Cd_PessoaUsuaria,")
		sql.AppendLine("       SerieNF.Cd_Serie,")
		sql.AppendLine("       SerieNF.Ic_ObrigatorioDigPessoa,")
		sql.AppendLine("       SerieNF.Ic_PermitirCompra,")
		sql.AppendLine("       SerieNF.Ic_PermitirDevolucoes,")
		sql.AppendLine("       SerieNF.Ic_PermitirOutrasSaidas,")
		sql.AppendLine("       SerieNF.Ic_PermitirVenda,")
		sql.AppendLine("       SerieNF.Ic_Sincronizado,")
		sql.AppendLine("       SerieNF.Ic_Utilizado,")
		sql.AppendLine("       SerieNF.Nm_Serie,")
		sql.AppendLine("       SerieNF.Tp_Emissao,")
		sql.AppendLine("       SerieNF.Tp_Numeracao,")
		' BINARY_CHECKSUM(*) hashes all columns of the row, so a caller can compare it with a
		' later value from _obterNoCheckSumSQLSelect to tell whether the row changed.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   SerieNF")


		' Starts False; the first condition emits WHERE and each later one emits And, so the
		' clause is valid for any subset of filters.
		Dim existeFiltro As Boolean = Nothing

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			' These parameter names have no underscore, unlike those in the insert, update and
			' delete statements, so the caller must bind names that match the statement it runs.
			sql.AppendLine("SerieNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdSerie <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_Serie=@CdSerie")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Produces the same text as _consultarSQLSelect, but both arguments are required; the ByRef
	''' values are only read, never assigned.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte) As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       SerieNF.Cd_PessoaUsuaria,")
		sql.AppendLine("       SerieNF.Cd_Serie,")
		sql.AppendLine("       SerieNF.Ic_ObrigatorioDigPessoa,")
		sql.AppendLine("       SerieNF.Ic_PermitirCompra,")
		sql.AppendLine("       SerieNF.Ic_PermitirDevolucoes,")
		sql.AppendLine("       SerieNF.Ic_PermitirOutrasSaidas,")
		sql.AppendLine("       SerieNF.Ic_PermitirVenda,")
		sql.AppendLine("       SerieNF.Ic_Sincronizado,")
		sql.AppendLine("       SerieNF.Ic_Utilizado,")
		sql.AppendLine("       SerieNF.Nm_Serie,")
		sql.AppendLine("       SerieNF.Tp_Emissao,")
		sql.AppendLine("       SerieNF.Tp_Numeracao,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   SerieNF")


		Dim existeFiltro As Boolean = Nothing

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdSerie <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_Serie=@CdSerie")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Same columns and filters as _obterSQLSelect, minus the No_CheckSum column.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte) As String

		Dim sql As New Text.StringBuilder


		sql.AppendLine("SELECT ")
		sql.AppendLine("       SerieNF.Cd_PessoaUsuaria,")
		sql.AppendLine("       SerieNF.Cd_Serie,")
		sql.AppendLine("       SerieNF.Ic_ObrigatorioDigPessoa,")
		sql.AppendLine("       SerieNF.Ic_PermitirCompra,")
		sql.AppendLine("       SerieNF.Ic_PermitirDevolucoes,")
		sql.AppendLine("       SerieNF.Ic_PermitirOutrasSaidas,")
		sql.AppendLine("       SerieNF.Ic_PermitirVenda,")
		sql.AppendLine("       SerieNF.Ic_Sincronizado,")
		sql.AppendLine("       SerieNF.Ic_Utilizado,")
		sql.AppendLine("       SerieNF.Nm_Serie,")
		sql.AppendLine("       SerieNF.Tp_Emissao,")
		sql.AppendLine("       SerieNF.Tp_Numeracao")
		sql.AppendLine("FROM   SerieNF")


		Dim existeFiltro As Boolean = Nothing

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdSerie <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_Serie=@CdSerie")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns only the hash for the filtered rows. It is computed over the same table as the full
	''' selects, so the values can be compared. Zero arguments drop filters here too.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte) As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   SerieNF")


		Dim existeFiltro As Boolean = Nothing

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdSerie <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("SerieNF.Cd_Serie=@CdSerie")

		End If


		Return sql.ToString

	End Function

	''' <summary>
	''' Writes twelve columns; No_CheckSumPAF is not set here, so a new row has no stored hash until
	''' _selectUpDateCheckSumDeRegistroPAFSQL runs for it.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("INSERT INTO SerieNF")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Serie")
		sql.AppendLine("           ,Ic_ObrigatorioDigPessoa")
		sql.AppendLine("           ,Ic_PermitirCompra")
		sql.AppendLine("           ,Ic_PermitirDevolucoes")
		sql.AppendLine("           ,Ic_PermitirOutrasSaidas")
		sql.AppendLine("           ,Ic_PermitirVenda")
		sql.AppendLine("           ,Ic_Sincronizado")
		sql.AppendLine("           ,Ic_Utilizado")
		sql.AppendLine("           ,Nm_Serie")
		sql.AppendLine("           ,Tp_Emissao")
		sql.AppendLine("           ,Tp_Numeracao)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@Cd_Serie")
		sql.AppendLine("           ,@Ic_ObrigatorioDigPessoa")
		sql.AppendLine("           ,@Ic_PermitirCompra")
		sql.AppendLine("           ,@Ic_PermitirDevolucoes")
		sql.AppendLine("           ,@Ic_PermitirOutrasSaidas")
		sql.AppendLine("           ,@Ic_PermitirVenda")
		sql.AppendLine("           ,@Ic_Sincronizado")
		sql.AppendLine("           ,@Ic_Utilizado")
		sql.AppendLine("           ,@Nm_Serie")
		sql.AppendLine("           ,@Tp_Emissao")
		sql.AppendLine("           ,@Tp_Numeracao)")

		Return sql.ToString

	End Function

	''' <summary>
	''' The key columns appear only in WHERE, so this statement cannot change them; a key with no
	''' match updates zero rows without an error.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("Update SerieNF")
		sql.AppendLine("SET    Ic_ObrigatorioDigPessoa = @Ic_ObrigatorioDigPessoa")
		sql.AppendLine("      ,Ic_PermitirCompra = @Ic_PermitirCompra")
		sql.AppendLine("      ,Ic_PermitirDevolucoes = @Ic_PermitirDevolucoes")
		sql.AppendLine("      ,Ic_PermitirOutrasSaidas = @Ic_PermitirOutrasSaidas")
		sql.AppendLine("      ,Ic_PermitirVenda = @Ic_PermitirVenda")
		sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		sql.AppendLine("      ,Ic_Utilizado = @Ic_Utilizado")
		sql.AppendLine("      ,Nm_Serie = @Nm_Serie")
		sql.AppendLine("      ,Tp_Emissao = @Tp_Emissao")
		sql.AppendLine("      ,Tp_Numeracao = @Tp_Numeracao")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_Serie = @Cd_Serie")

		Return sql.ToString

	End Function

	''' <summary>
	''' After an insert or delete, the count stored in CheckSumTabela stops matching until
	''' _selectUpDateCheckSumDeTabelaPAFSQL runs again.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   SerieNF")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_Serie = @Cd_Serie")

		Return sql.ToString

	End Function

#End Region

	''' <summary>
	''' Stores a BINARY_CHECKSUM of a fixed literal plus the ten non-key columns of one row. The
	''' validation statement must pass the same literal and columns in the same order, or every row
	''' would show a difference.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("Update SerieNF")
		sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_ObrigatorioDigPessoa")
		sql.AppendLine("      ,Ic_PermitirCompra")
		sql.AppendLine("      ,Ic_PermitirDevolucoes")
		sql.AppendLine("      ,Ic_PermitirOutrasSaidas")
		sql.AppendLine("      ,Ic_PermitirVenda")
		sql.AppendLine("      ,Ic_Sincronizado")
		sql.AppendLine("      ,Ic_Utilizado")
		sql.AppendLine("      ,Nm_Serie")
		sql.AppendLine("      ,Tp_Emissao")
		sql.AppendLine("      ,Tp_Numeracao)")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_Serie = @Cd_Serie")

		Return sql.ToString

	End Function

	''' <summary>
	''' Stores the current row count, not a hash, in the SerieNF entry of CheckSumTabela; if that
	''' entry does not exist, nothing is updated.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("UPDATE CheckSumTabela")
		sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SerieNF)")
		sql.AppendLine("WHERE  Nm_Tabela = 'SerieNF'")

		Return sql.ToString

	End Function

	''' <summary>
	''' Gives the current count minus the stored count. With 12 rows and 11 stored the result is 1,
	''' and it is 0 when they agree. If CheckSumTabela has no SerieNF entry, the subquery is NULL
	''' and so is the result.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		sql.AppendLine("                             FROM   CheckSumTabela")
		sql.AppendLine("                            WHERE  Nm_Tabela = 'SerieNF') As Qt_DiferencaCheckSum")
		sql.AppendLine("FROM   SerieNF")

		Return sql.ToString

	End Function

	''' <summary>
	''' Gives the stored hash minus the recomputed one for a single row. A result of 0 means the ten
	''' columns hash as they did at the last update. Key columns are not part of the hash, so they
	''' are not covered.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_ObrigatorioDigPessoa")
		sql.AppendLine("      ,Ic_PermitirCompra")
		sql.AppendLine("      ,Ic_PermitirDevolucoes")
		sql.AppendLine("      ,Ic_PermitirOutrasSaidas")
		sql.AppendLine("      ,Ic_PermitirVenda")
		sql.AppendLine("      ,Ic_Sincronizado")
		sql.AppendLine("      ,Ic_Utilizado")
		sql.AppendLine("      ,Nm_Serie")
		sql.AppendLine("      ,Tp_Emissao")
		sql.AppendLine("      ,Tp_Numeracao)")
		sql.AppendLine("FROM   SerieNF")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_Serie = @Cd_Serie")

		Return sql.ToString

	End Function


#End Region

End Class
