Imports System.Text

''' <summary>
''' Builds the SQL text for the MedidaTanque calibration table. Each row maps a centimetre reading
''' to litres for one measure type.
''' </summary>
Friend Class MedidaTanqueDALSQL

#Region "Métodos SQL"
	''' <summary>
	''' A tabela MedidaTanque não possui identificador sequencial
	''' </summary>
	''' <returns>String vazia</returns>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		' Rows are keyed by Qt_Centimetros plus Tp_MedidaTanque, so there is no counter to read or
		' advance.
		Dim strSql As New StringBuilder

		Return strSql.ToString
	End Function

	''' <summary>
	''' Consulta dados da tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <param name="QtCentimetros">Quantidade de centímetros da medida</param>
	''' <param name="TpMedidaTanque">Tipo da medida do tanque</param>
	''' <returns>String</returns>
	Friend Shared Function _consultarSQLSelect(Optional ByVal QtCentimetros As Decimal = 0, Optional ByVal TpMedidaTanque As Byte = 0) As String
		' A zero argument means "do not filter on this column". A 0 cm calibration row therefore
		' cannot be singled out by centimetres. With both arguments at zero, the whole table is
		' returned.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       MedidaTanque.Ic_Sincronizado,")
		strSql.AppendLine("       MedidaTanque.Qt_Centimetros,")
		strSql.AppendLine("       MedidaTanque.Qt_Litros,")
		strSql.AppendLine("       MedidaTanque.Tp_MedidaTanque,")
		' Covers every column of the row, including ones not listed, so any change to the row
		' changes this value.
		strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSql.AppendLine("FROM   MedidaTanque")

		Dim blnWhere As Boolean

		If QtCentimetros <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			' Select parameters are named @QtCentimetros and @TpMedidaTanque. Insert, update and
			' delete use @Qt_Centimetros and @Tp_MedidaTanque.
			strSql.AppendLine("MedidaTanque.Qt_Centimetros=@QtCentimetros")
		End If
		If TpMedidaTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedidaTanque.Tp_MedidaTanque=@TpMedidaTanque")
		End If
		Return strSql.ToString
	End Function

	''' <summary>
	''' Consulta dados da tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <param name="QtCentimetros">Quantidade de centímetros da medida</param>
	''' <param name="TpMedidaTanque">Tipo da medida do tanque</param>
	''' <returns>String</returns>
	Friend Shared Function _obterSQLSelect(ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte) As String
		' Same text as _consultarSQLSelect. The arguments are only read, so a zero still drops
		' that filter.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       MedidaTanque.Ic_Sincronizado,")
		strSql.AppendLine("       MedidaTanque.Qt_Centimetros,")
		strSql.AppendLine("       MedidaTanque.Qt_Litros,")
		strSql.AppendLine("       MedidaTanque.Tp_MedidaTanque,")
		strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSql.AppendLine("FROM   MedidaTanque")

		Dim blnWhere As Boolean

		If QtCentimetros <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedidaTanque.Qt_Centimetros=@QtCentimetros")
		End If
		If TpMedidaTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedidaTanque.Tp_MedidaTanque=@TpMedidaTanque")
		End If
		Return strSql.ToString
	End Function
	''' <summary>
	''' Consulta dados da tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <param name="QtCentimetros">Quantidade de centímetros da medida</param>
	''' <param name="TpMedidaTanque">Tipo da medida do tanque</param>
	''' <returns>String</returns>
	Friend Shared Function _existeSQLSelect(ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte) As String
		' Returns the row without a checksum and is used to test whether the centimetre and type
		' pair exists.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       MedidaTanque.Tp_MedidaTanque,")
		strSql.AppendLine("       MedidaTanque.Ic_Sincronizado,")
		strSql.AppendLine("       MedidaTanque.Qt_Litros")
		strSql.AppendLine("FROM   MedidaTanque")

		Dim blnWhere As Boolean

		If Not blnWhere Then
			strSql.AppendLine("WHERE    ")
			blnWhere = True
		Else
			strSql.AppendLine("         And ")
		End If
		strSql.AppendLine("MedidaTanque.Qt_Centimetros=@QtCentimetros")
		If TpMedidaTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedidaTanque.Tp_MedidaTanque=@TpMedidaTanque")
		End If
		Return strSql.ToString
	End Function
	''' <summary>
	''' Consulta dados da tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <param name="QtCentimetros">Quantidade de centímetros da medida</param>
	''' <param name="TpMedidaTanque">Tipo da medida do tanque</param>
	''' <returns>String</returns>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte) As String
		' Returns only the row checksum, computed the same way as in the full selects, so the two
		' values can be compared.
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT ")
		strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSql.AppendLine("FROM   MedidaTanque")

		Dim blnWhere As Boolean

		If QtCentimetros <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedidaTanque.Qt_Centimetros=@QtCentimetros")
		End If
		If TpMedidaTanque <> 0 Then
			If Not blnWhere Then
				strSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				strSql.AppendLine("         And ")
			End If
			strSql.AppendLine("MedidaTanque.Tp_MedidaTanque=@TpMedidaTanque")
		End If
		Return strSql.ToString
	End Function

	''' <summary>
	''' Insere dados na tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL INSERT para inserir dados de um dado registro na tabela MedidaTanque.
	''' </remarks>
	Friend Shared Function _consultarSQLInsert() As String
		Dim strSql As New StringBuilder
		strSql.AppendLine("INSERT INTO MedidaTanque")
		strSql.AppendLine("           (Ic_Sincronizado")
		strSql.AppendLine("           ,Qt_Centimetros")
		strSql.AppendLine("           ,Qt_Litros")
		strSql.AppendLine("           ,Tp_MedidaTanque)")
		strSql.AppendLine("VALUES")
		strSql.AppendLine("           (@Ic_Sincronizado")
		strSql.AppendLine("           ,@Qt_Centimetros")
		strSql.AppendLine("           ,@Qt_Litros")
		strSql.AppendLine("           ,@Tp_MedidaTanque)")
		Return strSql.ToString
	End Function

	''' <summary>
	''' Atualiza dados na tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL UPDATE para atualizar dados de um dado registro na tabela MedidaTanque.
	''' </remarks>
	Friend Shared Function _consultarSQLUpdate() As String
		' Centimetres and type form the key and are not changed. Correcting a centimetre value
		' needs a delete and an insert.
		Dim strSql As New StringBuilder
		strSql.AppendLine("Update MedidaTanque")
		strSql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
		strSql.AppendLine("      ,Qt_Litros = @Qt_Litros")
		strSql.AppendLine("WHERE  Qt_Centimetros = @Qt_Centimetros")
		strSql.AppendLine("       And Tp_MedidaTanque = @Tp_MedidaTanque")
		Return strSql.ToString
	End Function
	''' <summary>
	''' Remove dados da tabela MedidaTanque no Banco de Dados
	''' </summary>
	''' <returns>String</returns>
	''' <remarks>
	''' Pode ser utilizado o comando SQL DELETE para remover dados de um dado registro na tabela MedidaTanque.
	''' </remarks>
	Friend Shared Function _consultarSQLDelete() As String
		' Both key columns must match, so one call removes a single calibration point.
		Dim strSql As New StringBuilder
		strSql.AppendLine("DELETE ")
		strSql.AppendLine("FROM   MedidaTanque")
		strSql.AppendLine("WHERE  Qt_Centimetros = @Qt_Centimetros")
		strSql.AppendLine("       And Tp_MedidaTanque = @Tp_MedidaTanque")
		Return strSql.ToString
	End Function
	''' <summary>
	'''  Obtém SQL select para update do checksum do registro que liga a nomenclatura Valor com o PAF.
	'''  Necessário para Update com passagem de parâmetros
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim strSql As New StringBuilder
		strSql.AppendLine("Update MedidaTanque")
		strSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
		strSql.AppendLine("      ,Qt_Litros")
		strSql.AppendLine("WHERE  Qt_Centimetros = @Qt_Centimetros")
		strSql.AppendLine("       And Tp_MedidaTanque = @Tp_MedidaTanque")
		Return strSql.ToString
	End Function
	''' <summary>
	'''  Obtém SQL select para update do checksum da tabela que liga a nomenclatura Valor com o PAF.
	'''  Necessário para Update com passagem de parâmetros
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		Dim strSql As New StringBuilder
		' Stores the current row count of MedidaTanque as its table checksum. Run it after every
		' insert or delete. If CheckSumTabela has no MedidaTanque row, nothing is updated.
		strSql.AppendLine("UPDATE CheckSumTabela")
		strSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM MedidaTanque)")
		strSql.AppendLine("WHERE  Nm_Tabela = 'MedidaTanque'")
		Return strSql.ToString
	End Function
	''' <summary>
	'''  Obtém SQL select para consultar o checksum da tabela que liga a nomenclatura Valor com o PAF.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim strSql As New StringBuilder
		' Current row count minus stored count: 0 when they agree. For example, 250 rows against
		' 251 stored gives -1. With no stored row, the result is NULL.
		strSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		strSql.AppendLine("                             FROM   CheckSumTabela")
		strSql.AppendLine("                            WHERE  Nm_Tabela = 'MedidaTanque') As Qt_DiferencaCheckSum")
		strSql.AppendLine("FROM   MedidaTanque")
		Return strSql.ToString
	End Function

	''' <summary>
	'''  Obtém SQL select para validar o checksum do registro que liga a nomenclatura Valor com o PAF.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim strSql As New StringBuilder
		strSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
		strSql.AppendLine("      ,Qt_Litros")
		strSql.AppendLine("WHERE  Qt_Centimetros = @Qt_Centimetros")
		strSql.AppendLine("       And Tp_MedidaTanque = @Tp_MedidaTanque")
		Return strSql.ToString
	End Function
#End Region

End Class
