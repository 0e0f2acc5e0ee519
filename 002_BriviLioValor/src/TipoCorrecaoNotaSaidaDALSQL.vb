' Builds SQL Server statement text for the TipoCorrecaoNotaSaida table as Shared functions that
' return strings and execute nothing. The caller opens the connection and binds each @ parameter
' named in the returned text. The read builders select a fixed column list and add a key filter
' only for a nonzero code, using @CdTipoCorrecaoNotaSaida. The write builders use
' @Cd_TipoCorrecaoNotaSaida instead. The checksum builders at the end address the TipoCtrc table,
' not TipoCorrecaoNotaSaida. They pair a count stored in CheckSumTabela with a select comparing it
' to the live count, and a per-row BINARY_CHECKSUM update with a select comparing against it.
Imports System.Text

Friend Class TipoCorrecaoNotaSaidaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim oStringBuilder As New StringBuilder()
        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Lists rows with BINARY_CHECKSUM(*) as No_CheckSum, which is computed over all columns of
    ''' each row. A changed row yields a checksum a caller can compare against an earlier read. The
    ''' default code of 0 adds no filter and returns the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoCorrecaoNotaSaida As Int32 = 0) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida,")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Ds_TipoCorrecaoNotaSaida,")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoCorrecaoNotaSaida")

        ' An Int32 compared with Nothing is compared with 0. A code of 7 appends "WHERE" and the
        ' key predicate, while 0 leaves the query unfiltered.
        If CdTipoCorrecaoNotaSaida <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            ' The placeholder is @CdTipoCorrecaoNotaSaida, without an underscore. It differs from
            ' the name in the insert, update and delete text, and the caller must bind this exact
            ' name.
            oStringBuilder.AppendLine("TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida=@CdTipoCorrecaoNotaSaida")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same code, with the code required. It
    ''' is passed ByRef but only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoCorrecaoNotaSaida As Int32) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida,")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Ds_TipoCorrecaoNotaSaida,")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoCorrecaoNotaSaida")

        If CdTipoCorrecaoNotaSaida <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida=@CdTipoCorrecaoNotaSaida")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Drops the checksum column and keeps the same filter rules. Whether any row comes back is
    ''' enough to tell that the key exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoCorrecaoNotaSaida As Int32) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida,")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Ds_TipoCorrecaoNotaSaida,")
        oStringBuilder.AppendLine("       TipoCorrecaoNotaSaida.Ic_Sincronizado")
        oStringBuilder.AppendLine("FROM   TipoCorrecaoNotaSaida")

        If CdTipoCorrecaoNotaSaida <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida=@CdTipoCorrecaoNotaSaida")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Returns only No_CheckSum. With code 0 there is one value per row, so a caller expecting a
    ''' single value gets the first row's.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoCorrecaoNotaSaida As Int32) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoCorrecaoNotaSaida")

        If CdTipoCorrecaoNotaSaida <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoCorrecaoNotaSaida.Cd_TipoCorrecaoNotaSaida=@CdTipoCorrecaoNotaSaida")
        End If

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim oStringBuilder As New StringBuilder

        oStringBuilder.AppendLine("INSERT INTO TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("           (Cd_TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("           ,Ds_TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("           ,Ic_Sincronizado)")
        oStringBuilder.AppendLine("VALUES")
        oStringBuilder.AppendLine("           (@Cd_TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("           ,@Ds_TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("           ,@Ic_Sincronizado)")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Changes only the description and Ic_Sincronizado of one row. An unknown key updates zero
    ''' rows without any error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("Update TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("SET    Ds_TipoCorrecaoNotaSaida = @Ds_TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        oStringBuilder.AppendLine("WHERE  Cd_TipoCorrecaoNotaSaida = @Cd_TipoCorrecaoNotaSaida")

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("DELETE ")
        oStringBuilder.AppendLine("FROM   TipoCorrecaoNotaSaida")
        oStringBuilder.AppendLine("WHERE  Cd_TipoCorrecaoNotaSaida = @Cd_TipoCorrecaoNotaSaida")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Stores in TipoCtrc.No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal followed by five
    ''' columns. The order of those columns is part of the value, so
    ''' _selectValidarCheckSumDeRegistroPAFSQL must list them identically or the two checksums will
    ''' never match.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("Update TipoCtrc")
        oStringBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Modelo")
        oStringBuilder.AppendLine("      ,Cd_SubSerie")
        oStringBuilder.AppendLine("      ,Ds_Serie")
        oStringBuilder.AppendLine("      ,Ds_TipoCtrc")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado)")
        ' The row is identified by two parameters, and both must be bound. A pair that matches
        ' nothing leaves every row untouched.
        oStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        oStringBuilder.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Copies the current row count of TipoCtrc into the CheckSumTabela row named 'TipoCtrc'. If
    ''' that row is missing, nothing is stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("UPDATE CheckSumTabela")
        oStringBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoCtrc)")
        oStringBuilder.AppendLine("WHERE  Nm_Tabela = 'TipoCtrc'")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Returns the live count minus the stored count. For example, 20 stored and 18 present gives
    ''' -2, and 0 means the counts agree. A missing CheckSumTabela row makes the result NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        oStringBuilder.AppendLine("                             FROM   CheckSumTabela")
        oStringBuilder.AppendLine("                            WHERE  Nm_Tabela = 'TipoCtrc') As Qt_DiferencaCheckSum")
        oStringBuilder.AppendLine("FROM   TipoCtrc")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Subtracts a freshly computed checksum from the stored No_ChecksumPAF for the row chosen by
    ''' both keys. Zero means the listed columns still hash to the stored value, and a NULL stored
    ''' checksum gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Modelo")
        oStringBuilder.AppendLine("      ,Cd_SubSerie")
        oStringBuilder.AppendLine("      ,Ds_Serie")
        oStringBuilder.AppendLine("      ,Ds_TipoCtrc")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado)")
        oStringBuilder.AppendLine("FROM   TipoCtrc")
        oStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        oStringBuilder.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")

        Return oStringBuilder.ToString()
    End Function
End Class
