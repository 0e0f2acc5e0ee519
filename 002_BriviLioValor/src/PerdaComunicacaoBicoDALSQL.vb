' Builds the SQL text for PerdaComunicacaoBico rows, keyed by Cd_Bico, Cd_PerdaComunicacaoBico and
' Cd_PessoaUsuaria and holding start and return times, progress flags, counters and printer
' numbers. A new key comes from a locked read-and-increment of SequenciadorGeral, and the plain
' selects filter on nonzero arguments and read with NoLock. Two batch queries in the standard
' section work per user: one lists nozzles with status empty or 'F' that have no registered loss
' and marks printing done for losses older than ten minutes, the other lists registered losses
' whose nozzle has left that status set. The alias e supplies the Andamento values that are
' written into the SQL as text.
Imports e = BriviLio.Valor.Comum.Enumerador
Friend Class PerdaComunicacaoBicoDALSQL

#Region "Consultar"

	''' <summary>
	''' Returns one batch that reads the next Cd_PerdaComunicacaoBico and advances the counter
	''' inside a single transaction, so it must be executed as a whole and the caller reads
	''' No_Sequencial from its result.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim sql As New System.Text.StringBuilder

		'cdPerdaComunicacaoBico
		sql.AppendLine("BEGIN TRAN")
		' The key is the counter's digits followed by Parametro.No_BD's digits, joined as text and
		' converted back to integer; for example counter 15 and No_BD 3 give "153", hence 153. The
		' joined text must fit in an integer or the conversion fails.
		sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
		' UpdLock with HoldLock keeps the counter row locked until COMMIT, so two concurrent
		' batches cannot read the same No_Sequencial before one of them increments it.
		sql.AppendLine("FROM    SequenciadorGeral With (UpdLock, HoldLock), Parametro  ")
		sql.AppendLine("WHERE  Nm_Atributo = 'Cd_PerdaComunicacaoBico'")

		' The increment runs after the read, so the value just returned is used up and the next
		' call sees it plus one.
		sql.AppendLine("UPDATE SequenciadorGeral ")
		sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
		sql.AppendLine("WHERE  Nm_Atributo = 'Cd_PerdaComunicacaoBico'")
		sql.AppendLine("COMMIT TRAN")

		Return sql.ToString

	End Function

	''' <summary>
	''' CdBico is a Byte, so its filter covers 1 to 255 and 0 means no filter; the other two
	''' arguments follow the same zero-means-unfiltered rule with flgAnd chaining, and no arguments
	''' return every row.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional CdBico As Byte = 0, Optional CdPerdaComunicacaoBico As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0) As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_Bico,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PerdaComunicacaoBico,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PessoaUsuaria,")
		sql.AppendLine("       PerdaComunicacaoBico.Dt_InicioPerda,")
		sql.AppendLine("       PerdaComunicacaoBico.Dt_RetornoComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.Ic_Sincronizado,")
		sql.AppendLine("       PerdaComunicacaoBico.No_AndamentoImpressao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_AndamentoRegistro,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelAlertaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelPerdaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelRetornoComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_EncerrantePerda,")
		sql.AppendLine("       PerdaComunicacaoBico.No_EncerranteRetono,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelAlertaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelPerdaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelRetornoComunicacao,")
		' Here BINARY_CHECKSUM(*) spans only PerdaComunicacaoBico, since this query has no joins.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		' NoLock reads without taking shared locks, so rows of uncommitted transactions may be
		' returned and concurrent writers are not blocked.
		sql.AppendLine("FROM   PerdaComunicacaoBico With (NoLock)")

		Dim flgAnd As Boolean
		If CdBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_Bico=@CdBico")
		End If
		If CdPerdaComunicacaoBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PerdaComunicacaoBico=@CdPerdaComunicacaoBico")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Builds the same text as _consultarSQLSelect, but every key argument must be passed; the
	''' ByRef arguments are only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Int32, ByRef CdPessoaUsuaria As Int32) As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_Bico,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PerdaComunicacaoBico,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PessoaUsuaria,")
		sql.AppendLine("       PerdaComunicacaoBico.Dt_InicioPerda,")
		sql.AppendLine("       PerdaComunicacaoBico.Dt_RetornoComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.Ic_Sincronizado,")
		sql.AppendLine("       PerdaComunicacaoBico.No_AndamentoImpressao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_AndamentoRegistro,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelAlertaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelPerdaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelRetornoComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_EncerrantePerda,")
		sql.AppendLine("       PerdaComunicacaoBico.No_EncerranteRetono,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelAlertaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelPerdaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelRetornoComunicacao,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   PerdaComunicacaoBico With (NoLock)")

		Dim flgAnd As Boolean
		If CdBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_Bico=@CdBico")
		End If
		If CdPerdaComunicacaoBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PerdaComunicacaoBico=@CdPerdaComunicacaoBico")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Selects the same table columns as the full select, in a different order and without
	''' No_CheckSum, under the same filter rules; a reader fetching by position would see
	''' Cd_PessoaUsuaria first here.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Int32, ByRef CdPessoaUsuaria As Int32) As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PessoaUsuaria,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_Bico,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PerdaComunicacaoBico,")
		sql.AppendLine("       PerdaComunicacaoBico.Dt_InicioPerda,")
		sql.AppendLine("       PerdaComunicacaoBico.Dt_RetornoComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.Ic_Sincronizado,")
		sql.AppendLine("       PerdaComunicacaoBico.No_AndamentoImpressao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_AndamentoRegistro,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelAlertaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelPerdaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_CooRelRetornoComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_EncerrantePerda,")
		sql.AppendLine("       PerdaComunicacaoBico.No_EncerranteRetono,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelAlertaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelPerdaComunicacao,")
		sql.AppendLine("       PerdaComunicacaoBico.No_ImpressoraRelRetornoComunicacao")
		sql.AppendLine("FROM   PerdaComunicacaoBico With (NoLock)")

		Dim flgAnd As Boolean
		If CdBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_Bico=@CdBico")
		End If
		If CdPerdaComunicacaoBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PerdaComunicacaoBico=@CdPerdaComunicacaoBico")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Yields only the checksum for the matched rows, the same value the full selects return as
	''' No_CheckSum, also read under NoLock.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Int32, ByRef CdPessoaUsuaria As Int32) As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   PerdaComunicacaoBico With (NoLock)")

		Dim flgAnd As Boolean
		If CdBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_Bico=@CdBico")
		End If
		If CdPerdaComunicacaoBico <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PerdaComunicacaoBico=@CdPerdaComunicacaoBico")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PerdaComunicacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return sql.ToString

	End Function

#End Region

#Region "Incluir"

	''' <summary>
	''' All sixteen columns are supplied, including the key Cd_PerdaComunicacaoBico, which this
	''' statement does not generate, so it must be bound like the rest, for example with the value
	''' read through _consultarSQLSelectIdentificador.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("INSERT INTO PerdaComunicacaoBico")
		sql.AppendLine("           (Cd_Bico")
		sql.AppendLine("           ,Cd_PerdaComunicacaoBico")
		sql.AppendLine("           ,Cd_PessoaUsuaria")
		sql.AppendLine("           ,Dt_InicioPerda")
		sql.AppendLine("           ,Dt_RetornoComunicacao")
		sql.AppendLine("           ,Ic_Sincronizado")
		sql.AppendLine("           ,No_AndamentoImpressao")
		sql.AppendLine("           ,No_AndamentoRegistro")
		sql.AppendLine("           ,No_CooRelAlertaComunicacao")
		sql.AppendLine("           ,No_CooRelPerdaComunicacao")
		sql.AppendLine("           ,No_CooRelRetornoComunicacao")
		sql.AppendLine("           ,No_EncerrantePerda")
		sql.AppendLine("           ,No_EncerranteRetono")
		sql.AppendLine("           ,No_ImpressoraRelAlertaComunicacao")
		sql.AppendLine("           ,No_ImpressoraRelPerdaComunicacao")
		sql.AppendLine("           ,No_ImpressoraRelRetornoComunicacao)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_Bico")
		sql.AppendLine("           ,@Cd_PerdaComunicacaoBico")
		sql.AppendLine("           ,@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@Dt_InicioPerda")
		sql.AppendLine("           ,@Dt_RetornoComunicacao")
		sql.AppendLine("           ,@Ic_Sincronizado")
		sql.AppendLine("           ,@No_AndamentoImpressao")
		sql.AppendLine("           ,@No_AndamentoRegistro")
		sql.AppendLine("           ,@No_CooRelAlertaComunicacao")
		sql.AppendLine("           ,@No_CooRelPerdaComunicacao")
		sql.AppendLine("           ,@No_CooRelRetornoComunicacao")
		sql.AppendLine("           ,@No_EncerrantePerda")
		sql.AppendLine("           ,@No_EncerranteRetono")
		sql.AppendLine("           ,@No_ImpressoraRelAlertaComunicacao")
		sql.AppendLine("           ,@No_ImpressoraRelPerdaComunicacao")
		sql.AppendLine("           ,@No_ImpressoraRelRetornoComunicacao)")

		Return sql.ToString

	End Function

#End Region

#Region "Alterar"

	''' <summary>
	''' Rewrites all thirteen non-key columns, so every bound value replaces the stored one,
	''' unchanged ones included; the three key columns only locate the row.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("Update PerdaComunicacaoBico")
		sql.AppendLine("SET    Dt_InicioPerda = @Dt_InicioPerda")
		sql.AppendLine("      ,Dt_RetornoComunicacao = @Dt_RetornoComunicacao")
		sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		sql.AppendLine("      ,No_AndamentoImpressao = @No_AndamentoImpressao")
		sql.AppendLine("      ,No_AndamentoRegistro = @No_AndamentoRegistro")
		sql.AppendLine("      ,No_CooRelAlertaComunicacao = @No_CooRelAlertaComunicacao")
		sql.AppendLine("      ,No_CooRelPerdaComunicacao = @No_CooRelPerdaComunicacao")
		sql.AppendLine("      ,No_CooRelRetornoComunicacao = @No_CooRelRetornoComunicacao")
		sql.AppendLine("      ,No_EncerrantePerda = @No_EncerrantePerda")
		sql.AppendLine("      ,No_EncerranteRetono = @No_EncerranteRetono")
		sql.AppendLine("      ,No_ImpressoraRelAlertaComunicacao = @No_ImpressoraRelAlertaComunicacao")
		sql.AppendLine("      ,No_ImpressoraRelPerdaComunicacao = @No_ImpressoraRelPerdaComunicacao")
		sql.AppendLine("      ,No_ImpressoraRelRetornoComunicacao = @No_ImpressoraRelRetornoComunicacao")
		sql.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
		sql.AppendLine("       And Cd_PerdaComunicacaoBico = @Cd_PerdaComunicacaoBico")
		sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

		Return sql.ToString

	End Function

#End Region

#Region "Excluir"

	''' <summary>
	''' Removes the rows matching all three key columns; no filter is optional here.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   PerdaComunicacaoBico")
		sql.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
		sql.AppendLine("       And Cd_PerdaComunicacaoBico = @Cd_PerdaComunicacaoBico")
		sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

		Return sql.ToString

	End Function

#End Region

#Region "SQL Padrão"

#Region "Incluir"

	''' <summary>
	''' Obter o filtro
	''' </summary>
	''' <returns>string com parte do filtro utilizado para Incluir perdas de comunicação para uma determina pessoausuaria</returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarIncluirPerdaDeComunicacaoSQL()


		' Returns two statements in one batch, a select of candidate nozzles followed by an update
		' of printing progress, both bound to the single @Cd_PessoaUsuaria parameter, so the
		' update runs whenever the batch is executed.
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT Bico.Cd_Bico,")
		' The subquery takes No_EncerranteFechamento from this user's and nozzle's latest
		' Abastecimento by Dt_Termino with Tp_OrigemRegistro 1 or 2, and yields Null when there is
		' none.
		sql.AppendLine("       (SELECT   TOP 1")
		sql.AppendLine("                 No_EncerranteFechamento")
		sql.AppendLine("        FROM     Abastecimento")
		sql.AppendLine("        WHERE    Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
		sql.AppendLine("                 And Abastecimento.Cd_Bico = Bico.Cd_Bico")
		sql.AppendLine("                 And Abastecimento.Tp_OrigemRegistro IN (1,2)")
		sql.AppendLine("        ORDER BY Abastecimento.Dt_Termino Desc) As No_UltEncerrante")
		sql.AppendLine("FROM   Bico")
		' The left join plus the Is Null test keeps only nozzles with no PerdaComunicacaoBico row
		' whose No_AndamentoRegistro is 1, so a nozzle that already has such a row is not listed
		' again.
		sql.AppendLine("       LEFT JOIN PerdaComunicacaoBico ON PerdaComunicacaoBico.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
		sql.AppendLine("                 And PerdaComunicacaoBico.Cd_Bico = Bico.Cd_Bico")
		sql.AppendLine("                 And PerdaComunicacaoBico.No_AndamentoRegistro = 1")
		sql.AppendLine("WHERE  Bico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		' Only nozzles whose De_Status is empty or 'F' are candidates; a Null De_Status fails the
		' IN test and is excluded. _consultarFecharPerdaDeComunicacaoSQL uses the opposite
		' condition.
		sql.AppendLine("       And Bico.De_Status IN ('','F')")
		sql.AppendLine("       And PerdaComunicacaoBico.Cd_PerdaComunicacaoBico Is Null")

		' Marks printing as executed for this user's registered losses whose printing is still
		' pending once DATEDIFF in minutes from Dt_InicioPerda to now reaches 10; a loss started
		' nine minutes ago gives 9 and is left for a later call. The Andamento values are written
		' into the text, not bound as parameters.
		sql.AppendLine("Update PerdaComunicacaoBico")
		sql.AppendLine("Set    No_AndamentoImpressao = ").Append(e.Andamento.Executado)
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And No_AndamentoRegistro =").Append(e.Andamento.Executado)
		sql.AppendLine("       And No_AndamentoImpressao = ").Append(e.Andamento.NãoExecutado)
		sql.AppendLine("       And DATEDIFF(minute,Dt_InicioPerda,getdate()) >= 10")

		Return sql.ToString

	End Function

#End Region

#Region "Alterar"

	''' <summary>
	''' Obter o filtro
	''' </summary>
	''' <returns>string com parte do filtro utilizado para fechar perdas de comunicação para uma determina pessoausuaria</returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarFecharPerdaDeComunicacaoSQL() As String


		' Lists the key of each of this user's losses whose registration is executed but whose
		' nozzle status is no longer empty or 'F', the reverse of the candidate test in
		' _consultarIncluirPerdaDeComunicacaoSQL. The inner join drops losses without a matching
		' Bico row, and a nozzle with Null De_Status meets neither this test nor the inclusion
		' one, since Not applied to an unknown IN result stays unknown.
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT PerdaComunicacaoBico.Cd_PessoaUsuaria,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_Bico,")
		sql.AppendLine("       PerdaComunicacaoBico.Cd_PerdaComunicacaoBico")
		sql.AppendLine("FROM   PerdaComunicacaoBico")
		sql.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = PerdaComunicacaoBico.Cd_PessoaUsuaria")
		sql.AppendLine("                      And Bico.Cd_Bico = PerdaComunicacaoBico.Cd_Bico")
		sql.AppendLine("WHERE  PerdaComunicacaoBico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And (Not Bico.De_Status IN ('','F'))")
		sql.AppendLine("       And PerdaComunicacaoBico.No_AndamentoRegistro = ").Append(e.Andamento.Executado)

		Return sql.ToString

	End Function


#End Region

#Region "Atualizar CheckSum"

	''' <summary>
	''' Obter o comando para atualizar checkSum do registro
	''' </summary>
	''' <returns>string com comando para atualizar checkSum do registro</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

		Dim sql As New System.Text.StringBuilder

		Return sql.ToString

	End Function

	''' <summary>
	''' Obter sql para atualizar checkSum
	''' </summary>
	''' <returns>Obter sql para atualizar checkSum</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

		Dim sql As New System.Text.StringBuilder

		Return sql.ToString

	End Function
	''' <summary>
	''' sql para validar checkSum
	''' </summary>
	''' <returns>sql para validar checkSum</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

		Dim sql As New System.Text.StringBuilder

		Return sql.ToString

	End Function

	''' <summary>
	''' Obter o comando para validar checkSum do registro
	''' </summary>
	''' <returns>string com comando para validar checkSum do registro</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

		Dim sql As New System.Text.StringBuilder

		Return sql.ToString

	End Function

#End Region

#End Region

End Class
