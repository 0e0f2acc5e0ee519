' Builds SQL Server command text for the EstadoCivil table, whose rows are identified by a Byte
' code, Cd_EstadoCivil. The select, insert, update and delete builders each return fresh text with
' named parameters for the caller to bind and run, and they share no state. The PAF region keeps a
' row count for this table in CheckSumTabela. One command stores the current count, and another
' reports how far the table has moved from that stored count, so the store must run after each
' change for the later check to read zero.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Text

Friend Class EstadoCivilDALSQL


#Region "Select"
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim loSb As New StringBuilder

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' For a Byte, Nothing is 0, so code 0 can never be used as a filter. An omitted code returns
    ''' every row. With only one possible filter, the flag below can only take the WHERE branch.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdEstadoCivil As Byte = Nothing) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       EstadoCivil.Cd_EstadoCivil,")
		loSb.AppendLine("       EstadoCivil.Ic_Sincronizado,")
		loSb.AppendLine("       EstadoCivil.Nm_EstadoCivil,")
		' BINARY_CHECKSUM(*) covers all three columns of EstadoCivil.
		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   EstadoCivil")

        Dim lbPrimeiroFiltro As Boolean

        If CdEstadoCivil <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstadoCivil.Cd_EstadoCivil=@CdEstadoCivil")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Returns the same text as _consultarSQLSelect. The ByRef argument is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdEstadoCivil As Byte) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       EstadoCivil.Cd_EstadoCivil,")
		loSb.AppendLine("       EstadoCivil.Ic_Sincronizado,")
		loSb.AppendLine("       EstadoCivil.Nm_EstadoCivil,")
		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   EstadoCivil")

        Dim lbPrimeiroFiltro As Boolean

        If CdEstadoCivil <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstadoCivil.Cd_EstadoCivil=@CdEstadoCivil")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filter as the selects but drops the checksum, returning just the table's own
    ''' columns.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdEstadoCivil As Byte) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       EstadoCivil.Cd_EstadoCivil,")
		loSb.AppendLine("       EstadoCivil.Ic_Sincronizado,")
		loSb.AppendLine("       EstadoCivil.Nm_EstadoCivil")

        loSb.AppendLine("FROM   EstadoCivil")

        Dim lbPrimeiroFiltro As Boolean

        If CdEstadoCivil <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstadoCivil.Cd_EstadoCivil=@CdEstadoCivil")

		End If

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Returns only No_CheckSum over the same FROM, so for a given row it equals the No_CheckSum
    ''' column of _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdEstadoCivil As Byte) As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT ")

		loSb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loSb.AppendLine("FROM   EstadoCivil")

        Dim lbPrimeiroFiltro As Boolean

        If CdEstadoCivil <> Nothing Then

			If Not lbPrimeiroFiltro Then
				loSb.AppendLine("WHERE    ")
				lbPrimeiroFiltro = True
			Else
				loSb.AppendLine("         And ")
			End If

            loSb.AppendLine("EstadoCivil.Cd_EstadoCivil=@CdEstadoCivil")

		End If

        Return loSb.ToString()

    End Function
#End Region

#Region "Insert"
    Friend Shared Function _consultarSQLInsert() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("INSERT INTO EstadoCivil")

        loSb.AppendLine("           (Cd_EstadoCivil")
		loSb.AppendLine("           ,Ic_Sincronizado")
		loSb.AppendLine("           ,Nm_EstadoCivil)")

		loSb.AppendLine("VALUES")

        loSb.AppendLine("           (@Cd_EstadoCivil")
		loSb.AppendLine("           ,@Ic_Sincronizado")
		loSb.AppendLine("           ,@Nm_EstadoCivil)")

        Return loSb.ToString()

    End Function

#End Region
#Region "Update"
    ''' <summary>
    ''' Rewrites both non-key columns. The row is chosen by Cd_EstadoCivil alone.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim loSb As New StringBuilder

		loSb.AppendLine("Update EstadoCivil")

		loSb.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
		loSb.AppendLine("      ,Nm_EstadoCivil = @Nm_EstadoCivil")

		loSb.AppendLine("WHERE  Cd_EstadoCivil = @Cd_EstadoCivil")

        Return loSb.ToString()

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Removes at most the rows whose Cd_EstadoCivil equals the bound code.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim loSb As New StringBuilder

		loSb.AppendLine("DELETE ")
		loSb.AppendLine("FROM   EstadoCivil")
		loSb.AppendLine("WHERE  Cd_EstadoCivil = @Cd_EstadoCivil")

        Return loSb.ToString()

    End Function
#End Region

#Region "PAF"
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("Update EstadoCivil")

        loSb.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        loSb.AppendLine("      ,Nm_EstadoCivil")

        loSb.AppendLine("WHERE  Cd_EstadoCivil = @Cd_EstadoCivil")

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Stores the current number of EstadoCivil rows in No_CheckSum of the CheckSumTabela row named
    ''' 'EstadoCivil'. If that row does not exist, the UPDATE affects nothing and no count is kept.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("UPDATE CheckSumTabela")

        loSb.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EstadoCivil)")

        loSb.AppendLine("WHERE  Nm_Tabela = 'EstadoCivil'")

        Return loSb.ToString()

    End Function

    ''' <summary>
    ''' Subtracts the stored count from the live count. For example, a stored 5 with 7 rows now
    ''' gives 2, and equal counts give 0. If CheckSumTabela has no 'EstadoCivil' row, the subquery
    ''' is NULL and so is Qt_DiferencaCheckSum.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        loSb.AppendLine("                             FROM   CheckSumTabela")
        loSb.AppendLine("                            WHERE  Nm_Tabela = 'EstadoCivil') As Qt_DiferencaCheckSum")
        loSb.AppendLine("FROM   EstadoCivil")

        Return loSb.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim loSb As New StringBuilder

        loSb.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        loSb.AppendLine("      ,Nm_EstadoCivil")

        loSb.AppendLine("WHERE  Cd_EstadoCivil = @Cd_EstadoCivil")

        Return loSb.ToString()

    End Function
#End Region

End Class
