' Builds SQL Server command text for the ErroAndamentoFechamentoDiario table, whose rows are
' identified by Cd_PessoaUsuaria, No_Erro and No_Sequencia. Each shared function fills a new
' StringBuilder with fixed lines and returns the text with named parameters in it. Nothing is
' executed here and no state passes between calls, so the caller binds the parameters and runs the
' command. The select builders share one filter pattern: each key that is not zero adds a
' predicate. The first predicate opens WHERE and later ones are joined with And. The select text
' names its parameters without underscores (@CdPessoaUsuaria), while the insert, update and delete
' text uses underscores (@Cd_PessoaUsuaria), so bindings must follow the text actually returned.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Text

''' <summary>
''' Has only shared builders, so callers never need an instance.
''' </summary>
Friend Class ErroAndamentoFechamentoDiarioDALSQL


#Region "Select"
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim loSb As New StringBuilder

        Return loSb.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal NoErro As Int32 = Nothing, Optional ByVal NoSequencia As Int32 = Nothing) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.Ds_Erro,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.No_Erro,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.No_Sequencia,")
		' BINARY_CHECKSUM(*) is computed over every column of the row and returned as No_CheckSum
		' next to the data.
		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   ErroAndamentoFechamentoDiario")

        ' The flag starts as False and records whether WHERE has been written yet, so every later
        ' predicate gets And instead of a second WHERE.
        Dim lbPrimeiroFiltro As Boolean

        ' Under Option Strict this compares against 0, the Int32 default.
        If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If NoErro <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Erro=@NoErro")

		End If

		If NoSequencia <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Sequencia=@NoSequencia")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Produces exactly the same text as _consultarSQLSelect for the same values. The arguments are
    ''' ByRef but only read, so the caller's variables keep their values. With all three keys set,
    ''' it filters on the same three columns that the update and delete commands use.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoErro As Int32, ByRef NoSequencia As Int32) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.Ds_Erro,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.No_Erro,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.No_Sequencia,")
		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   ErroAndamentoFechamentoDiario")

        Dim lbPrimeiroFiltro As Boolean

        If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If NoErro <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Erro=@NoErro")

		End If

		If NoSequencia <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Sequencia=@NoSequencia")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filters as the other selects but leaves out the checksum column, returning
    ''' only the four table columns of each matching row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoErro As Int32, ByRef NoSequencia As Int32) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.Ds_Erro,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.No_Erro,")
		loSb.AppendLine("       ErroAndamentoFechamentoDiario.No_Sequencia")

        loSb.AppendLine("FROM   ErroAndamentoFechamentoDiario")

        Dim lbPrimeiroFiltro As Boolean

        If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If NoErro <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Erro=@NoErro")

		End If

		If NoSequencia <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Sequencia=@NoSequencia")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Returns only No_CheckSum over the same FROM without a join, so for a given row it yields the
    ''' same value as the No_CheckSum column of _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoErro As Int32, ByRef NoSequencia As Int32) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   ErroAndamentoFechamentoDiario")

        Dim lbPrimeiroFiltro As Boolean

        If CdPessoaUsuaria <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("ErroAndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

		End If

		If NoErro <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Erro=@NoErro")

		End If

		If NoSequencia <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

			loSb.AppendLine("ErroAndamentoFechamentoDiario.No_Sequencia=@NoSequencia")

		End If

        Return loSb.ToString()

    End Function
#End Region

#Region "Insert"
    ''' <summary>
    ''' The column list and the VALUES list must stay in the same order and the same length; adding
    ''' a column means editing both.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("INSERT INTO ErroAndamentoFechamentoDiario")

        loSb.AppendLine("           (Cd_PessoaUsuaria")
		loSb.AppendLine("           ,Ds_Erro")
		loSb.AppendLine("           ,No_Erro")
		loSb.AppendLine("           ,No_Sequencia)")

		loSb.AppendLine("VALUES")

        loSb.AppendLine("           (@Cd_PessoaUsuaria")
		loSb.AppendLine("           ,@Ds_Erro")
		loSb.AppendLine("           ,@No_Erro")
		loSb.AppendLine("           ,@No_Sequencia)")

        Return loSb.ToString()

    End Function

#End Region
#Region "Update"
    ''' <summary>
    ''' Changes only Ds_Erro. The three key columns in the WHERE pick the row, and if none matches,
    ''' the command changes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim loSb As New StringBuilder

		loSb.AppendLine("Update ErroAndamentoFechamentoDiario")

		loSb.AppendLine("SET    Ds_Erro = @Ds_Erro")

		loSb.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		loSb.AppendLine("       And No_Erro = @No_Erro")
		loSb.AppendLine("       And No_Sequencia = @No_Sequencia")

        Return loSb.ToString()

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Unlike the select builders, all three conditions are always present, so only rows matching
    ''' every bound key value are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim loSb As New StringBuilder

		loSb.AppendLine("DELETE ")
		loSb.AppendLine("FROM   ErroAndamentoFechamentoDiario")
		loSb.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		loSb.AppendLine("       And No_Erro = @No_Erro")
		loSb.AppendLine("       And No_Sequencia = @No_Sequencia")

        Return loSb.ToString()

    End Function
#End Region
End Class
