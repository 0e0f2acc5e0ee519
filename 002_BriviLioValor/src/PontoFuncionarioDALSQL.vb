' Builds SQL Server command text for PontoFuncionario, whose rows are identified by
' Cd_Funcionario, Cd_PessoaUsuaria and Dt_Ponto together. Read builders emit a fixed column list
' and add one AND-joined condition per key that is set, so passing all three keys targets one row
' and passing none returns the table. Insert, update and delete always bind all three keys as
' @Cd_Funcionario, @Cd_PessoaUsuaria and @Dt_Ponto, while reads bind the names without
' underscores. Four further statements maintain two checks: a per-row value in No_CheckSumPAF and
' a row count kept in CheckSumTabela. Each has a query that returns the difference, which is zero
' when nothing changed since the last stamp.
Imports System.Text
Friend Class PontoFuncionarioDALSQL

#Region " Métodos Internos para SQL "
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim sbSQL As New System.Text.StringBuilder
		Return sbSQL.ToString
	End Function

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdFuncionario As Integer=0,Optional ByVal CdPessoaUsuaria As Integer=0,Optional ByVal DtPonto As Date=Nothing) As String
		Dim sbSQL As New System.Text.StringBuilder
		sbSQL.AppendLine("SELECT ")
		sbSQL.AppendLine("       PontoFuncionario.Cd_Funcionario,")
		sbSQL.AppendLine("       PontoFuncionario.Cd_PessoaUsuaria,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Entrada1,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Entrada2,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Ponto,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Saida1,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Saida2,")
		sbSQL.AppendLine("       PontoFuncionario.Ic_Sincronizado,")
		sbSQL.AppendLine("       PontoFuncionario.No_ProximoAndamento,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosDevidosNaEscala,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosIntervaloDiluido,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosPermanenciaEmpresa,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosTrabalhado,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_SaldoParaBancoHoras,")
		' The * covers every column of the row, including No_CheckSumPAF written by
		' _selectUpDateCheckSumDeRegistroPAFSQL, so re-stamping a row can also change this value.
		sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sbSQL.AppendLine("FROM   PontoFuncionario")
		Dim blnWhere As Boolean
		If CdFuncionario<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Cd_Funcionario=@CdFuncionario")
		End If
		If CdPessoaUsuaria<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		' Comparing with Nothing tests against the default Date, so a caller wanting a date filter
		' must pass an actual date.
		If Not DtPonto=Nothing Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Dt_Ponto=@DtPonto")
		End If

		Return sbSQL.ToString
	End Function

	Friend Shared Function _obterSQLSelect(ByRef CdFuncionario As Integer,ByRef CdPessoaUsuaria As Integer,ByRef DtPonto As Date) As String
		Dim sbSQL As New System.Text.StringBuilder
		sbSQL.AppendLine("SELECT ")
		sbSQL.AppendLine("       PontoFuncionario.Cd_Funcionario,")
		sbSQL.AppendLine("       PontoFuncionario.Cd_PessoaUsuaria,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Entrada1,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Entrada2,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Ponto,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Saida1,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Saida2,")
		sbSQL.AppendLine("       PontoFuncionario.Ic_Sincronizado,")
		sbSQL.AppendLine("       PontoFuncionario.No_ProximoAndamento,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosDevidosNaEscala,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosIntervaloDiluido,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosPermanenciaEmpresa,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosTrabalhado,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_SaldoParaBancoHoras,")
		sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sbSQL.AppendLine("FROM   PontoFuncionario")
		Dim blnWhere As Boolean
		If CdFuncionario<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Cd_Funcionario=@CdFuncionario")
		End If
		If CdPessoaUsuaria<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not DtPonto=Nothing Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Dt_Ponto=@DtPonto")
		End If

		Return sbSQL.ToString
	End Function

	''' <summary>
	''' Leaves out the checksum and puts Cd_PessoaUsuaria before Cd_Funcionario, so column ordinals
	''' differ from the other selects.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdFuncionario As Integer,ByRef CdPessoaUsuaria As Integer,ByRef DtPonto As Date) As String
		Dim sbSQL As New System.Text.StringBuilder
		sbSQL.AppendLine("SELECT ")
		sbSQL.AppendLine("       PontoFuncionario.Cd_PessoaUsuaria,")
		sbSQL.AppendLine("       PontoFuncionario.Cd_Funcionario,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Entrada1,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Entrada2,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Ponto,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Saida1,")
		sbSQL.AppendLine("       PontoFuncionario.Dt_Saida2,")
		sbSQL.AppendLine("       PontoFuncionario.Ic_Sincronizado,")
		sbSQL.AppendLine("       PontoFuncionario.No_ProximoAndamento,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosDevidosNaEscala,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosIntervaloDiluido,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosPermanenciaEmpresa,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_MinutosTrabalhado,")
		sbSQL.AppendLine("       PontoFuncionario.Qt_SaldoParaBancoHoras")
		sbSQL.AppendLine("FROM   PontoFuncionario")
		Dim blnWhere As Boolean
		If CdFuncionario<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Cd_Funcionario=@CdFuncionario")
		End If
		If CdPessoaUsuaria<>0 Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not DtPonto=Nothing Then
			If Not blnWhere Then
				sbSQL.AppendLine("WHERE    ")
				blnWhere = True
			Else
				sbSQL.AppendLine("         And ")
			End If
			sbSQL.AppendLine("PontoFuncionario.Dt_Ponto=@DtPonto")
		End If

		Return sbSQL.ToString
	End Function

	''' <summary>
	''' Returns one BINARY_CHECKSUM(*) per matching row. With all three keys set, that is a single
	''' value a caller can compare with a No_CheckSum read earlier to see whether the row changed
	''' meanwhile.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncionario As Integer,ByRef CdPessoaUsuaria As Integer, ByRef DtPonto As Date) As String
		Dim SbSql As New StringBuilder
		Sbsql.AppendLine("SELECT ")
		Sbsql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		Sbsql.AppendLine("FROM   PontoFuncionario")
		Dim blnWhere As Boolean
		If CdFuncionario<>0 Then
			If Not blnWhere Then
				Sbsql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				Sbsql.AppendLine("         And ")
			End If
			Sbsql.AppendLine("PontoFuncionario.Cd_Funcionario=@CdFuncionario")
		End If
		If CdPessoaUsuaria<>0 Then
			If Not blnWhere Then
				Sbsql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				Sbsql.AppendLine("         And ")
			End If
			Sbsql.AppendLine("PontoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If Not DtPonto=Nothing Then
			If Not blnWhere Then
				Sbsql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				Sbsql.AppendLine("         And ")
			End If
			Sbsql.AppendLine("PontoFuncionario.Dt_Ponto=@DtPonto")
		End If

		Return sbSql.ToString
	End Function

	''' <summary>
	''' Supplies every data column but not No_CheckSumPAF, so a new row has no stamped value until
	''' _selectUpDateCheckSumDeRegistroPAFSQL runs for it. Until then, the row validation cannot be
	''' relied on to return zero.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("INSERT INTO PontoFuncionario")
		SbSql.AppendLine("           (Cd_Funcionario")
		SbSql.AppendLine("           ,Cd_PessoaUsuaria")
		SbSql.AppendLine("           ,Dt_Entrada1")
		SbSql.AppendLine("           ,Dt_Entrada2")
		SbSql.AppendLine("           ,Dt_Ponto")
		SbSql.AppendLine("           ,Dt_Saida1")
		SbSql.AppendLine("           ,Dt_Saida2")
		SbSql.AppendLine("           ,Ic_Sincronizado")
		SbSql.AppendLine("           ,No_ProximoAndamento")
		SbSql.AppendLine("           ,Qt_MinutosDevidosNaEscala")
		SbSql.AppendLine("           ,Qt_MinutosIntervaloDiluido")
		SbSql.AppendLine("           ,Qt_MinutosPermanenciaEmpresa")
		SbSql.AppendLine("           ,Qt_MinutosTrabalhado")
		SbSql.AppendLine("           ,Qt_SaldoParaBancoHoras)")
		SbSql.AppendLine("VALUES")
		SbSql.AppendLine("           (@Cd_Funcionario")
		SbSql.AppendLine("           ,@Cd_PessoaUsuaria")
		SbSql.AppendLine("           ,@Dt_Entrada1")
		SbSql.AppendLine("           ,@Dt_Entrada2")
		SbSql.AppendLine("           ,@Dt_Ponto")
		SbSql.AppendLine("           ,@Dt_Saida1")
		SbSql.AppendLine("           ,@Dt_Saida2")
		SbSql.AppendLine("           ,@Ic_Sincronizado")
		SbSql.AppendLine("           ,@No_ProximoAndamento")
		SbSql.AppendLine("           ,@Qt_MinutosDevidosNaEscala")
		SbSql.AppendLine("           ,@Qt_MinutosIntervaloDiluido")
		SbSql.AppendLine("           ,@Qt_MinutosPermanenciaEmpresa")
		SbSql.AppendLine("           ,@Qt_MinutosTrabalhado")
		SbSql.AppendLine("           ,@Qt_SaldoParaBancoHoras)")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' The three key columns appear only in the WHERE, so an update rewrites one entry's times and
	''' counters but never moves the entry to another employee, user or date.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("Update PontoFuncionario")
		SbSql.AppendLine("SET    Dt_Entrada1 = @Dt_Entrada1")
        SbSql.AppendLine("      ,Dt_Entrada2 = @Dt_Entrada2")
        SbSql.AppendLine("      ,Dt_Saida1 = @Dt_Saida1")
        SbSql.AppendLine("      ,Dt_Saida2 = @Dt_Saida2")
        SbSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SbSql.AppendLine("      ,No_ProximoAndamento = @No_ProximoAndamento")
        SbSql.AppendLine("      ,Qt_MinutosDevidosNaEscala = @Qt_MinutosDevidosNaEscala")
        SbSql.AppendLine("      ,Qt_MinutosIntervaloDiluido = @Qt_MinutosIntervaloDiluido")
        SbSql.AppendLine("      ,Qt_MinutosPermanenciaEmpresa = @Qt_MinutosPermanenciaEmpresa")
        SbSql.AppendLine("      ,Qt_MinutosTrabalhado = @Qt_MinutosTrabalhado")
        SbSql.AppendLine("      ,Qt_SaldoParaBancoHoras = @Qt_SaldoParaBancoHoras")
        SbSql.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        SbSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SbSql.AppendLine("       And Dt_Ponto = @Dt_Ponto")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' The count stored in CheckSumTabela is not touched here. After one delete, the table
	''' validation returns -1 until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("DELETE ")
		SbSql.AppendLine("FROM   PontoFuncionario")
		SbSql.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        SbSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SbSql.AppendLine("       And Dt_Ponto = @Dt_Ponto")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed string literal followed by the
	''' eleven non-key columns of one row. _selectValidarCheckSumDeRegistroPAFSQL recomputes the
	''' same expression, so both lists must keep the same members in the same order, or every row
	''' will appear altered.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("Update PontoFuncionario")
		' Because the literal is the first argument, the stored value differs from a checksum of
		' the columns alone. The key columns are not included, so two entries with identical data
		' get identical values.
		SbSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Dt_Entrada1")
		SbSql.AppendLine("      ,Dt_Entrada2")
		SbSql.AppendLine("      ,Dt_Saida1")
		SbSql.AppendLine("      ,Dt_Saida2")
		SbSql.AppendLine("      ,Ic_Sincronizado")
		SbSql.AppendLine("      ,No_ProximoAndamento")
		SbSql.AppendLine("      ,Qt_MinutosDevidosNaEscala")
		SbSql.AppendLine("      ,Qt_MinutosIntervaloDiluido")
		SbSql.AppendLine("      ,Qt_MinutosPermanenciaEmpresa")
		SbSql.AppendLine("      ,Qt_MinutosTrabalhado")
		SbSql.AppendLine("      ,Qt_SaldoParaBancoHoras)")
		SbSql.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
		SbSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		SbSql.AppendLine("       And Dt_Ponto = @Dt_Ponto")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' Records the current row count of PontoFuncionario, not a hash, in the CheckSumTabela row
	''' named 'PontoFuncionario'. If that row does not exist, the UPDATE changes nothing. It has to
	''' run after each insert or delete for the table validation to return zero.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("UPDATE CheckSumTabela")
		SbSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PontoFuncionario)")
		SbSql.AppendLine("WHERE  Nm_Tabela = 'PontoFuncionario'")
		Return sbSql.ToString
	End Function

	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim sbSql As New System.Text.StringBuilder
		' Gives the current Count(*) minus the stored count: with 120 stored and 121 rows present
		' the result is 1, and 0 means the counts agree. A missing CheckSumTabela row makes the
		' subquery NULL, and so the whole difference NULL. Only the number of rows is compared;
		' contents are checked by the per-row query.
		SbSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		SbSql.AppendLine("                             FROM   CheckSumTabela")
		SbSql.AppendLine("                            WHERE  Nm_Tabela = 'PontoFuncionario') As Qt_DiferencaCheckSum")
		SbSql.AppendLine("FROM   PontoFuncionario")
		Return sbSql.ToString
	End Function

	''' <summary>
	''' Returns the stored minus the recomputed checksum for one row. It is 0 when the eleven
	''' columns still match the last stamp, and any non-zero result means at least one of them
	''' changed. A NULL No_ChecksumPAF, as on a row never stamped, yields NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim sbSql As New System.Text.StringBuilder
		SbSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Dt_Entrada1")
		SbSql.AppendLine("      ,Dt_Entrada2")
		SbSql.AppendLine("      ,Dt_Saida1")
		SbSql.AppendLine("      ,Dt_Saida2")
		SbSql.AppendLine("      ,Ic_Sincronizado")
		SbSql.AppendLine("      ,No_ProximoAndamento")
		SbSql.AppendLine("      ,Qt_MinutosDevidosNaEscala")
		SbSql.AppendLine("      ,Qt_MinutosIntervaloDiluido")
		SbSql.AppendLine("      ,Qt_MinutosPermanenciaEmpresa")
		SbSql.AppendLine("      ,Qt_MinutosTrabalhado")
		SbSql.AppendLine("      ,Qt_SaldoParaBancoHoras)")
		SbSql.AppendLine("FROM   PontoFuncionario")
		SbSql.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
		SbSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		SbSql.AppendLine("       And Dt_Ponto = @Dt_Ponto")
		Return sbSql.ToString
	End Function
#End Region

End Class
