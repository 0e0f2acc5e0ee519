''' <summary>
''' Produces the SQL Server statement texts for the BicosComQuebraContinuidadeEncerrantes table as
''' plain strings, one Shared function per statement. Every call builds its text in a fresh
''' StringBuilder, so the functions share no state and can be called in any order. AppendLine ends
''' each fragment with a line break, so a clause the caller appends starts on its own line. Most
''' SELECT texts and the UPDATE and DELETE texts carry no WHERE clause. Any row filter has to be
''' added to the returned string before it runs. Parameterised texts expect the caller's command to
''' bind every @ name they contain.
''' </summary>
Friend Class BicosComQuebraContinuidadeEncerrantesDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim sql As New System.Text.StringBuilder
		Return sql.ToString
	End Function

	Friend Shared Function _consultarSQLSelect() As String
		Dim sql As New System.Text.StringBuilder
		' Returns the six data columns plus a BINARY_CHECKSUM computed over every column of each
		' row, exposed as No_CheckSum. The With (NoLock) hint reads without taking shared locks,
		' so the result can include rows from transactions that are not yet committed.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_Bico,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_PessoaUsuaria,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_EncerranteFinal,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_EncerranteInicial,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_SequenciaDeEncerrante,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Qt_Venda,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes With (NoLock)")

		Return sql.ToString
	End Function


	Friend Shared Function _obterSQLSelect() As String
		Dim sql As New System.Text.StringBuilder
		' Produces exactly the same text as _consultarSQLSelect. A change to either one is not
		' reflected in the other.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_Bico,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_PessoaUsuaria,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_EncerranteFinal,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_EncerranteInicial,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_SequenciaDeEncerrante,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Qt_Venda,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes With (NoLock)")

		Return sql.ToString
	End Function

	Friend Shared Function _existeSQLSelect() As String
		Dim sql As New System.Text.StringBuilder
		' Lists the same six columns as the other selects but puts Cd_PessoaUsuaria first and adds
		' no checksum column. Code that reads columns by position must follow this order.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_PessoaUsuaria,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_Bico,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_EncerranteFinal,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_EncerranteInicial,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.No_SequenciaDeEncerrante,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Qt_Venda")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes With (NoLock)")

		Return sql.ToString
	End Function

	Friend Shared Function _obterNoCheckSumSQLSelect() As String
		Dim sql As New System.Text.StringBuilder
		' Yields one checksum value per row read. Without an appended filter, it returns a value
		' for every row in the table.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes With (NoLock)")

		Return sql.ToString
	End Function


	Friend Shared Function _consultarSQLInsert() As String
		Dim sql As New System.Text.StringBuilder

		' Column and parameter lists pair up by position. Adding a column means extending both
		' lists in the same order and binding the new @ parameter.
		sql.AppendLine("INSERT INTO BicosComQuebraContinuidadeEncerrantes")
		sql.AppendLine("           (Cd_Bico")
		sql.AppendLine("           ,Cd_PessoaUsuaria")
		sql.AppendLine("           ,No_EncerranteFinal")
		sql.AppendLine("           ,No_EncerranteInicial")
		sql.AppendLine("           ,No_SequenciaDeEncerrante")
		sql.AppendLine("           ,Qt_Venda)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_Bico")
		sql.AppendLine("           ,@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@No_EncerranteFinal")
		sql.AppendLine("           ,@No_EncerranteInicial")
		sql.AppendLine("           ,@No_SequenciaDeEncerrante")
		sql.AppendLine("           ,@Qt_Venda)")

		Return sql.ToString
	End Function

	Friend Shared Function _consultarSQLUpdate() As String
		Dim sql As New System.Text.StringBuilder
		' Every column is overwritten from parameters, including Cd_Bico and Cd_PessoaUsuaria. Run
		' without an appended WHERE clause, it sets all rows to the same values.
		sql.AppendLine("Update BicosComQuebraContinuidadeEncerrantes")
		sql.AppendLine("SET    Cd_Bico = @Cd_Bico")
		sql.AppendLine("      ,Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("      ,No_EncerranteFinal = @No_EncerranteFinal")
		sql.AppendLine("      ,No_EncerranteInicial = @No_EncerranteInicial")
		sql.AppendLine("      ,No_SequenciaDeEncerrante = @No_SequenciaDeEncerrante")
		sql.AppendLine("      ,Qt_Venda = @Qt_Venda")

		Return sql.ToString
	End Function

	Friend Shared Function _consultarSQLDelete() As String
		Dim sql As New System.Text.StringBuilder
		' As returned, this deletes every row in the table. Narrowing it depends entirely on the
		' condition the caller appends.
		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes")

		Return sql.ToString
	End Function

	Friend Shared Function _selectObterBicosComQuebraContinuidadeEncerrantesSQL() As String
		Dim sql As New System.Text.StringBuilder
		' Unlike the selects above, this one has no NoLock hint, so it reads under the session's
		' normal locking.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_PessoaUsuaria,")
		sql.AppendLine("       BicosComQuebraContinuidadeEncerrantes.Cd_Bico")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes")
		Return sql.ToString
	End Function

	Friend Shared Function _existeBicosComQuebraContinuidadeEncerrantesSQL() As String
		Dim sql As New System.Text.StringBuilder
		' Count over a column skips rows where Cd_Bico is null. An empty table or filter gives 0,
		' not a null.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       Count(BicosComQuebraContinuidadeEncerrantes.Cd_Bico)")
		sql.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes")
		Return sql.ToString
	End Function

	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim sql As New System.Text.StringBuilder

		Return sql.ToString
	End Function

	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		Dim sql As New System.Text.StringBuilder

		Return sql.ToString
	End Function

	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim sql As New System.Text.StringBuilder

		Return sql.ToString
	End Function

	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim sql As New System.Text.StringBuilder

		Return sql.ToString
	End Function

	Friend Shared Function _bicoComQuebraContinuidadeEncerrantesSQL() As String
		Dim sql As New System.Text.StringBuilder
		' The filter parameter is named @CdPessoaUsuaria with no underscore, unlike the
		' @Cd_PessoaUsuaria used by the insert and update. The command must bind this exact name.
		' There is no ORDER BY, so callers cannot rely on the row order.
		sql.AppendLine("SELECT   Cd_Bico,")
		sql.AppendLine("         No_SequenciaDeEncerrante,")
		sql.AppendLine("         No_EncerranteInicial,")
		sql.AppendLine("         No_EncerranteFinal,")
		sql.AppendLine("         Qt_Venda")
		sql.AppendLine("FROM     BicosComQuebraContinuidadeEncerrantes")
		sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
		' Appends an extra empty line after the WHERE clause, so an added AND condition still
		' starts on a line of its own.
		sql.AppendLine("")

		Return sql.ToString
	End Function

End Class
