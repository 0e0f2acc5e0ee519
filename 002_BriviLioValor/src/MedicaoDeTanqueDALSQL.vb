Imports System.Text

''' <summary>
''' Builds the SQL text for the MedicaoDeTanque table. Every method only returns a string. The
''' caller binds the parameters and runs the statement.
''' </summary>
Friend Class MedicaoDeTanqueDALSQL

#Region "Métodos SQL"
	''' <summary>
	''' Obtém o próximo identificador da tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL SELECT para obter o próximo sequencial do atributo Cd_MedicaoDeTanque e atualizar o SequenciadorGeral.
	''' </remarks>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		' Returns the next reading code and advances the counter in the same batch. The SELECT
		' comes before the UPDATE, so the caller gets the value the counter held before the
		' increment.
		Dim strSql As New StringBuilder
		' The code is the sequence digits followed by the No_BD digits. For example, sequence 125
		' and No_BD 3 give 1253. If the joined digits exceed the integer range, the conversion
		' fails.
		strSql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
		' There is no join condition, so one row comes back for each Parametro row. The result is
		' a single value only when Parametro holds one row.
		strSql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
		strSql.AppendLine("WHERE  Nm_Atributo = 'Cd_MedicaoDeTanque'")
		strSql.AppendLine("UPDATE SequenciadorGeral ")
		strSql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
		strSql.AppendLine("WHERE  Nm_Atributo = 'Cd_MedicaoDeTanque'")
		Return strSql.ToString
	End Function

	''' <summary>
	''' Consulta dados da tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <param name="CdMedicaoDeTanque">identificador da medição</param>
	''' <param name="CdMedidorDeTanque">identificador do medidor</param>
	''' <param name="CdPessoaUsuaria">Identificador da pessoa jurídica</param>
	''' <returns>String</returns>
	Friend Shared Function _consultarSQLSelect(Optional ByVal CdMedicaoDeTanque As Integer = 0, Optional ByVal CdMedidorDeTanque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As String
		' A zero argument means "do not filter on this column". With all three at zero, the whole
		' table is returned. A reading whose code is zero cannot be picked out by these filters.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       MedicaoDeTanque.Cd_MedicaoDeTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Cd_MedidorDeTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Cd_PessoaUsuaria,")
		strSql.AppendLine("       MedicaoDeTanque.Dt_MedicaoDoTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Ic_RecebendoProduto,")
		strSql.AppendLine("       MedicaoDeTanque.Ic_Sincronizado,")
		strSql.AppendLine("       MedicaoDeTanque.No_Tanque,")
		strSql.AppendLine("       MedicaoDeTanque.Qt_Litros,")
		' BINARY_CHECKSUM(*) covers every column of the row, not just the ones listed above. A
		' change to any column changes the value. Different rows can still share a checksum.
		strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSql.AppendLine("FROM   MedicaoDeTanque")

		' The first active filter opens the WHERE clause and each later one is joined with And.
		' Keep this pattern if a filter is added or reordered.
		Dim blnWhere As Boolean

		If CdMedicaoDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			' Select parameters are named without underscores (@CdMedicaoDeTanque). Insert, update
			' and delete use @Cd_MedicaoDeTanque, so the caller must bind each name as written.
			strSql.AppendLine("MedicaoDeTanque.Cd_MedicaoDeTanque=@CdMedicaoDeTanque")
		End If
		If CdMedidorDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
		End If
		If CdPessoaUsuaria <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return strSql.ToString
	End Function

	''' <summary>
	''' Consulta dados da tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <param name="CdMedicaoDeTanque">identificador da medição</param>
	''' <param name="CdMedidorDeTanque">identificador do medidor</param>
	''' <param name="CdPessoaUsuaria">Identificador da pessoa jurídica</param>
	''' <returns>String</returns>
	Friend Shared Function _obterSQLSelect(ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As String
		' Same text as _consultarSQLSelect. The arguments are only read, so a zero still drops
		' that filter.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       MedicaoDeTanque.Cd_MedicaoDeTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Cd_MedidorDeTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Cd_PessoaUsuaria,")
		strSql.AppendLine("       MedicaoDeTanque.Dt_MedicaoDoTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Ic_RecebendoProduto,")
		strSql.AppendLine("       MedicaoDeTanque.Ic_Sincronizado,")
		strSql.AppendLine("       MedicaoDeTanque.No_Tanque,")
		strSql.AppendLine("       MedicaoDeTanque.Qt_Litros,")
		strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSql.AppendLine("FROM   MedicaoDeTanque")

		Dim blnWhere As Boolean

		If CdMedicaoDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedicaoDeTanque=@CdMedicaoDeTanque")
		End If
		If CdMedidorDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
		End If
		If CdPessoaUsuaria <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return strSql.ToString
	End Function
	''' <summary>
	''' Consulta dados da tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <param name="CdMedicaoDeTanque">identificador da medição</param>
	''' <param name="CdMedidorDeTanque">identificador do medidor</param>
	''' <param name="CdPessoaUsuaria">Identificador da pessoa jurídica</param>
	''' <returns>String</returns>
	Friend Shared Function _existeSQLSelect(ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As String
		' Returns the row without a checksum and is used to test whether a matching reading
		' exists. Zero arguments widen the match, just as in the other selects.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       MedicaoDeTanque.Cd_PessoaUsuaria,")
		strSql.AppendLine("       MedicaoDeTanque.Cd_MedicaoDeTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Cd_MedidorDeTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Dt_MedicaoDoTanque,")
		strSql.AppendLine("       MedicaoDeTanque.Ic_RecebendoProduto,")
		strSql.AppendLine("       MedicaoDeTanque.Ic_Sincronizado,")
		strSql.AppendLine("       MedicaoDeTanque.No_Tanque,")
		strSql.AppendLine("       MedicaoDeTanque.Qt_Litros")
		strSql.AppendLine("FROM   MedicaoDeTanque")

		Dim blnWhere As Boolean

		If CdMedicaoDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedicaoDeTanque=@CdMedicaoDeTanque")
		End If
		If CdMedidorDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
		End If
		If CdPessoaUsuaria <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return strSql.ToString
	End Function
	''' <summary>
	''' Consulta dados da tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <param name="CdMedicaoDeTanque">identificador da medição</param>
	''' <param name="CdMedidorDeTanque">identificador do medidor</param>
	''' <param name="CdPessoaUsuaria">Identificador da pessoa jurídica</param>
	''' <returns>String</returns>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As String
		' Returns only the row checksum, computed the same way as in the full selects, so the two
		' values can be compared.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSql.AppendLine("FROM   MedicaoDeTanque")

		Dim blnWhere As Boolean

		If CdMedicaoDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedicaoDeTanque=@CdMedicaoDeTanque")
		End If
		If CdMedidorDeTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
		End If
		If CdPessoaUsuaria <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedicaoDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		Return strSql.ToString
	End Function

	''' <summary>
	''' Insere dados na tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL INSERT para inserir dados de um dado registro na tabela MedicaoDeTanque.
	''' </remarks>
	Friend Shared Function _consultarSQLInsert() As String
		' The statement generates no key. Cd_MedicaoDeTanque must be supplied, for example from
		' _consultarSQLSelectIdentificador.
		Dim strSql As New StringBuilder
		strSql.AppendLine("INSERT INTO MedicaoDeTanque")
		strSql.AppendLine("           (Cd_MedicaoDeTanque")
		strSql.AppendLine("           ,Cd_MedidorDeTanque")
		strSql.AppendLine("           ,Cd_PessoaUsuaria")
		strSql.AppendLine("           ,Dt_MedicaoDoTanque")
		strSql.AppendLine("           ,Ic_RecebendoProduto")
		strSql.AppendLine("           ,Ic_Sincronizado")
		strSql.AppendLine("           ,No_Tanque")
		strSql.AppendLine("           ,Qt_Litros)")
		strSql.AppendLine("VALUES")
		strSql.AppendLine("           (@Cd_MedicaoDeTanque")
		strSql.AppendLine("           ,@Cd_MedidorDeTanque")
		strSql.AppendLine("           ,@Cd_PessoaUsuaria")
		strSql.AppendLine("           ,@Dt_MedicaoDoTanque")
		strSql.AppendLine("           ,@Ic_RecebendoProduto")
		strSql.AppendLine("           ,@Ic_Sincronizado")
		strSql.AppendLine("           ,@No_Tanque")
		strSql.AppendLine("           ,@Qt_Litros)")
		Return strSql.ToString
	End Function

	''' <summary>
	''' Atualiza dados na tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL UPDATE para atualizar dados de um dado registro na tabela MedicaoDeTanque.
	''' </remarks>
	Friend Shared Function _consultarSQLUpdate() As String
		' The three key columns identify the row and are never changed here. Moving a reading to
		' another meter or user needs a delete and an insert.
		Dim strSql As New StringBuilder
		strSql.AppendLine("Update MedicaoDeTanque")
		strSql.AppendLine("SET    Dt_MedicaoDoTanque = @Dt_MedicaoDoTanque")
		strSql.AppendLine("      ,Ic_RecebendoProduto = @Ic_RecebendoProduto")
		strSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		strSql.AppendLine("      ,No_Tanque = @No_Tanque")
		strSql.AppendLine("      ,Qt_Litros = @Qt_Litros")
		strSql.AppendLine("WHERE  Cd_MedicaoDeTanque = @Cd_MedicaoDeTanque")
		strSql.AppendLine("       And Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
		strSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Return strSql.ToString
	End Function
	''' <summary>
	''' Remove dados da tabela MedicaoDeTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL DELETE para remover dados de um dado registro na tabela MedicaoDeTanque.
	''' </remarks>
	Friend Shared Function _consultarSQLDelete() As String
		' All three key columns must match, so a delete touches at most the rows sharing that
		' exact key.
		Dim strSql As New StringBuilder
		strSql.AppendLine("DELETE ")
		strSql.AppendLine("FROM   MedicaoDeTanque")
		strSql.AppendLine("WHERE  Cd_MedicaoDeTanque = @Cd_MedicaoDeTanque")
		strSql.AppendLine("       And Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
		strSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Return strSql.ToString
	End Function
	''' <summary>
	'''  Obtém SQL select para update do checksum do registro que liga a nomenclatura Valor com o PAF.
	'''  Necessário para Update com passagem de parâmetros
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim strSql As New StringBuilder
		strSql.AppendLine("Update MedicaoDeTanque")
		strSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Dt_MedicaoDoTanque")
		strSql.AppendLine("      ,Ic_RecebendoProduto")
		strSql.AppendLine("      ,Ic_Sincronizado")
		strSql.AppendLine("      ,No_Tanque")
		strSql.AppendLine("      ,Qt_Litros)")
		strSql.AppendLine("WHERE  Cd_MedicaoDeTanque = @Cd_MedicaoDeTanque")
		strSql.AppendLine("       And Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
		strSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Return strSql.ToString
	End Function
	''' <summary>
	'''  Obtém SQL select para update do checksum da tabela que liga a nomenclatura Valor com o PAF.
	'''  Necessário para Update com passagem de parâmetros
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		Dim strSql As New StringBuilder
		' The table checksum stored here is the row count of MedicaoDeTanque. It must be refreshed
		' after every insert or delete, or validation will report a difference. If CheckSumTabela
		' has no MedicaoDeTanque row, nothing is updated.
		strSql.AppendLine("UPDATE CheckSumTabela")
		strSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM MedicaoDeTanque)")
		strSql.AppendLine("WHERE  Nm_Tabela = 'MedicaoDeTanque'")
		Return strSql.ToString
	End Function
	''' <summary>
	'''  Obtém SQL select para consultar o checksum da tabela que liga a nomenclatura Valor com o PAF.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim strSql As New StringBuilder
		' Result is current row count minus stored count. With 40 rows and 40 stored, the result
		' is 0. With one row removed since the last refresh, it is -1. With no stored row, the
		' subquery is NULL and so is the result.
		strSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		strSql.AppendLine("                             FROM   CheckSumTabela")
		strSql.AppendLine("                            WHERE  Nm_Tabela = 'MedicaoDeTanque') As Qt_DiferencaCheckSum")
		strSql.AppendLine("FROM   MedicaoDeTanque")
		Return strSql.ToString
	End Function

	''' <summary>
	'''  Obtém SQL select para validar o checksum do registro que liga a nomenclatura Valor com o PAF.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Dt_MedicaoDoTanque")
		strSql.AppendLine("      ,Ic_RecebendoProduto")
		strSql.AppendLine("      ,Ic_Sincronizado")
		strSql.AppendLine("      ,No_Tanque")
		strSql.AppendLine("      ,Qt_Litros)")
		strSql.AppendLine("FROM   MedicaoDeTanque")
		strSql.AppendLine("WHERE  Cd_MedicaoDeTanque = @Cd_MedicaoDeTanque")
		strSql.AppendLine("       And Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
		strSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Return strSql.ToString
	End Function
	Friend Shared Function _excluirMedicaoDeTanqueSQL() As String
		' Deletes every row of the table, since there is no WHERE clause. The stored table
		' checksum then no longer matches until it is refreshed to 0.
		Dim strSql As New StringBuilder
		strSql.AppendLine("DELETE ")
		strSql.AppendLine("FROM   MedicaoDeTanque")
		Return strSql.ToString
	End Function

#End Region

End Class
