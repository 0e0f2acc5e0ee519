' Builds SQL Server command text for ParametroAlmoxarifado, which holds six warehouse codes and a
' sync flag for each Cd_PessoaUsuaria, and returns it as strings. Each Shared function starts a
' new StringBuilder and keeps no state between calls, so they can be called in any order. The read
' functions share six LEFT JOINs to Almoxarifado, and those that compute BINARY_CHECKSUM(*) rely
' on those joins matching, so their checksums for the same row can be compared. Filter values
' never enter the text. An argument only decides whether a condition is written, and the caller
' binds the value to the named @ parameter.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Builds the SQL text for the ParametroAlmoxarifado table and runs nothing itself. Update and
''' delete find rows by Cd_PessoaUsuaria. The caller must bind each parameter under the exact
''' name used in the text it runs.
''' </summary>
Friend Class ParametroAlmoxarifadoDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim cmdTextoSql As New StringBuilder

		Return cmdTextoSql.ToString
	End Function

	''' <summary>
	''' Each optional argument works as a filter switch. Zero leaves that column unfiltered, and any
	''' other value adds an equality test against an @ parameter named like the argument, without
	''' underscores. Because zero means no filter, this function cannot select rows whose column
	''' equals zero, such as Ic_Sincronizado = 0.
	''' </summary>
	Friend Shared Function _consultarSQLSelect(
								Optional ByVal CdAlmoxarifadoCompraInsumo As Integer = 0,
								Optional ByVal CdAlmoxarifadoCompraRevenda As Integer = 0,
								Optional ByVal CdAlmoxarifadoEntradaProducao As Integer = 0,
								Optional ByVal CdAlmoxarifadoSaidaInsumoProducao As Integer = 0,
								Optional ByVal CdAlmoxarifadoVendaCfOuNfce As Integer = 0,
								Optional ByVal CdAlmoxarifadoVendaNfe As Integer = 0,
								Optional ByVal CdPessoaUsuaria As Integer = 0,
								Optional ByVal IcSincronizado As Integer = 0
								) As String

		Dim cmdTextoSql As New StringBuilder
		' The Cd_ columns come first. The six joined warehouse names follow, each aliased Nm_ plus
		' its role, so the reader can tell the six Nm_Almoxarifado values apart in the result.
		cmdTextoSql.AppendLine("SELECT ")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_PessoaUsuaria,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Ic_Sincronizado,")
		cmdTextoSql.AppendLine("       AlmoxarifadoCompraInsumo.Nm_Almoxarifado As Nm_AlmoxarifadoCompraInsumo,")
		cmdTextoSql.AppendLine("       AlmoxarifadoCompraRevenda.Nm_Almoxarifado As Nm_AlmoxarifadoCompraRevenda,")
		cmdTextoSql.AppendLine("       AlmoxarifadoEntradaProducao.Nm_Almoxarifado As Nm_AlmoxarifadoEntradaProducao,")
		cmdTextoSql.AppendLine("       AlmoxarifadoSaidaInsumoProducao.Nm_Almoxarifado As Nm_AlmoxarifadoSaidaInsumoProducao,")
		cmdTextoSql.AppendLine("       AlmoxarifadoVendaCfOuNfce.Nm_Almoxarifado As Nm_AlmoxarifadoVendaCfOuNfce,")
		cmdTextoSql.AppendLine("       AlmoxarifadoVendaNfe.Nm_Almoxarifado As Nm_AlmoxarifadoVendaNfe,")
		' BINARY_CHECKSUM(*) covers every column of every table in FROM, not just the listed
		' ones. That includes the six joined Almoxarifado rows, so renaming a linked warehouse
		' changes the checksum of the settings row. This value must keep matching the one from
		' _obterNoCheckSumSQLSelect.
		cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		cmdTextoSql.AppendLine("FROM   ParametroAlmoxarifado")
		' LEFT JOIN keeps the settings row when a warehouse code has no matching Almoxarifado
		' row, and that Nm_ column is then NULL. Almoxarifado is joined six times, so each
		' join needs its own alias.
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoCompraInsumo On AlmoxarifadoCompraInsumo.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoCompraRevenda  On AlmoxarifadoCompraRevenda .Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoEntradaProducao  On AlmoxarifadoEntradaProducao .Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao")
		cmdTextoSql.AppendLine("         LEFT JOIN Almoxarifado As AlmoxarifadoSaidaInsumoProducao On AlmoxarifadoSaidaInsumoProducao.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoVendaCfOuNfce On AlmoxarifadoVendaCfOuNfce.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As  AlmoxarifadoVendaNfe On AlmoxarifadoVendaNfe.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe")

		' The first condition added opens the WHERE and each later one is prefixed with And.
		' Conditions appear in argument order. A new filter must follow the same pattern, or
		' the text gets two WHEREs or a leading And.
		Dim blnWhere As Boolean
		' Example: CdPessoaUsuaria = 5, IcSincronizado = 1, and every other argument zero. The
		' first six blocks are skipped. The CdPessoaUsuaria block writes WHERE and its test, then
		' the IcSincronizado block writes And and its test, giving WHERE
		' Cd_PessoaUsuaria=@CdPessoaUsuaria And Ic_Sincronizado=@IcSincronizado. If every argument
		' is zero, no WHERE is written and every row comes back.
		If CdAlmoxarifadoCompraInsumo <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo=@CdAlmoxarifadoCompraInsumo")
		End If
		If CdAlmoxarifadoCompraRevenda <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda=@CdAlmoxarifadoCompraRevenda")
		End If
		If CdAlmoxarifadoEntradaProducao <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao=@CdAlmoxarifadoEntradaProducao")
		End If
		If CdAlmoxarifadoSaidaInsumoProducao <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao=@CdAlmoxarifadoSaidaInsumoProducao")
		End If
		If CdAlmoxarifadoVendaCfOuNfce <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce=@CdAlmoxarifadoVendaCfOuNfce")
		End If
		If CdAlmoxarifadoVendaNfe <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe=@CdAlmoxarifadoVendaNfe")
		End If
		' This is the only filter that the other select functions offer, and they use the same
		' @CdPessoaUsuaria name. Binding code for a user filter therefore works with text from any
		' of them.
		If CdPessoaUsuaria <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If IcSincronizado <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Ic_Sincronizado=@IcSincronizado")
		End If

		' AppendLine ends each fragment with a line break, so WHERE, And and each condition sit on
		' separate lines. SQL Server treats the breaks as whitespace.
		Return cmdTextoSql.ToString
	End Function

	''' <summary>
	''' Reads one user's settings with the same columns, joins and checksum as
	''' _consultarSQLSelect. CdPessoaUsuaria is only read, despite ByRef. If it is zero, no
	''' WHERE is added and every row of the table is returned.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
		' The column list and the joins are separate copies of those in _consultarSQLSelect and
		' _obterNoCheckSumSQLSelect, and nothing in the code ties them together. A change made in
		' one copy has to be made by hand in the others.
		Dim cmdTextoSql As New StringBuilder
		cmdTextoSql.AppendLine("SELECT ")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_PessoaUsuaria,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Ic_Sincronizado,")
		cmdTextoSql.AppendLine("       AlmoxarifadoCompraInsumo.Nm_Almoxarifado As Nm_AlmoxarifadoCompraInsumo,")
		cmdTextoSql.AppendLine("       AlmoxarifadoCompraRevenda.Nm_Almoxarifado As Nm_AlmoxarifadoCompraRevenda,")
		cmdTextoSql.AppendLine("       AlmoxarifadoEntradaProducao.Nm_Almoxarifado As Nm_AlmoxarifadoEntradaProducao,")
		cmdTextoSql.AppendLine("       AlmoxarifadoSaidaInsumoProducao.Nm_Almoxarifado As Nm_AlmoxarifadoSaidaInsumoProducao,")
		cmdTextoSql.AppendLine("       AlmoxarifadoVendaCfOuNfce.Nm_Almoxarifado As Nm_AlmoxarifadoVendaCfOuNfce,")
		cmdTextoSql.AppendLine("       AlmoxarifadoVendaNfe.Nm_Almoxarifado As Nm_AlmoxarifadoVendaNfe,")
		' As the last select item, this line carries no trailing comma. A new column added after
		' it needs a comma added here.
		cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		cmdTextoSql.AppendLine("FROM   ParametroAlmoxarifado")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoCompraInsumo On AlmoxarifadoCompraInsumo.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoCompraRevenda  On AlmoxarifadoCompraRevenda .Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoEntradaProducao  On AlmoxarifadoEntradaProducao .Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao")
		cmdTextoSql.AppendLine("         LEFT JOIN Almoxarifado As AlmoxarifadoSaidaInsumoProducao On AlmoxarifadoSaidaInsumoProducao.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoVendaCfOuNfce On AlmoxarifadoVendaCfOuNfce.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As  AlmoxarifadoVendaNfe On AlmoxarifadoVendaNfe.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe")
		Dim blnWhere As Boolean
		If CdPessoaUsuaria <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			' The caller binds the user code as @CdPessoaUsuaria, without an underscore, even
			' though the update and delete text for the same user expects @Cd_PessoaUsuaria.
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return cmdTextoSql.ToString
	End Function

	''' <summary>
	''' Existence check with the same user filter but no joins and no checksum. The caller only
	''' needs to know whether a row comes back. A zero CdPessoaUsuaria drops the filter, so any
	''' row in the table counts.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
		Dim cmdTextoSql As New StringBuilder
		cmdTextoSql.AppendLine("SELECT ")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe,")
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Cd_PessoaUsuaria,")
		' Ic_Sincronizado is the last item, so it has no trailing comma before FROM.
		cmdTextoSql.AppendLine("       ParametroAlmoxarifado.Ic_Sincronizado")
		cmdTextoSql.AppendLine("FROM   ParametroAlmoxarifado")
		Dim blnWhere As Boolean
		If CdPessoaUsuaria <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return cmdTextoSql.ToString
	End Function

	''' <summary>
	''' Returns only the checksum for a user's row. The joins must stay identical to
	''' _obterSQLSelect, because BINARY_CHECKSUM(*) depends on the full column set in FROM.
	''' Dropping or adding a join would make the two checksums differ for an unchanged row.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
		' Apart from the user filter there is no restriction, so the query returns one checksum
		' per matching row. If zero is passed, or one user has several rows, several checksums
		' come back.
		Dim cmdTextoSql As New StringBuilder
		cmdTextoSql.AppendLine("SELECT ")
		cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		cmdTextoSql.AppendLine("FROM   ParametroAlmoxarifado")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoCompraInsumo On AlmoxarifadoCompraInsumo.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoCompraInsumo")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoCompraRevenda  On AlmoxarifadoCompraRevenda .Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoCompraRevenda")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoEntradaProducao  On AlmoxarifadoEntradaProducao .Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoEntradaProducao")
		cmdTextoSql.AppendLine("         LEFT JOIN Almoxarifado As AlmoxarifadoSaidaInsumoProducao On AlmoxarifadoSaidaInsumoProducao.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoSaidaInsumoProducao")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As AlmoxarifadoVendaCfOuNfce On AlmoxarifadoVendaCfOuNfce.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoVendaCfOuNfce")
		cmdTextoSql.AppendLine("       LEFT JOIN Almoxarifado As  AlmoxarifadoVendaNfe On AlmoxarifadoVendaNfe.Cd_Almoxarifado = ParametroAlmoxarifado.Cd_AlmoxarifadoVendaNfe")
		Dim blnWhere As Boolean
		If CdPessoaUsuaria <> 0 Then
			If blnWhere = False Then
				cmdTextoSql.AppendLine("WHERE    ")
				blnWhere = True
			Else
				cmdTextoSql.AppendLine("         And ")
			End If
			cmdTextoSql.AppendLine("ParametroAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		Return cmdTextoSql.ToString
	End Function

	''' <summary>
	''' Writes all eight columns, including the owning Cd_PessoaUsuaria and Ic_Sincronizado.
	''' Parameter names here use underscores, unlike the select filters.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String
		Dim cmdTextoSql As New StringBuilder

		' The column list and the VALUES list are matched by position. A new column must go in the
		' same place in both lists, or values land in the wrong columns.
		cmdTextoSql.AppendLine("INSERT INTO ParametroAlmoxarifado")
		cmdTextoSql.AppendLine("           (Cd_AlmoxarifadoCompraInsumo")
		cmdTextoSql.AppendLine("           ,Cd_AlmoxarifadoCompraRevenda")
		cmdTextoSql.AppendLine("           ,Cd_AlmoxarifadoEntradaProducao")
		cmdTextoSql.AppendLine("           ,Cd_AlmoxarifadoSaidaInsumoProducao")
		cmdTextoSql.AppendLine("           ,Cd_AlmoxarifadoVendaCfOuNfce")
		cmdTextoSql.AppendLine("           ,Cd_AlmoxarifadoVendaNfe")
		cmdTextoSql.AppendLine("           ,Cd_PessoaUsuaria")
		cmdTextoSql.AppendLine("           ,Ic_Sincronizado)")
		cmdTextoSql.AppendLine("VALUES")
		' Every value is a parameter, with no literal or default in the text. All eight names must
		' be bound, or SQL Server rejects the statement with an undeclared-variable error.
		cmdTextoSql.AppendLine("           (@Cd_AlmoxarifadoCompraInsumo")
		cmdTextoSql.AppendLine("           ,@Cd_AlmoxarifadoCompraRevenda")
		cmdTextoSql.AppendLine("           ,@Cd_AlmoxarifadoEntradaProducao")
		cmdTextoSql.AppendLine("           ,@Cd_AlmoxarifadoSaidaInsumoProducao")
		cmdTextoSql.AppendLine("           ,@Cd_AlmoxarifadoVendaCfOuNfce")
		cmdTextoSql.AppendLine("           ,@Cd_AlmoxarifadoVendaNfe")
		cmdTextoSql.AppendLine("           ,@Cd_PessoaUsuaria")
		cmdTextoSql.AppendLine("           ,@Ic_Sincronizado)")

		Return cmdTextoSql.ToString
	End Function

	''' <summary>
	''' Rewrites all six warehouse codes and Ic_Sincronizado in the rows whose Cd_PessoaUsuaria
	''' matches. The owner column appears only in WHERE, so this statement cannot move settings to
	''' another user. Each SET value comes from a parameter, so leaving one unbound fails the
	''' statement rather than keeping the old value. To keep a code unchanged, bind its current
	''' value. If no row matches, nothing changes and zero rows are reported as affected.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
		Dim cmdTextoSql As New StringBuilder

		cmdTextoSql.AppendLine("Update ParametroAlmoxarifado")
		cmdTextoSql.AppendLine("SET    Cd_AlmoxarifadoCompraInsumo = @Cd_AlmoxarifadoCompraInsumo")
		cmdTextoSql.AppendLine("      ,Cd_AlmoxarifadoCompraRevenda = @Cd_AlmoxarifadoCompraRevenda")
		cmdTextoSql.AppendLine("      ,Cd_AlmoxarifadoEntradaProducao = @Cd_AlmoxarifadoEntradaProducao")
		cmdTextoSql.AppendLine("      ,Cd_AlmoxarifadoSaidaInsumoProducao = @Cd_AlmoxarifadoSaidaInsumoProducao")
		cmdTextoSql.AppendLine("      ,Cd_AlmoxarifadoVendaCfOuNfce = @Cd_AlmoxarifadoVendaCfOuNfce")
		cmdTextoSql.AppendLine("      ,Cd_AlmoxarifadoVendaNfe = @Cd_AlmoxarifadoVendaNfe")
		cmdTextoSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		cmdTextoSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

		Return cmdTextoSql.ToString
	End Function

	Friend Shared Function _consultarSQLDelete() As String
		Dim cmdTextoSql As New StringBuilder

		cmdTextoSql.AppendLine("DELETE ")
		cmdTextoSql.AppendLine("FROM   ParametroAlmoxarifado")
		cmdTextoSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

		Return cmdTextoSql.ToString
	End Function

End Class
