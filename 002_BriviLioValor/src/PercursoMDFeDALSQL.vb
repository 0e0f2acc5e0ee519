''' <summary>
''' Builds the SQL text for reading, inserting, updating and deleting rows of the PercursoMDFe
''' table; nothing here opens a connection or binds values, so callers must supply every @ parameter
''' the returned text names. The select builders join Cidade and UF so each route row carries its
''' city and state names and IBGE codes, and they add a WHERE clause only for arguments that are
''' nonzero. Update and delete both match the triple Cd_Cidade, Cd_PessoaUsuaria and No_MDFe, which
''' the update never changes. The filter selects use parameter names without underscores, while
''' insert, update and delete use underscored names, so the two groups need differently named
''' parameters.
''' </summary>
Friend Class PercursoMDFeDALSQL

#Region "Consultar"

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim sql As New System.Text.StringBuilder

		Return sql.ToString

	End Function

	Friend Shared Function _consultarSQLSelect(Optional CdCidade As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional NoMDFe As Int32 = 0, Optional NoSequenciaPercursoEntrega As Int32 = 0) As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       PercursoMDFe.Cd_Cidade,")
		sql.AppendLine("       PercursoMDFe.Cd_PessoaUsuaria,")
		sql.AppendLine("       PercursoMDFe.No_MDFe,")
		sql.AppendLine("       PercursoMDFe.No_SequenciaPercursoEntrega,")
		sql.AppendLine("       Cidade.Nm_Cidade,")
		sql.AppendLine("       Cidade.Cd_CidadeIBGE,")
		sql.AppendLine("       UF.Nm_UF,")
		sql.AppendLine("       UF.Ds_SiglaUF,")
		sql.AppendLine("       UF.Cd_UfIBGE,")
		' BINARY_CHECKSUM(*) covers every column of the joined rows, so a change in the matching
		' Cidade or UF row also changes No_CheckSum, not only a change in PercursoMDFe itself.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   PercursoMDFe")

		sql.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = PercursoMDFe.Cd_Cidade")
		sql.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")

		Dim flgAnd As Boolean
		If CdCidade <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_Cidade=@CdCidade")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoMDFe <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.No_MDFe=@NoMDFe")
		End If
		If NoSequenciaPercursoEntrega <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.No_SequenciaPercursoEntrega=@NoSequenciaPercursoEntrega")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Same query and filter rules as _consultarSQLSelect, but with no test on
	''' No_SequenciaPercursoEntrega, so rows differing only in that column are not told apart; the
	''' ByRef arguments are only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       PercursoMDFe.Cd_Cidade,")
		sql.AppendLine("       PercursoMDFe.Cd_PessoaUsuaria,")
		sql.AppendLine("       PercursoMDFe.No_MDFe,")
		sql.AppendLine("       PercursoMDFe.No_SequenciaPercursoEntrega,")
		sql.AppendLine("       Cidade.Nm_Cidade,")
		sql.AppendLine("       Cidade.Cd_CidadeIBGE,")
		sql.AppendLine("       UF.Nm_UF,")
		sql.AppendLine("       UF.Ds_SiglaUF,")
		sql.AppendLine("       UF.Cd_UfIBGE,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   PercursoMDFe")

		sql.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = PercursoMDFe.Cd_Cidade")
		sql.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")

		Dim flgAnd As Boolean
		If CdCidade <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_Cidade=@CdCidade")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoMDFe <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.No_MDFe=@NoMDFe")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Reads only PercursoMDFe columns, without the joins or a checksum, under the same
	''' zero-means-unfiltered rule; a route row whose city has no Cidade or UF match is still found
	''' here, although the inner joins of the other selects would drop it.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As String
		Dim sql As New System.Text.StringBuilder


		sql.AppendLine("SELECT ")
		sql.AppendLine("       PercursoMDFe.Cd_Cidade,")
		sql.AppendLine("       PercursoMDFe.Cd_PessoaUsuaria,")
		sql.AppendLine("       PercursoMDFe.No_MDFe,")
		sql.AppendLine("       PercursoMDFe.No_SequenciaPercursoEntrega")
		sql.AppendLine("FROM   PercursoMDFe")

		Dim flgAnd As Boolean
		If CdCidade <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_Cidade=@CdCidade")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoMDFe <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.No_MDFe=@NoMDFe")
		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Returns only the checksum for the rows matched by the three keys; because BINARY_CHECKSUM(*)
	''' spans the same joined FROM clause as the full selects, it yields the same value they return
	''' in No_CheckSum for that row.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As String
		Dim sql As New System.Text.StringBuilder


		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   PercursoMDFe")

		sql.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = PercursoMDFe.Cd_Cidade")
		sql.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")

		Dim flgAnd As Boolean
		If CdCidade <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_Cidade=@CdCidade")
		End If
		If CdPessoaUsuaria <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoMDFe <> 0 Then
			If flgAnd = False Then
				sql.AppendLine("WHERE    ")
				flgAnd = True
			Else
				sql.AppendLine("         And ")
			End If
			sql.AppendLine("PercursoMDFe.No_MDFe=@NoMDFe")
		End If

		Return sql.ToString

	End Function

#End Region

#Region "Incluir"

	Friend Shared Function _consultarSQLInsert() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("INSERT INTO PercursoMDFe")
		sql.AppendLine("           (Cd_Cidade")
		sql.AppendLine("           ,Cd_PessoaUsuaria")
		sql.AppendLine("           ,No_MDFe")
		sql.AppendLine("           ,No_SequenciaPercursoEntrega)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_Cidade")
		sql.AppendLine("           ,@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@No_MDFe")
		sql.AppendLine("           ,@No_SequenciaPercursoEntrega)")

		Return sql.ToString

	End Function

#End Region

#Region "Alterar"

	''' <summary>
	''' Only No_SequenciaPercursoEntrega is rewritten; the three key columns locate the row and keep
	''' their values.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("Update PercursoMDFe")
		sql.AppendLine("SET    No_SequenciaPercursoEntrega = @No_SequenciaPercursoEntrega")
		sql.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")
		sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And No_MDFe = @No_MDFe")

		Return sql.ToString

	End Function

#End Region

#Region "Excluir"

	''' <summary>
	''' Deletes by the same three-column key as the update, so every row sharing that key is removed
	''' whatever its sequence number.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   PercursoMDFe")
		sql.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")
		sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And No_MDFe = @No_MDFe")

		Return sql.ToString

	End Function

#End Region


End Class
