''' <summary>
''' Builds parameterized SQL text for ServicoCTe rows, whose five-column key is Cd_PessoaEmitente,
''' Cd_PessoaUsuaria, Cd_ServicoTransporte, Cd_TipoCTe and No_CTe. The full selects and the
''' checksum-only select join ServicoTransporte on two columns to add its description. They also add
''' a WHERE clause built from the non-zero filter arguments. The existence select reads ServicoCTe
''' alone. Insert, update and delete are fixed statements whose parameters the caller binds. Every
''' method is Shared, keeps no state and returns a freshly built string.
''' </summary>
Friend Class ServicoCTeDALSQL

#Region "Métodos Construtor"

	Friend Shared Function _consultarSQLSelectIdentificador() As String

		Dim sql As New Text.StringBuilder

		Return sql.ToString

	End Function

#Region "SQLs Gerados pelo Gerador de Códigos"

	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaEmitente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdServicoTransporte As Integer = Nothing, Optional ByVal CdTipoCTe As Integer = Nothing, Optional ByVal NoCTe As Integer = Nothing, Optional ByVal VlServico As Decimal = Nothing) As String

		Dim sql As New Text.StringBuilder


		sql.AppendLine("SELECT ")
		sql.AppendLine("       ServicoCTe.Cd_PessoaEmitente,")
		sql.AppendLine("       ServicoCTe.Cd_PessoaUsuaria,")
		sql.AppendLine("       ServicoCTe.Cd_ServicoTransporte,")
		sql.AppendLine("       ServicoCTe.Cd_TipoCTe,")
		sql.AppendLine("       ServicoCTe.Ic_Sincronizado,")
		sql.AppendLine("       ServicoCTe.No_CTe,")
		sql.AppendLine("       ServicoCTe.Vl_Servico,")
		' The only column taken from the joined table.
		sql.AppendLine("       ServicoTransporte.Ds_ServicoTransporte,")

		' Over this join, the hash covers the columns of both tables, so editing the matching
		' ServicoTransporte row also changes No_CheckSum.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   ServicoCTe")
		' Matches on both Cd_PessoaUsuaria and Cd_ServicoTransporte, and as an INNER JOIN it
		' leaves out ServicoCTe rows with no matching ServicoTransporte row.
		sql.AppendLine("       INNER JOIN ServicoTransporte On ServicoTransporte.Cd_PessoaUsuaria = ServicoCTe.Cd_PessoaUsuaria And ServicoTransporte.Cd_ServicoTransporte = ServicoCTe.Cd_ServicoTransporte ")


		' Starts False; the first present filter emits WHERE and each later one emits And.
		Dim existeFiltro As Boolean = Nothing

		If CdPessoaEmitente <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaEmitente=@CdPessoaEmitente")

		End If

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdServicoTransporte <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_ServicoTransporte=@CdServicoTransporte")

		End If

		If CdTipoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_TipoCTe=@CdTipoCTe")

		End If

		If NoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			' The @NoCTe name has no underscore, while insert, update and delete use @No_CTe, so
			' the binding must match the statement.
			sql.AppendLine("ServicoCTe.No_CTe=@NoCTe")

		End If

		If VlServico <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Vl_Servico=@VlServico")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Filters on the five key columns only; unlike _consultarSQLSelect it has no Vl_Servico
	''' filter. The ByRef arguments are only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       ServicoCTe.Cd_PessoaEmitente,")
		sql.AppendLine("       ServicoCTe.Cd_PessoaUsuaria,")
		sql.AppendLine("       ServicoCTe.Cd_ServicoTransporte,")
		sql.AppendLine("       ServicoCTe.Cd_TipoCTe,")
		sql.AppendLine("       ServicoCTe.Ic_Sincronizado,")
		sql.AppendLine("       ServicoCTe.No_CTe,")
		sql.AppendLine("       ServicoCTe.Vl_Servico,")
		sql.AppendLine("       ServicoTransporte.Ds_ServicoTransporte,")

		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   ServicoCTe")
		sql.AppendLine("       INNER JOIN ServicoTransporte On ServicoTransporte.Cd_PessoaUsuaria = ServicoCTe.Cd_PessoaUsuaria And ServicoTransporte.Cd_ServicoTransporte = ServicoCTe.Cd_ServicoTransporte ")


		Dim existeFiltro As Boolean = Nothing

		If CdPessoaEmitente <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaEmitente=@CdPessoaEmitente")

		End If

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdServicoTransporte <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_ServicoTransporte=@CdServicoTransporte")

		End If

		If CdTipoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_TipoCTe=@CdTipoCTe")

		End If

		If NoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.No_CTe=@NoCTe")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Has no join and no hash, so a row with no matching ServicoTransporte row is found here even
	''' though the joined selects leave it out.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As String

		Dim sql As New Text.StringBuilder


		sql.AppendLine("SELECT ")
		sql.AppendLine("       ServicoCTe.Cd_PessoaEmitente,")
		sql.AppendLine("       ServicoCTe.Cd_PessoaUsuaria,")
		sql.AppendLine("       ServicoCTe.Cd_ServicoTransporte,")
		sql.AppendLine("       ServicoCTe.Cd_TipoCTe,")
		sql.AppendLine("       ServicoCTe.Ic_Sincronizado,")
		sql.AppendLine("       ServicoCTe.No_CTe,")
		sql.AppendLine("       ServicoCTe.Vl_Servico")
		sql.AppendLine("FROM   ServicoCTe")


		Dim existeFiltro As Boolean = Nothing

		If CdPessoaEmitente <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaEmitente=@CdPessoaEmitente")

		End If

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdServicoTransporte <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_ServicoTransporte=@CdServicoTransporte")

		End If

		If CdTipoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_TipoCTe=@CdTipoCTe")

		End If

		If NoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.No_CTe=@NoCTe")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Keeps the same join as the full selects, so the hash returned here can be compared with
	''' their No_CheckSum for the same row.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("SELECT ")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

		sql.AppendLine("FROM   ServicoCTe")

		sql.AppendLine("       INNER JOIN ServicoTransporte On ServicoTransporte.Cd_PessoaUsuaria = ServicoCTe.Cd_PessoaUsuaria And ServicoTransporte.Cd_ServicoTransporte = ServicoCTe.Cd_ServicoTransporte ")

		Dim existeFiltro As Boolean = Nothing

		If CdPessoaEmitente <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaEmitente=@CdPessoaEmitente")

		End If

		If CdPessoaUsuaria <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdServicoTransporte <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_ServicoTransporte=@CdServicoTransporte")

		End If

		If CdTipoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.Cd_TipoCTe=@CdTipoCTe")

		End If

		If NoCTe <> Nothing Then


			If existeFiltro = False Then
				sql.AppendLine("WHERE    ")
				existeFiltro = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("ServicoCTe.No_CTe=@NoCTe")

		End If

		Return sql.ToString

	End Function

	''' <summary>
	''' Writes all seven ServicoCTe columns; Ds_ServicoTransporte is not stored here because it
	''' comes only through the join.
	''' </summary>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("INSERT INTO ServicoCTe")
		sql.AppendLine("           (Cd_PessoaEmitente")
		sql.AppendLine("           ,Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_ServicoTransporte")
		sql.AppendLine("           ,Cd_TipoCTe")
		sql.AppendLine("           ,Ic_Sincronizado")
		sql.AppendLine("           ,No_CTe")
		sql.AppendLine("           ,Vl_Servico)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_PessoaEmitente")
		sql.AppendLine("           ,@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@Cd_ServicoTransporte")
		sql.AppendLine("           ,@Cd_TipoCTe")
		sql.AppendLine("           ,@Ic_Sincronizado")
		sql.AppendLine("           ,@No_CTe")
		sql.AppendLine("           ,@Vl_Servico)")

		Return sql.ToString

	End Function

	''' <summary>
	''' Changes only Ic_Sincronizado and Vl_Servico. The row must match all five key columns;
	''' otherwise nothing is updated.
	''' </summary>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("Update ServicoCTe")
		sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
		sql.AppendLine("      ,Vl_Servico = @Vl_Servico")
		sql.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
		sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_ServicoTransporte = @Cd_ServicoTransporte")
		sql.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
		sql.AppendLine("       And No_CTe = @No_CTe")

		Return sql.ToString

	End Function

	''' <summary>
	''' Requires all five key parts. A mismatch in any one of them deletes nothing and does not
	''' raise an error.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New Text.StringBuilder

		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   ServicoCTe")
		sql.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
		sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And Cd_ServicoTransporte = @Cd_ServicoTransporte")
		sql.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
		sql.AppendLine("       And No_CTe = @No_CTe")

		Return sql.ToString

	End Function

#End Region

#End Region

End Class
