Class ProdutoIntegracaoDALSQL
	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"

#End Region
		Return Sql.ToString()

	End Function

	Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0) As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
		Sql.AppendLine("SELECT ")
		Sql.AppendLine("       ProdutoIntegracao.Cd_PessoaUsuaria,")
		Sql.AppendLine("       ProdutoIntegracao.Cd_Produto,")
		Sql.AppendLine("       ProdutoIntegracao.Cd_ProdutoIntegracao,")
		Sql.AppendLine("       ProdutoIntegracao.Ic_Sincronizado,")
		' With no joins, the checksum covers exactly the four columns of one ProdutoIntegracao
		' row.
		Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		Sql.AppendLine("FROM   ProdutoIntegracao")
		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If


		If CdProduto <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_Produto=@CdProduto")
		End If

#End Region
		Return Sql.ToString()

	End Function
	''' <summary>
	''' For the same two values this returns the same text as _consultarSQLSelect. Both arguments
	''' must be passed.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
		Sql.AppendLine("SELECT ")
		Sql.AppendLine("       ProdutoIntegracao.Cd_PessoaUsuaria,")
		Sql.AppendLine("       ProdutoIntegracao.Cd_Produto,")
		Sql.AppendLine("       ProdutoIntegracao.Cd_ProdutoIntegracao,")
		Sql.AppendLine("       ProdutoIntegracao.Ic_Sincronizado,")
		Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		Sql.AppendLine("FROM   ProdutoIntegracao")

		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If


		If CdProduto <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_Produto=@CdProduto")
		End If

#End Region
		Return Sql.ToString()

	End Function

	''' <summary>
	''' Returns the same columns without the checksum, so the caller gets only the stored values
	''' when it checks whether the row is there.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
		Sql.AppendLine("SELECT ")
		Sql.AppendLine("       ProdutoIntegracao.Cd_PessoaUsuaria,")
		Sql.AppendLine("       ProdutoIntegracao.Cd_Produto,")
		Sql.AppendLine("       ProdutoIntegracao.Cd_ProdutoIntegracao,")
		Sql.AppendLine("       ProdutoIntegracao.Ic_Sincronizado")
		Sql.AppendLine("FROM   ProdutoIntegracao")

		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If


		If CdProduto <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_Produto=@CdProduto")
		End If

#End Region
		Return Sql.ToString()

	End Function

	''' <summary>
	''' Uses the same table and filters as the listing queries, so for the same row this value
	''' equals their No_CheckSum column.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"

		Sql.AppendLine("SELECT ")
		Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		Sql.AppendLine("FROM   ProdutoIntegracao")

		Dim _where As Boolean

		If CdPessoaUsuaria <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If


		If CdProduto <> 0 Then
			If _where = False Then
				Sql.AppendLine("WHERE    ")
				_where = True
			Else
				Sql.AppendLine("         And ")
			End If
			Sql.AppendLine("ProdutoIntegracao.Cd_Produto=@CdProduto")
		End If

#End Region
		Return Sql.ToString()

	End Function
	''' <summary>
	''' All four parameters must be bound under their underscored names.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"

		Sql.AppendLine("INSERT INTO ProdutoIntegracao")
		Sql.AppendLine("           (Cd_PessoaUsuaria")
		Sql.AppendLine("           ,Cd_Produto")
		Sql.AppendLine("           ,Cd_ProdutoIntegracao")
		Sql.AppendLine("           ,Ic_Sincronizado)")
		Sql.AppendLine("VALUES")
		Sql.AppendLine("           (@Cd_PessoaUsuaria")
		Sql.AppendLine("           ,@Cd_Produto")
		Sql.AppendLine("           ,@Cd_ProdutoIntegracao")
		Sql.AppendLine("           ,@Ic_Sincronizado)")

#End Region
		Return Sql.ToString()

	End Function

	''' <summary>
	''' The row is matched on the user and the product, so only Cd_ProdutoIntegracao and
	''' Ic_Sincronizado can change here. Changing the product needs a delete followed by an insert.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
		Sql.AppendLine("Update ProdutoIntegracao")
		Sql.AppendLine("SET    Cd_ProdutoIntegracao = @Cd_ProdutoIntegracao")
		Sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And Cd_Produto = @Cd_Produto")
#End Region
		Return Sql.ToString()

	End Function

	''' <summary>
	''' Removes only the row for that user and product, matched on the same key pair as the update.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim Sql As New System.Text.StringBuilder()
#Region "Sql"

		Sql.AppendLine("DELETE ")
		Sql.AppendLine("FROM   ProdutoIntegracao")
		Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And Cd_Produto = @Cd_Produto")

#End Region
		Return Sql.ToString()
	End Function

End Class
