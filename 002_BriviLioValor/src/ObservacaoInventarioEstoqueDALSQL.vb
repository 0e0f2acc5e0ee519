' Builds SQL Server statement text for the ObservacaoInventarioEstoque table, whose rows are keyed
' by Cd_PessoaUsuaria, Cd_Produto and Dt_Referencia. Every method only returns a string, so the
' caller opens the connection, binds the parameters and runs the statement. The select builders
' add one WHERE condition for each argument that is not its type's default, and the caller must
' bind only the parameters that appear in the returned text. Two integrity marks are kept: a
' per-row No_CheckSumPAF over the non-key columns, and a row count held in CheckSumTabela. Each
' mark has a query that returns its difference from the current data.
Imports System.Data.SqlClient
Imports System.Text

Friend Class ObservacaoInventarioEstoqueDALSQL

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim SQL As New StringBuilder
		Return SQL.ToString
	End Function
	Friend Shared Function _consultarSQLSelect( _
						Optional ByVal CdPessoaUsuaria As Integer = 0, _
						Optional ByVal CdProduto As Integer = 0, _
						Optional ByVal DtReferencia As Date = Nothing) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Cd_PessoaUsuaria,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Cd_Produto,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Ds_Observacao,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Dt_Referencia,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Ic_Sincronizado,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Vl_IcmsARecuperar,")
		' SQL Server computes BINARY_CHECKSUM(*) over the row's columns and returns it as
		' No_CheckSum. The same expression is the whole output of _obterNoCheckSumSQLSelect, so
		' the two results can be compared for the same filters.
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
		' Parametro records whether WHERE has been written, so the first active filter opens the
		' clause and each later one is prefixed with And. WHERE and each condition go on separate
		' lines, which SQL accepts.
		Dim Parametro As Boolean
		If CdPessoaUsuaria <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If CdProduto <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_Produto=@CdProduto")
		End If
		' A Date compared with Nothing is compared with Date.MinValue, so only a date other than
		' Date.MinValue adds this filter.
		If DtReferencia <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Dt_Referencia=@DtReferencia")
		End If
		Return SQL.ToString
	End Function
	''' <summary>
	''' Same statement as _consultarSQLSelect, but all three key parts are required; the ByRef
	''' arguments are only read. Passing 0 or Date.MinValue still drops that condition, so the query
	''' can match more than one row.
	''' </summary>
	Friend Shared Function _obterSQLSelect( _
						ByRef CdPessoaUsuaria As Integer, _
						ByRef CdProduto As Integer, _
						ByRef DtReferencia As Date) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Cd_PessoaUsuaria,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Cd_Produto,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Ds_Observacao,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Dt_Referencia,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Ic_Sincronizado,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Vl_IcmsARecuperar,")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
		Dim Parametro As Boolean
		If CdPessoaUsuaria <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If CdProduto <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_Produto=@CdProduto")
		End If
		If DtReferencia <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Dt_Referencia=@DtReferencia")
		End If
		Return SQL.ToString
	End Function

	''' <summary>
	''' Lists the same six columns without the checksum column and filters exactly as
	''' _obterSQLSelect.
	''' </summary>
	Friend Shared Function _existeSQLSelect( _
						ByRef CdPessoaUsuaria As Integer, _
						ByRef CdProduto As Integer, _
						ByRef DtReferencia As Date) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Cd_PessoaUsuaria,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Cd_Produto,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Ds_Observacao,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Dt_Referencia,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Ic_Sincronizado,")
		SQL.AppendLine("       ObservacaoInventarioEstoque.Vl_IcmsARecuperar")
		SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
		Dim Parametro As Boolean
		If CdPessoaUsuaria <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If CdProduto <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_Produto=@CdProduto")
		End If
		If DtReferencia <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Dt_Referencia=@DtReferencia")
		End If
		Return SQL.ToString
	End Function
	''' <summary>
	''' Returns only the BINARY_CHECKSUM(*) column under the same filter rules as the other select
	''' builders.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect( _
						ByRef CdPessoaUsuaria As Integer, _
						ByRef CdProduto As Integer, _
						ByRef DtReferencia As Date) As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT ")
		SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
		Dim Parametro As Boolean
		If CdPessoaUsuaria <> Nothing Then
			SQL.AppendLine("WHERE    ")
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If CdProduto <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Cd_Produto=@CdProduto")
		End If
		If DtReferencia <> Nothing Then
			If Parametro = False Then
				SQL.AppendLine("WHERE    ")
			Else
				SQL.AppendLine("         And ")
			End If
			Parametro = True
			SQL.AppendLine("ObservacaoInventarioEstoque.Dt_Referencia=@DtReferencia")
		End If
		Return SQL.ToString
	End Function

	Friend Shared Function _consultarSQLInsert() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("INSERT INTO ObservacaoInventarioEstoque")
	SQL.AppendLine("           (Cd_PessoaUsuaria")
	SQL.AppendLine("           ,Cd_Produto")
	SQL.AppendLine("           ,Ds_Observacao")
	SQL.AppendLine("           ,Dt_Referencia")
	SQL.AppendLine("           ,Ic_Sincronizado")
	SQL.AppendLine("           ,Vl_IcmsARecuperar)")
	SQL.AppendLine("VALUES")
	SQL.AppendLine("           (@Cd_PessoaUsuaria")
	SQL.AppendLine("           ,@Cd_Produto")
	SQL.AppendLine("           ,@Ds_Observacao")
	SQL.AppendLine("           ,@Dt_Referencia")
	SQL.AppendLine("           ,@Ic_Sincronizado")
	SQL.AppendLine("           ,@Vl_IcmsARecuperar)")
	Return SQL.ToString
	End Function
	''' <summary>
	''' Only the three non-key columns are updated, and the row is located by the full key. These
	''' are the columns hashed into No_CheckSumPAF, so once they change the stored record checksum
	''' stops matching until _selectUpDateCheckSumDeRegistroPAFSQL is run for the same key.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("Update ObservacaoInventarioEstoque")
	SQL.AppendLine("SET    Ds_Observacao = @Ds_Observacao")
	SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
	SQL.AppendLine("      ,Vl_IcmsARecuperar = @Vl_IcmsARecuperar")
	SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
	SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
	SQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
	Return SQL.ToString
	End Function
	Friend Shared Function _consultarSQLDelete() As String
	Dim SQL As New StringBuilder
	SQL.AppendLine("DELETE ")
	SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
	SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
	SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
	SQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
	Return SQL.ToString
	End Function
	''' <summary>
	''' Stores BINARY_CHECKSUM of a fixed literal followed by the three non-key columns. The literal
	''' and the column order must stay identical to those in _selectValidarCheckSumDeRegistroPAFSQL,
	''' because validation subtracts a fresh computation of this expression.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("Update ObservacaoInventarioEstoque")
		SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Observacao")
		SQL.AppendLine("      ,Ic_Sincronizado")
		SQL.AppendLine("      ,Vl_IcmsARecuperar)")
		SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
		SQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
		Return SQL.ToString
	End Function
	''' <summary>
	''' Despite the column name, the table-level mark is the row count: No_CheckSum in the
	''' CheckSumTabela row named for this table is set to Count(*). If that row does not exist,
	''' nothing is updated.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("UPDATE CheckSumTabela")
		SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ObservacaoInventarioEstoque)")
		SQL.AppendLine("WHERE  Nm_Tabela = 'ObservacaoInventarioEstoque'")
		Return SQL.ToString
	End Function
	''' <summary>
	''' Returns the current row count minus the stored count. Example: 40 stored and one row
	''' inserted without a refresh gives 1. Edits that leave the count unchanged give 0, and a
	''' missing CheckSumTabela row makes the subquery NULL, so the result is NULL.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		SQL.AppendLine("                             FROM   CheckSumTabela")
		SQL.AppendLine("                            WHERE  Nm_Tabela = 'ObservacaoInventarioEstoque') As Qt_DiferencaCheckSum")
		SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
		Return SQL.ToString
	End Function
	''' <summary>
	''' Returns the stored No_ChecksumPAF minus the recomputed checksum for one key. The result is 0
	''' when the hashed columns match what was last recorded. No row comes back if the key is
	''' absent.
	''' </summary>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim SQL As New StringBuilder
		SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_Observacao")
		SQL.AppendLine("      ,Ic_Sincronizado")
		SQL.AppendLine("      ,Vl_IcmsARecuperar)")
		SQL.AppendLine("FROM   ObservacaoInventarioEstoque")
		SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
		SQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
		Return SQL.ToString
	End Function
End Class
