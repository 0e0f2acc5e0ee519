' Builds SQL Server command text for EstoqueAlmoxarifado, which holds quantity figures
' (Qt_EstoqueInicial, Qt_Entradas, Qt_Saidas, Qt_EstoqueFinal) per Cd_Almoxarifado,
' Cd_PessoaUsuaria, Cd_Produto and Dt_Movimento. The main select and the checksum select
' inner-join Produto to add Nm_Produto, while the existence select reads the stock table alone.
' Every function builds new text, keeps no state, and leaves binding and execution to the caller.
' Select filters are added only for keys that differ from their type's default, and they are
' chained with the same WHERE-then-And flag.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Text

Friend Class EstoqueAlmoxarifadoDALSQL


#Region "Select"
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim loSb As New StringBuilder

        Return loSb.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAlmoxarifado As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdProduto As Int32 = Nothing, Optional ByVal DtMovimento As DateTime = Nothing) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_Almoxarifado,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_PessoaUsuaria,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_Produto,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Dt_Movimento,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Ic_Sincronizado,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_Entradas,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_EstoqueFinal,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_EstoqueInicial,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_Saidas,")
		loSb.AppendLine("       Produto.Nm_Produto,")
		' Because * spans the joined FROM, this checksum covers the Produto columns as well as the
		' stock columns, so a change in either table changes No_CheckSum.
		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   EstoqueAlmoxarifado")
		' As an inner join on both Cd_PessoaUsuaria and Cd_Produto, it leaves out stock rows with
		' no Produto row for that same pair.
		loSb.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EstoqueAlmoxarifado.Cd_PessoaUsuaria ")
		loSb.AppendLine("       And Produto.Cd_Produto = EstoqueAlmoxarifado.Cd_Produto")

        ' The flag is False until the first predicate writes WHERE, and later predicates are
        ' prefixed with And.
        Dim lbPrimeiroFiltro As Boolean

        If CdAlmoxarifado <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")

		End If

		If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdProduto <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Cd_Produto=@CdProduto")

		End If

		' For a DateTime, this compares against DateTime.MinValue, so any other value, a midnight
		' time included, adds the Dt_Movimento equality filter.
		If DtMovimento <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Dt_Movimento=@DtMovimento")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Returns the same text as _consultarSQLSelect for the same values, join included. The ByRef
    ''' arguments are only read and never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtMovimento As DateTime) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_Almoxarifado,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_PessoaUsuaria,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_Produto,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Dt_Movimento,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Ic_Sincronizado,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_Entradas,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_EstoqueFinal,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_EstoqueInicial,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_Saidas,")
		loSb.AppendLine("       Produto.Nm_Produto,")
		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   EstoqueAlmoxarifado")
		loSb.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EstoqueAlmoxarifado.Cd_PessoaUsuaria ")
		loSb.AppendLine("       And Produto.Cd_Produto = EstoqueAlmoxarifado.Cd_Produto")

        Dim lbPrimeiroFiltro As Boolean

        If CdAlmoxarifado <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")

		End If

		If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdProduto <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Cd_Produto=@CdProduto")

		End If

		If DtMovimento <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Dt_Movimento=@DtMovimento")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Has no join, so a stock row is returned even when no Produto row matches it. This differs
    ''' from the two selects above, which would omit that row. Nm_Produto and the checksum are also
    ''' left out.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtMovimento As DateTime) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_Almoxarifado,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_PessoaUsuaria,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Cd_Produto,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Dt_Movimento,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Ic_Sincronizado,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_Entradas,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_EstoqueFinal,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_EstoqueInicial,")
		loSb.AppendLine("       EstoqueAlmoxarifado.Qt_Saidas")

        loSb.AppendLine("FROM   EstoqueAlmoxarifado")

        Dim lbPrimeiroFiltro As Boolean

        If CdAlmoxarifado <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")

		End If

		If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdProduto <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Cd_Produto=@CdProduto")

		End If

		If DtMovimento <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Dt_Movimento=@DtMovimento")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Keeps the Produto join so that * covers the same columns as in _consultarSQLSelect, which
    ''' makes No_CheckSum equal for the same row. Removing the join would change the columns under *
    ''' and therefore the value.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtMovimento As DateTime) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   EstoqueAlmoxarifado")
		loSb.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EstoqueAlmoxarifado.Cd_PessoaUsuaria ")
		loSb.AppendLine("       And Produto.Cd_Produto = EstoqueAlmoxarifado.Cd_Produto")

        Dim lbPrimeiroFiltro As Boolean

        If CdAlmoxarifado <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_Almoxarifado=@CdAlmoxarifado")

		End If

		If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstoqueAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If CdProduto <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Cd_Produto=@CdProduto")

		End If

		If DtMovimento <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("EstoqueAlmoxarifado.Dt_Movimento=@DtMovimento")

		End If

        Return loSb.ToString()

    End Function
#End Region

#Region "Insert"
    ''' <summary>
    ''' Writes the nine stock columns in the same order as their parameters. Nm_Produto belongs to
    ''' Produto and is not inserted here, so the matching Produto row must exist for the row to
    ''' appear in the joined selects.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("INSERT INTO EstoqueAlmoxarifado")

        loSb.AppendLine("           (Cd_Almoxarifado")
		loSb.AppendLine("           ,Cd_PessoaUsuaria")
		loSb.AppendLine("           ,Cd_Produto")
		loSb.AppendLine("           ,Dt_Movimento")
		loSb.AppendLine("           ,Ic_Sincronizado")
		loSb.AppendLine("           ,Qt_Entradas")
		loSb.AppendLine("           ,Qt_EstoqueFinal")
		loSb.AppendLine("           ,Qt_EstoqueInicial")
		loSb.AppendLine("           ,Qt_Saidas)")

		loSb.AppendLine("VALUES")

        loSb.AppendLine("           (@Cd_Almoxarifado")
		loSb.AppendLine("           ,@Cd_PessoaUsuaria")
		loSb.AppendLine("           ,@Cd_Produto")
		loSb.AppendLine("           ,@Dt_Movimento")
		loSb.AppendLine("           ,@Ic_Sincronizado")
		loSb.AppendLine("           ,@Qt_Entradas")
		loSb.AppendLine("           ,@Qt_EstoqueFinal")
		loSb.AppendLine("           ,@Qt_EstoqueInicial")
		loSb.AppendLine("           ,@Qt_Saidas)")

        Return loSb.ToString()

    End Function

#End Region
#Region "Update"
    ''' <summary>
    ''' Sets Ic_Sincronizado and the four quantity columns exactly as bound. Nothing here derives
    ''' Qt_EstoqueFinal from Qt_EstoqueInicial, Qt_Entradas and Qt_Saidas, so the caller supplies
    ''' all four values.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim loSb As New StringBuilder

		loSb.AppendLine("Update EstoqueAlmoxarifado")

		loSb.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
		loSb.AppendLine("      ,Qt_Entradas = @Qt_Entradas")
		loSb.AppendLine("      ,Qt_EstoqueFinal = @Qt_EstoqueFinal")
		loSb.AppendLine("      ,Qt_EstoqueInicial = @Qt_EstoqueInicial")
		loSb.AppendLine("      ,Qt_Saidas = @Qt_Saidas")

		' All four key columns are required, so the update touches only the row for that exact
		' Dt_Movimento and leaves rows for other dates untouched.
		loSb.AppendLine("WHERE  Cd_Almoxarifado = @Cd_Almoxarifado")
		loSb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		loSb.AppendLine("       And Cd_Produto = @Cd_Produto")
		loSb.AppendLine("       And Dt_Movimento = @Dt_Movimento")

        Return loSb.ToString()

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Removes only rows matching all four bound key values. Rows for the same product and
    ''' Cd_Almoxarifado on other Dt_Movimento values stay, and Produto is not touched.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim loSb As New StringBuilder

		loSb.AppendLine("DELETE ")
		loSb.AppendLine("FROM   EstoqueAlmoxarifado")
		loSb.AppendLine("WHERE  Cd_Almoxarifado = @Cd_Almoxarifado")
		loSb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		loSb.AppendLine("       And Cd_Produto = @Cd_Produto")
		loSb.AppendLine("       And Dt_Movimento = @Dt_Movimento")

        Return loSb.ToString()

    End Function
#End Region
End Class
