' Builds SQL text for the CorrecaoNotaFiscal table and for numbering its rows; it only returns
' strings, and the caller runs them and supplies the named parameters. New identifiers come from a
' locked shared counter that is incremented, per-note sequence numbers come from the current
' maximum plus one, and the select builders add a filter only for arguments that are not zero. The
' select and numbering statements expect parameters without underscores (such as
' @CdPessoaUsuaria), while insert, update and delete expect underscored names (such as
' @Cd_PessoaUsuaria), so the caller must bind names that match the string it runs.
Imports System.Text

''' <summary>
''' Every member is Shared and builds its own StringBuilder, so the class holds no state and its
''' methods can be called in any order.
''' </summary>
Friend Class CorrecaoNotaFiscalDALSQL


	''' <summary>
	''' Returns one batch that reads the next identifier and advances the counter inside a single
	''' transaction, so reading and incrementing happen together.
	''' </summary>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim strSQL As StringBuilder = New StringBuilder

		' The explicit transaction keeps the locks taken by the SELECT until COMMIT, so the UPDATE
		' below applies to the same value that was read.
		strSQL.AppendLine("BEGIN TRANSACTION")
		' Joins the counter and Parametro.No_BD as text and then converts the result to integer.
		' For example, counter 57 and No_BD 3 give "573", which becomes 573. If the combined
		' digits exceed the integer range, SQL Server raises a conversion error and the batch
		' fails.
		strSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
		' UPDLOCK with HOLDLOCK makes a second session running this batch wait at this point until
		' the first commits, so two callers cannot read the same counter value. Parametro has no
		' join condition, so it is cross-joined and the query returns one row for each Parametro
		' row.
		strSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
		strSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
		' The increment runs after the SELECT, so the number returned is built from the value
		' before the increment. A counter at 57 yields 573 from the example above and is left at
		' 58.
		strSQL.AppendLine("UPDATE SequenciadorGeral ")
		strSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
		strSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
		strSQL.AppendLine("COMMIT TRANSACTION")
		Return strSQL.ToString
	End Function

	Friend Shared Function ObterNoSequencialCartaCorrecaoNotaSaidaSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoNotaSaida As Integer) As String
		Dim strSQL As StringBuilder = New StringBuilder

		' Gives the next sequence number for an outgoing note and user. If existing rows have
		' sequences 1 and 2, the result is 3. If there are no rows, Max returns NULL, IsNull turns
		' it into 0, and the result is 1.
		strSQL.AppendLine("Select IsNull(Max(No_SequencialNotaSaida),0) + 1 As No_SequencialNotaSaida")
		strSQL.AppendLine("From   CorrecaoNotaFiscal")
		strSQL.AppendLine("Where  No_NotaSaida = @NoNotaSaida")
		strSQL.AppendLine("       And Cd_PessoaUsuaria = @CdPessoaUsuaria")

		Return strSQL.ToString

	End Function

	''' <summary>
	''' Works like the outgoing-note version but reads No_SequencialNotaEntrada and filters by
	''' No_NotaEntrada, so incoming and outgoing notes are numbered separately. An empty result
	''' gives 1.
	''' </summary>
	Friend Shared Function ObterNoSequencialCartaCorrecaoNotaEntradaSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoNotaEntrada As Integer) As String
		Dim strSQL As StringBuilder = New StringBuilder

		strSQL.AppendLine("Select IsNull(Max(No_SequencialNotaEntrada),0) + 1 As No_SequencialNotaEntrada")
		strSQL.AppendLine("From   CorrecaoNotaFiscal")
		strSQL.AppendLine("Where  No_NotaEntrada = @NoNotaEntrada")
		strSQL.AppendLine("       And Cd_PessoaUsuaria = @CdPessoaUsuaria")

		Return strSQL.ToString

	End Function

	''' <summary>
	''' Returns only the Ds_Correcao text of the single row with the highest Cd_CorrecaoNotaFiscal
	''' for the user, optionally narrowed to one note.
	''' </summary>
	Friend Shared Function _obterUltimaCartaCorrecaoSQL(ByVal CdPessoaUsuaria As Integer, Optional ByVal NoNotaSaida As Integer = 0, Optional ByVal NoNotaEntrada As Integer = 0) As String
		Dim strSQL As StringBuilder = New StringBuilder

		strSQL.AppendLine("Select top 1")

		strSQL.AppendLine("       Ds_Correcao")
		strSQL.AppendLine("From   CorrecaoNotaFiscal")
		strSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")

		' The outgoing-note filter takes precedence: if both note numbers are non-zero, only
		' @NoNotaSaida is used. If both are zero, the query takes the newest correction of the
		' user across all notes.
		If NoNotaSaida <> 0 Then

			strSQL.AppendLine("       And No_NotaSaida = @NoNotaSaida")

		ElseIf NoNotaEntrada <> 0 Then

			strSQL.AppendLine("       And No_NotaEntrada = @NoNotaEntrada")

		End If

		' The descending order together with top 1 picks the row with the largest code. An empty
		' result is possible if nothing matches.
		strSQL.AppendLine("Order By Cd_CorrecaoNotaFiscal desc")

		Return strSQL.ToString

	End Function
	''' <summary>
	''' Each non-zero argument adds one equality filter, and its parameter must be bound with the
	''' same name without underscores. With every argument left at its default, no WHERE is written
	''' and the whole table is returned.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(Optional ByVal CdCorrecaoNotaFiscal As Integer = 0, Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNFEntrada As Byte = 0, Optional ByVal CdTipoNFSaida As Byte = 0, Optional ByVal DtEnvio As Date = #12:00:00 AM#, Optional ByVal NoNotaEntrada As Integer = 0, Optional ByVal NoNotaSaida As Integer = 0, Optional ByVal NoSequencialNotaSaida As Integer = 0, Optional ByVal NoSequencialNotaEntrada As Integer = 0, Optional ByVal NoTipoNotaFiscal As Integer = 0) As String
		Dim strSQL As StringBuilder = New StringBuilder
		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_Fornecedor,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_TipoNFEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_TipoNFSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_Correcao,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_MotivoRejeicao,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_Protocolo,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_ProtocoloCancelamento,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Dt_Envio,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ic_Sincronizado,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_NotaEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_NotaSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_SequencialNotaSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_SequencialNotaEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_TipoNotaFiscal,")
		' BINARY_CHECKSUM(*) is computed over every column of the row, so a change to any column
		' usually changes No_CheckSum. The value can be compared with the one returned by
		' _obterNoCheckSumSQLSelect for the same row.
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   CorrecaoNotaFiscal")
		' Starts as False, so the first active filter writes WHERE and each later one writes And.
		' For example, CdFornecedor=5 with NoNotaSaida=10 produces "WHERE
		' Cd_Fornecedor=@CdFornecedor And No_NotaSaida=@NoNotaSaida".
		Dim blnAND As Boolean
If CdCorrecaoNotaFiscal <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal=@CdCorrecaoNotaFiscal")
End If
If CdFornecedor <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_Fornecedor=@CdFornecedor")
End If
If CdPessoaUsuaria <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
End If
If CdTipoNFEntrada <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_TipoNFEntrada=@CdTipoNFEntrada")
End If
If CdTipoNFSaida <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_TipoNFSaida=@CdTipoNFSaida")
End If
' The default date literal with only a time is midnight of the minimum Date value, and it means
' "no date filter". When a date is given, the match is exact, time included.
If DtEnvio <> #12:00:00 AM# Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Dt_Envio=@DtEnvio")
End If
If NoNotaEntrada <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.No_NotaEntrada=@NoNotaEntrada")
End If
If NoNotaSaida <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.No_NotaSaida=@NoNotaSaida")
End If
If NoSequencialNotaSaida <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.No_SequencialNotaSaida=@NoSequencialNotaSaida")
End If
If NoSequencialNotaEntrada <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.No_SequencialNotaEntrada=@NoSequencialNotaEntrada")
End If
If NoTipoNotaFiscal <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.No_TipoNotaFiscal=@NoTipoNotaFiscal")
End If
	Return strSQL.ToString
	End Function
	''' <summary>
	''' Uses the same column list and checksum as _consultarSQLSelect, but filters only by code and
	''' user. When both are given, the result is at most the one row with that key. Zero for both
	''' returns every row.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As String
		Dim strSQL As StringBuilder = New StringBuilder
	strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_Fornecedor,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_TipoNFEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_TipoNFSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_Correcao,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_MotivoRejeicao,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_Protocolo,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_ProtocoloCancelamento,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Dt_Envio,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ic_Sincronizado,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_NotaEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_NotaSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_SequencialNotaSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_SequencialNotaEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_TipoNotaFiscal,")
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   CorrecaoNotaFiscal")
	Dim blnAND As Boolean
If CdCorrecaoNotaFiscal <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal=@CdCorrecaoNotaFiscal")
End If
If CdPessoaUsuaria <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
End If
		Return strSQL.ToString
	End Function
	''' <summary>
	''' Returns the same columns without the checksum, using the same optional code and user
	''' filters; a caller can test whether any row comes back.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As String
		Dim strSQL As StringBuilder = New StringBuilder
	strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_Fornecedor,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_TipoNFEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Cd_TipoNFSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_Correcao,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_MotivoRejeicao,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_Protocolo,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ds_ProtocoloCancelamento,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Dt_Envio,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.Ic_Sincronizado,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_NotaEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_NotaSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_SequencialNotaSaida,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_SequencialNotaEntrada,")
		strSQL.AppendLine("       CorrecaoNotaFiscal.No_TipoNotaFiscal")
		strSQL.AppendLine("FROM   CorrecaoNotaFiscal")
	Dim blnAND As Boolean
If CdCorrecaoNotaFiscal <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal=@CdCorrecaoNotaFiscal")
End If
If CdPessoaUsuaria <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
End If
		Return strSQL.ToString
	End Function
	''' <summary>
	''' Returns only the checksum of the matching rows, using the same filters as _obterSQLSelect.
	''' If the row is gone, the result has no rows instead of a value.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As String
		Dim strSQL As StringBuilder = New StringBuilder
	strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   CorrecaoNotaFiscal")
	Dim blnAND As Boolean
If CdCorrecaoNotaFiscal <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_CorrecaoNotaFiscal=@CdCorrecaoNotaFiscal")
End If
If CdPessoaUsuaria <> 0 Then
	If blnAND = False Then
		strSQL.AppendLine("WHERE    ")
		blnAND = True
	Else
		strSQL.AppendLine("         And ")
	End If
	strSQL.AppendLine("CorrecaoNotaFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
End If
		Return strSQL.ToString
	End Function
	Friend Shared Function _consultarSQLInsert() As String
		Dim strSQL As StringBuilder = New StringBuilder
		strSQL.AppendLine("INSERT INTO CorrecaoNotaFiscal")
		strSQL.AppendLine("           (Cd_CorrecaoNotaFiscal")
		strSQL.AppendLine("           ,Cd_Fornecedor")
		strSQL.AppendLine("           ,Cd_PessoaUsuaria")
		strSQL.AppendLine("           ,Cd_TipoNFEntrada")
		strSQL.AppendLine("           ,Cd_TipoNFSaida")
		strSQL.AppendLine("           ,Ds_Correcao")
		strSQL.AppendLine("           ,Ds_MotivoRejeicao")
		strSQL.AppendLine("           ,Ds_Protocolo")
		strSQL.AppendLine("           ,Ds_ProtocoloCancelamento")
		strSQL.AppendLine("           ,Dt_Envio")
		strSQL.AppendLine("           ,Ic_Sincronizado")
		strSQL.AppendLine("           ,No_NotaEntrada")
		strSQL.AppendLine("           ,No_NotaSaida")
		strSQL.AppendLine("           ,No_SequencialNotaSaida")
		strSQL.AppendLine("           ,No_SequencialNotaEntrada")
		strSQL.AppendLine("           ,No_TipoNotaFiscal)")
		strSQL.AppendLine("VALUES")
		strSQL.AppendLine("           (@Cd_CorrecaoNotaFiscal")
		strSQL.AppendLine("           ,@Cd_Fornecedor")
		strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
		strSQL.AppendLine("           ,@Cd_TipoNFEntrada")
		strSQL.AppendLine("           ,@Cd_TipoNFSaida")
		strSQL.AppendLine("           ,@Ds_Correcao")
		strSQL.AppendLine("           ,@Ds_MotivoRejeicao")
		strSQL.AppendLine("           ,@Ds_Protocolo")
		strSQL.AppendLine("           ,@Ds_ProtocoloCancelamento")
		strSQL.AppendLine("           ,@Dt_Envio")
		strSQL.AppendLine("           ,@Ic_Sincronizado")
		strSQL.AppendLine("           ,@No_NotaEntrada")
		strSQL.AppendLine("           ,@No_NotaSaida")
		strSQL.AppendLine("           ,@No_SequencialNotaSaida")
		strSQL.AppendLine("           ,@No_SequencialNotaEntrada")
		strSQL.AppendLine("           ,@No_TipoNotaFiscal)")
		Return strSQL.ToString
	End Function
	''' <summary>
	''' Sets every column except the two key columns, so each parameter must carry the full current
	''' value. A column left out of the bound values is not kept as it was.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim strSQL As StringBuilder = New StringBuilder
		strSQL.AppendLine("Update CorrecaoNotaFiscal")
		strSQL.AppendLine("SET    Cd_Fornecedor = @Cd_Fornecedor")
		strSQL.AppendLine("      ,Cd_TipoNFEntrada = @Cd_TipoNFEntrada")
		strSQL.AppendLine("      ,Cd_TipoNFSaida = @Cd_TipoNFSaida")
		strSQL.AppendLine("      ,Ds_Correcao = @Ds_Correcao")
		strSQL.AppendLine("      ,Ds_MotivoRejeicao = @Ds_MotivoRejeicao")
		strSQL.AppendLine("      ,Ds_Protocolo = @Ds_Protocolo")
		strSQL.AppendLine("      ,Ds_ProtocoloCancelamento = @Ds_ProtocoloCancelamento")
		strSQL.AppendLine("      ,Dt_Envio = @Dt_Envio")
		strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		strSQL.AppendLine("      ,No_NotaEntrada = @No_NotaEntrada")
		strSQL.AppendLine("      ,No_NotaSaida = @No_NotaSaida")
		strSQL.AppendLine("      ,No_SequencialNotaSaida =@No_SequencialNotaSaida")
		strSQL.AppendLine("      ,No_SequencialNotaEntrada =@No_SequencialNotaEntrada")
		strSQL.AppendLine("      ,No_TipoNotaFiscal = @No_TipoNotaFiscal")
		' The row is matched by both code and user. If the pair does not exist, no row is changed
		' and no error is raised.
		strSQL.AppendLine("WHERE  Cd_CorrecaoNotaFiscal = @Cd_CorrecaoNotaFiscal")
		strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Return strSQL.ToString
	End Function
	''' <summary>
	''' Deletes by the same code and user pair as the update. A pair that does not match anything
	''' deletes nothing.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim strSQL As StringBuilder = New StringBuilder
		strSQL.AppendLine("DELETE ")
		strSQL.AppendLine("FROM   CorrecaoNotaFiscal")
		strSQL.AppendLine("WHERE  Cd_CorrecaoNotaFiscal = @Cd_CorrecaoNotaFiscal")
		strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Return strSQL.ToString
	End Function


End Class
