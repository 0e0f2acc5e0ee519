''' <summary>
''' Builds SQL Server command text for the ParametroTerminalTEF table as plain strings, one shared
''' function per operation: several selects, an insert, an update and a delete. No values are ever
''' spliced into the text; each string carries named placeholders that the caller must bind before
''' running it. The select builders share a single filter pattern keyed on Cd_PessoaUsuaria, while
''' the write commands always key on Cd_PessoaUsuaria through their own placeholder. The full
''' selects and the checksum-only select compute BINARY_CHECKSUM(*) over the same table, so their
''' No_CheckSum values can be compared.
''' </summary>
Friend Class ParametroTerminalTEFDALSQL
       Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim sSQL As New System.Text.StringBuilder

		Return sSQL.ToString
       End Function

       ''' <summary>
       ''' Returns every parameter column, two text labels derived from the mode codes, and a row
       ''' checksum. The optional argument defaults to Nothing, which for an Integer is 0, so
       ''' calling with no argument or with 0 yields the unfiltered query over all rows.
       ''' </summary>
       Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing) As String

		Dim sSQL As New System.Text.StringBuilder
		
		sSQL.AppendLine("SELECT ")
		sSQL.AppendLine("       ParametroTerminalTEF.Cd_PessoaUsuaria,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_CaminhoArquivosTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_MensgaemInicialTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_PortaServidorDeTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TimeOutTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_MaximoConexoesSimultaneas,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ic_PermitidoPreAbastecimento,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_ModoIdentificarFrentista,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_ModoIdentificarCaixa,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_ServidorSitef,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_TempoMaximoMinutosMostrarAbastecimento,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_MaximaDeParcelas,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TipoParcelamento,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TipoRecebimentoAceito,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_Loja,")
		' This CASE has no ELSE, so any code other than 0, 2 or 3 (for example 1) gives NULL in
		' Ds_ModoIdentificarFrentista. The raw code is still returned in
		' No_ModoIdentificarFrentista.
		sSQL.AppendLine("       CASE ParametroTerminalTEF.No_ModoIdentificarFrentista WHEN 0 THEN 'NÃO IDENTIFICAR'")
		sSQL.AppendLine("                                                             WHEN 2 THEN 'RFID'")
		sSQL.AppendLine("       								                         WHEN 3 THEN 'USUÁRIO E SENHA'")
		sSQL.AppendLine("       END As Ds_ModoIdentificarFrentista,")
		' Only codes 1 and 2 get a label; any other No_ModoIdentificarCaixa value, including 0,
		' yields NULL in Ds_ModoIdentificarCaixa.
		sSQL.AppendLine("       CASE ParametroTerminalTEF.No_ModoIdentificarCaixa WHEN 1 THEN 'FUNCIONARIO'")
		sSQL.AppendLine("                                                         WHEN 2 THEN 'RFID'")
		sSQL.AppendLine("       END As Ds_ModoIdentificarCaixa,")
		' BINARY_CHECKSUM(*) is computed over all columns of the table row. It is the same
		' expression that _obterNoCheckSumSQLSelect returns on its own.
		sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sSQL.AppendLine("FROM   ParametroTerminalTEF")

		' PossuiFiltro decides whether a condition opens the WHERE clause or is joined with And.
		' It starts False, so the first condition appended always gets WHERE.
		Dim PossuiFiltro As Boolean = False

		' Comparing with Nothing here is comparing with 0. Example: 0 leaves the query ending at
		' FROM, while 57 appends "WHERE ParametroTerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria".
		' The value 57 itself never enters the text; it only decides whether the placeholder
		' appears.
		If Not (CdPessoaUsuaria = Nothing)      Then
			If PossuiFiltro Then
				sSQL.AppendLine("         And ")
			Else
				sSQL.AppendLine("WHERE    ")

				PossuiFiltro = True
			End If

			' The filter placeholder is @CdPessoaUsuaria, without an underscore. The insert,
			' update and delete commands use @Cd_PessoaUsuaria instead, so the caller must bind
			' the name that matches the string it runs.
			sSQL.AppendLine("ParametroTerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		
		Return sSQL.ToString
       End Function

       ''' <summary>
       ''' Produces the same text as _consultarSQLSelect, but the argument is required. It is passed
       ''' ByRef yet only read, and 0 again drops the filter.
       ''' </summary>
       Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

		Dim sSQL As New System.Text.StringBuilder
		
		sSQL.AppendLine("SELECT ")
		sSQL.AppendLine("       ParametroTerminalTEF.Cd_PessoaUsuaria,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_CaminhoArquivosTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_MensgaemInicialTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_PortaServidorDeTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TimeOutTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_MaximoConexoesSimultaneas,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ic_PermitidoPreAbastecimento,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_ModoIdentificarFrentista,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_ModoIdentificarCaixa,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_ServidorSitef,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_TempoMaximoMinutosMostrarAbastecimento,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_MaximaDeParcelas,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TipoParcelamento,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TipoRecebimentoAceito,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_Loja,")
		sSQL.AppendLine("       CASE ParametroTerminalTEF.No_ModoIdentificarFrentista WHEN 0 THEN 'NÃO IDENTIFICAR'")
		sSQL.AppendLine("                                                             WHEN 2 THEN 'RFID'")
		sSQL.AppendLine("       								                         WHEN 3 THEN 'USUÁRIO E SENHA'")
		sSQL.AppendLine("       END As Ds_ModoIdentificarFrentista,")
		sSQL.AppendLine("       CASE ParametroTerminalTEF.No_ModoIdentificarCaixa WHEN 1 THEN 'FUNCIONARIO'")
		sSQL.AppendLine("                                                         WHEN 2 THEN 'RFID'")
		sSQL.AppendLine("       END As Ds_ModoIdentificarCaixa,")
		sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sSQL.AppendLine("FROM   ParametroTerminalTEF")

		Dim PossuiFiltro As Boolean = False

		' As in _consultarSQLSelect, 0 drops the WHERE clause, and any other value adds the
		' @CdPessoaUsuaria condition.
		If Not (CdPessoaUsuaria = Nothing)      Then
			If PossuiFiltro Then
				sSQL.AppendLine("         And ")
			Else
				sSQL.AppendLine("WHERE    ")

				PossuiFiltro = True
			End If

			sSQL.AppendLine("ParametroTerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		
		Return sSQL.ToString
       End Function

       ''' <summary>
       ''' Selects only the stored columns, with no derived labels and no checksum, using the same
       ''' zero-means-unfiltered rule on the argument.
       ''' </summary>
       Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

		Dim sSQL As New System.Text.StringBuilder

		sSQL.AppendLine("SELECT ")
		sSQL.AppendLine("       ParametroTerminalTEF.Cd_PessoaUsuaria,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_CaminhoArquivosTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_MensgaemInicialTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_PortaServidorDeTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TimeOutTerminalTEF,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_MaximoConexoesSimultaneas,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ic_PermitidoPreAbastecimento,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_ModoIdentificarFrentista,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_ModoIdentificarCaixa,")
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_ServidorSitef,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_TempoMaximoMinutosMostrarAbastecimento,")
		sSQL.AppendLine("       ParametroTerminalTEF.Qt_MaximaDeParcelas,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TipoParcelamento,")
		sSQL.AppendLine("       ParametroTerminalTEF.No_TipoRecebimentoAceito,")
		' Ds_Loja is the last column in this list, so it carries no trailing comma before FROM.
		sSQL.AppendLine("       ParametroTerminalTEF.Ds_Loja")
		sSQL.AppendLine("FROM   ParametroTerminalTEF")

		Dim PossuiFiltro As Boolean = False

		If Not (CdPessoaUsuaria = Nothing)      Then
			If PossuiFiltro Then
				sSQL.AppendLine("         And ")
			Else
				sSQL.AppendLine("WHERE    ")

				PossuiFiltro = True
			End If

			sSQL.AppendLine("ParametroTerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		
		Return sSQL.ToString
       End Function

	''' <summary>
	''' Returns only the row checksum, under the same filter rule as the full selects. A nonzero
	''' argument limits the result to that user's row, and 0 returns one checksum per row in the
	''' table.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

		Dim sSQL As New System.Text.StringBuilder
		
		sSQL.AppendLine("SELECT ")
		sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sSQL.AppendLine("FROM   ParametroTerminalTEF")

		Dim PossuiFiltro As Boolean = False

		If Not (CdPessoaUsuaria = Nothing)      Then
			If PossuiFiltro Then
				sSQL.AppendLine("         And ")
			Else
				sSQL.AppendLine("WHERE    ")

				PossuiFiltro = True
			End If

			sSQL.AppendLine("ParametroTerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		
		Return sSQL.ToString
       End Function

       ''' <summary>
       ''' Inserts one row with all fifteen columns, including the key Cd_PessoaUsuaria. Every
       ''' placeholder must be bound by the caller.
       ''' </summary>
       Friend Shared Function _consultarSQLInsert() As String
		
		Dim sSQL As New System.Text.StringBuilder
		
		sSQL.AppendLine("INSERT INTO ParametroTerminalTEF")
		sSQL.AppendLine("           (Cd_PessoaUsuaria")
		sSQL.AppendLine("           ,Ds_CaminhoArquivosTerminalTEF")
		sSQL.AppendLine("           ,Ds_MensgaemInicialTerminalTEF")
		sSQL.AppendLine("           ,No_PortaServidorDeTerminalTEF")
		sSQL.AppendLine("           ,No_TimeOutTerminalTEF")
		sSQL.AppendLine("           ,Qt_MaximoConexoesSimultaneas")
		sSQL.AppendLine("           ,Ic_PermitidoPreAbastecimento")
		sSQL.AppendLine("           ,No_ModoIdentificarFrentista")
		sSQL.AppendLine("           ,No_ModoIdentificarCaixa")
		sSQL.AppendLine("           ,Ds_ServidorSitef")
		sSQL.AppendLine("           ,Qt_TempoMaximoMinutosMostrarAbastecimento")
		sSQL.AppendLine("           ,Qt_MaximaDeParcelas")
		sSQL.AppendLine("           ,No_TipoParcelamento")
		sSQL.AppendLine("           ,No_TipoRecebimentoAceito")
		sSQL.AppendLine("           ,Ds_Loja)")
		' The placeholders follow the column list position by position, so adding or moving a
		' column means changing both lists in the same order.
		sSQL.AppendLine("VALUES")
		sSQL.AppendLine("           (@Cd_PessoaUsuaria")
		sSQL.AppendLine("           ,@Ds_CaminhoArquivosTerminalTEF")
		sSQL.AppendLine("           ,@Ds_MensgaemInicialTerminalTEF")
		sSQL.AppendLine("           ,@No_PortaServidorDeTerminalTEF")
		sSQL.AppendLine("           ,@No_TimeOutTerminalTEF")
		sSQL.AppendLine("           ,@Qt_MaximoConexoesSimultaneas")
		sSQL.AppendLine("           ,@Ic_PermitidoPreAbastecimento")
		sSQL.AppendLine("           ,@No_ModoIdentificarFrentista")
		sSQL.AppendLine("           ,@No_ModoIdentificarCaixa")
		sSQL.AppendLine("           ,@Ds_ServidorSitef")
		sSQL.AppendLine("           ,@Qt_TempoMaximoMinutosMostrarAbastecimento")
		sSQL.AppendLine("           ,@Qt_MaximaDeParcelas")
		sSQL.AppendLine("           ,@No_TipoParcelamento")
		sSQL.AppendLine("           ,@No_TipoRecebimentoAceito")
		sSQL.AppendLine("           ,@Ds_Loja)")
		
		Return sSQL.ToString
       End Function

       Friend Shared Function _consultarSQLUpdate() As String

		Dim sSQL As New System.Text.StringBuilder
		
		sSQL.AppendLine("Update ParametroTerminalTEF")
		sSQL.AppendLine("SET    Ds_CaminhoArquivosTerminalTEF = @Ds_CaminhoArquivosTerminalTEF")
		sSQL.AppendLine("      ,Ds_MensgaemInicialTerminalTEF = @Ds_MensgaemInicialTerminalTEF")
		sSQL.AppendLine("      ,No_PortaServidorDeTerminalTEF = @No_PortaServidorDeTerminalTEF")
		sSQL.AppendLine("      ,No_TimeOutTerminalTEF = @No_TimeOutTerminalTEF")
		sSQL.AppendLine("      ,Qt_MaximoConexoesSimultaneas = @Qt_MaximoConexoesSimultaneas")
		sSQL.AppendLine("      ,Ic_PermitidoPreAbastecimento = @Ic_PermitidoPreAbastecimento")
		sSQL.AppendLine("      ,No_ModoIdentificarFrentista = @No_ModoIdentificarFrentista")
		sSQL.AppendLine("      ,No_ModoIdentificarCaixa = @No_ModoIdentificarCaixa")
		sSQL.AppendLine("      ,Ds_ServidorSitef = @Ds_ServidorSitef")
		sSQL.AppendLine("      ,Qt_TempoMaximoMinutosMostrarAbastecimento = @Qt_TempoMaximoMinutosMostrarAbastecimento")
		sSQL.AppendLine("      ,Qt_MaximaDeParcelas = @Qt_MaximaDeParcelas")
		sSQL.AppendLine("      ,No_TipoParcelamento = @No_TipoParcelamento")
		sSQL.AppendLine("      ,No_TipoRecebimentoAceito = @No_TipoRecebimentoAceito")
		sSQL.AppendLine("      ,Ds_Loja = @Ds_Loja")
		' If no row has this key, the statement affects zero rows; it does not insert one.
		sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

		Return sSQL.ToString
       End Function

       Friend Shared Function _consultarSQLDelete() As String
		
		Dim sSQL As New System.Text.StringBuilder

		sSQL.AppendLine("DELETE ")
		sSQL.AppendLine("FROM   ParametroTerminalTEF")
		' The condition is always present, so this command only ever removes rows that match the
		' given key.
		sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

		Return sSQL.ToString
	End Function
End Class
