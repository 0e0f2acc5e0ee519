' Builds the SQL text the data layer runs against the CFOP table. It covers listings by code
' range, single-row lookups, existence checks, whole-row checksums, parameterized insert, update
' and delete, and statements that store and verify per-record and per-table check values. Integer
' filters treat Nothing, which for Int32 is 0, as no filter, so code 0 can never be selected by
' value. Select methods bind names like @CdCfop, while write methods bind names like @Cd_Cfop.
Imports System.Text
Friend Class CFOPDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The range applies only when both bounds are non-zero. For example, (5000, 5999) gives an
    ''' inclusive BETWEEN, while (5000, 0) or the defaults write no WHERE and return the whole
    ''' table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCfopInicial As Int32 = Nothing,
                                               Optional ByVal CdCfopFinal As Int32 = Nothing) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CFOP.Cd_Cfop,")
        ' Converting to varchar lets + concatenate instead of adding numbers. For example, code
        ' 5102 with description Venda comes back as '5102 - Venda', and this replaces the raw
        ' description under the Ds_Cfop name.
        SQL.AppendLine("       Convert(varchar,CFOP.Cd_Cfop) + ' - ' + CFOP.Ds_Cfop As Ds_Cfop,")
        SQL.AppendLine("       CFOP.Ic_GeraCreditoIcms,")
        SQL.AppendLine("       CFOP.Ic_GeraCreditoPisCofins,")
        SQL.AppendLine("       CFOP.Ic_Sincronizado,")
        SQL.AppendLine("       CFOP.No_NaturezaPisCofins,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CFOP")

        Dim PrimeiraCondicao As Boolean
        If CdCfopInicial <> Nothing And CdCfopFinal <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CFOP.Cd_Cfop Between @CdCfopInicial And @CdCfopFinal")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Does an exact-match lookup returning the same row shape as the listing, including the
    ''' combined Ds_Cfop and No_CheckSum. CdCfop is ByRef but only read, and 0 removes the filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCfop As Int32) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CFOP.Cd_Cfop,")
        SQL.AppendLine("       Convert(varchar,CFOP.Cd_Cfop) + ' - ' + CFOP.Ds_Cfop As Ds_Cfop,")
        SQL.AppendLine("       CFOP.Ic_GeraCreditoIcms,")
        SQL.AppendLine("       CFOP.Ic_GeraCreditoPisCofins,")
        SQL.AppendLine("       CFOP.Ic_Sincronizado,")
        SQL.AppendLine("       CFOP.No_NaturezaPisCofins,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CFOP")

        Dim PrimeiraCondicao As Boolean
        If CdCfop <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CFOP.Cd_Cfop=@CdCfop")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Unlike the lookup, returns the raw Ds_Cfop and no checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCfop As Int32) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CFOP.Cd_Cfop,")
        SQL.AppendLine("       CFOP.Ds_Cfop,")
        SQL.AppendLine("       CFOP.Ic_GeraCreditoIcms,")
        SQL.AppendLine("       CFOP.Ic_GeraCreditoPisCofins,")
        SQL.AppendLine("       CFOP.Ic_Sincronizado,")
        SQL.AppendLine("       CFOP.No_NaturezaPisCofins")
        SQL.AppendLine("FROM   CFOP")

        Dim PrimeiraCondicao As Boolean
        If CdCfop <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CFOP.Cd_Cfop=@CdCfop")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' A checksum-only variant of the lookup, computed like the No_CheckSum of the select methods.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCfop As Int32) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CFOP")

        Dim PrimeiraCondicao As Boolean
        If CdCfop <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CFOP.Cd_Cfop=@CdCfop")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' All six columns come from parameters that the caller must bind.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO CFOP")
        SQL.AppendLine("           (Cd_Cfop")
        SQL.AppendLine("           ,Ds_Cfop")
        SQL.AppendLine("           ,Ic_GeraCreditoIcms")
        SQL.AppendLine("           ,Ic_GeraCreditoPisCofins")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_NaturezaPisCofins)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Cfop")
        SQL.AppendLine("           ,@Ds_Cfop")
        SQL.AppendLine("           ,@Ic_GeraCreditoIcms")
        SQL.AppendLine("           ,@Ic_GeraCreditoPisCofins")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_NaturezaPisCofins)")

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CFOP")
        SQL.AppendLine("SET    Ds_Cfop = @Ds_Cfop")
        SQL.AppendLine("      ,Ic_GeraCreditoIcms = @Ic_GeraCreditoIcms")
        SQL.AppendLine("      ,Ic_GeraCreditoPisCofins = @Ic_GeraCreditoPisCofins")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_NaturezaPisCofins = @No_NaturezaPisCofins")
        SQL.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   CFOP")
        SQL.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a constant first argument and the five non-key
    ''' columns. Cd_Cfop is not part of it. The validation query below must list the same arguments
    ''' in the same order, or the difference stops being 0 for unchanged rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CFOP")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Cfop")
        SQL.AppendLine("      ,Ic_GeraCreditoIcms")
        SQL.AppendLine("      ,Ic_GeraCreditoPisCofins")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_NaturezaPisCofins)")
        SQL.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Records the CFOP row count, not a hash, in CheckSumTabela under the name CFOP.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CFOP)")
        SQL.AppendLine("WHERE  Nm_Tabela = '" & "CFOP" & "'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count. The result is 0 when unchanged, positive
    ''' after net inserts, negative after net deletes, and NULL if CheckSumTabela has no CFOP row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = '" & "CFOP" & "') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   CFOP")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        ' Subtracts a freshly computed checksum from the stored one, so 0 means the content
        ' columns match what was stored. A NULL No_ChecksumPAF makes the result NULL.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_Cfop")
        SQL.AppendLine("      ,Ic_GeraCreditoIcms")
        SQL.AppendLine("      ,Ic_GeraCreditoPisCofins")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_NaturezaPisCofins)")
        SQL.AppendLine("FROM   CFOP")
        SQL.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")

        Return SQL.ToString

    End Function

End Class
