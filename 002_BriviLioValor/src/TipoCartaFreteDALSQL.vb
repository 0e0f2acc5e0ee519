' Builds SQL Server statement text for the TipoCartaFrete table and returns it as strings. Nothing
' here opens a connection or binds values; the caller runs each string and supplies its
' parameters. The select builders share one optional key filter, so a code of 0 reads the whole
' table. The write statements bind parameters named like the columns (@Cd_TipoCartaFrete), but the
' select filters use @CdTipoCartaFrete, so each kind needs its own name. The last four builders
' form two store-and-validate pairs: one keeps a checksum per row in No_CheckSumPAF, the other
' keeps the table's row count in CheckSumTabela.
Imports System.Text

Friend Class TipoCartaFreteDALSQL
#Region "Constantes"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim CSQLSelect As New StringBuilder

        Return CSQLSelect.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdTipoCartaFrete As Int32 = 0) As String

        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartaFrete.Cd_TipoCartaFrete,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarAdiantamento,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarCustoMercadoria,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarDescontoQuebra,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarDescontos,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarPeso,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarValorMercadoria,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Nm_TipoCartaFrete,")
        ' BINARY_CHECKSUM(*) is taken over the whole row, so a change in any column usually
        ' changes No_CheckSum. That lets this value be compared with the one
        ' _obterNoCheckSumSQLSelect returns for the same key.
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaFrete")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        ' Zero is the "no filter" value, so a record whose key really is 0 can't be selected on
        ' its own through this builder.
        If CdTipoCartaFrete <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaFrete.Cd_TipoCartaFrete=@CdTipoCartaFrete")
        End If


        ''Permitir a informação de chave composta sendo vazia o resultado será retornado, no caso de valores inteiros 0, está valor não será persistido 

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect but takes the code as a required argument. The
    ''' argument is passed ByRef yet never assigned, so the caller's variable is left as it was.
    ''' Passing 0 still yields the unfiltered query.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoCartaFrete As Int32) As String

        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartaFrete.Cd_TipoCartaFrete,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarAdiantamento,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarCustoMercadoria,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarDescontoQuebra,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarDescontos,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarPeso,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarValorMercadoria,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Nm_TipoCartaFrete,")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaFrete")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartaFrete <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaFrete.Cd_TipoCartaFrete=@CdTipoCartaFrete")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Uses the same columns and filter as the read queries but drops the checksum column. With a
    ''' nonzero code, rows come back only when that key is present in the table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoCartaFrete As Int32) As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartaFrete.Cd_TipoCartaFrete,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarAdiantamento,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarCustoMercadoria,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarDescontoQuebra,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarDescontos,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarPeso,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_DigitarValorMercadoria,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartaFrete.Nm_TipoCartaFrete")
        CSQLSelect.AppendLine("FROM   TipoCartaFrete")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartaFrete <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaFrete.Cd_TipoCartaFrete=@CdTipoCartaFrete")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum column, built with the same filter as the read queries, so for a
    ''' given key its value matches the No_CheckSum those queries return. With 0 it returns one
    ''' checksum for each row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoCartaFrete As Int32) As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaFrete")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartaFrete <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaFrete.Cd_TipoCartaFrete=@CdTipoCartaFrete")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' The key Cd_TipoCartaFrete is part of the column list, so the caller supplies its value. All
    ''' nine parameters must be bound under their underscore names.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim CSQLInsert As New StringBuilder

        CSQLInsert.AppendLine("INSERT INTO TipoCartaFrete")
        CSQLInsert.AppendLine("           (Cd_TipoCartaFrete")
        CSQLInsert.AppendLine("           ,Ic_DigitarAdiantamento")
        CSQLInsert.AppendLine("           ,Ic_DigitarCustoMercadoria")
        CSQLInsert.AppendLine("           ,Ic_DigitarDescontoQuebra")
        CSQLInsert.AppendLine("           ,Ic_DigitarDescontos")
        CSQLInsert.AppendLine("           ,Ic_DigitarPeso")
        CSQLInsert.AppendLine("           ,Ic_DigitarValorMercadoria")
        CSQLInsert.AppendLine("           ,Ic_Sincronizado")
        CSQLInsert.AppendLine("           ,Nm_TipoCartaFrete)")
        CSQLInsert.AppendLine("VALUES")
        CSQLInsert.AppendLine("           (@Cd_TipoCartaFrete")
        CSQLInsert.AppendLine("           ,@Ic_DigitarAdiantamento")
        CSQLInsert.AppendLine("           ,@Ic_DigitarCustoMercadoria")
        CSQLInsert.AppendLine("           ,@Ic_DigitarDescontoQuebra")
        CSQLInsert.AppendLine("           ,@Ic_DigitarDescontos")
        CSQLInsert.AppendLine("           ,@Ic_DigitarPeso")
        CSQLInsert.AppendLine("           ,@Ic_DigitarValorMercadoria")
        CSQLInsert.AppendLine("           ,@Ic_Sincronizado")
        CSQLInsert.AppendLine("           ,@Nm_TipoCartaFrete)")

        Return CSQLInsert.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim CSQLUpdate As New StringBuilder

        CSQLUpdate.AppendLine("Update TipoCartaFrete")
        CSQLUpdate.AppendLine("SET    Ic_DigitarAdiantamento = @Ic_DigitarAdiantamento")
        CSQLUpdate.AppendLine("      ,Ic_DigitarCustoMercadoria = @Ic_DigitarCustoMercadoria")
        CSQLUpdate.AppendLine("      ,Ic_DigitarDescontoQuebra = @Ic_DigitarDescontoQuebra")
        CSQLUpdate.AppendLine("      ,Ic_DigitarDescontos = @Ic_DigitarDescontos")
        CSQLUpdate.AppendLine("      ,Ic_DigitarPeso = @Ic_DigitarPeso")
        CSQLUpdate.AppendLine("      ,Ic_DigitarValorMercadoria = @Ic_DigitarValorMercadoria")
        CSQLUpdate.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        CSQLUpdate.AppendLine("      ,Nm_TipoCartaFrete = @Nm_TipoCartaFrete")
        CSQLUpdate.AppendLine("WHERE  Cd_TipoCartaFrete = @Cd_TipoCartaFrete")

        Return CSQLUpdate.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim CSQLDelete As New StringBuilder

        CSQLDelete.AppendLine("DELETE ")
        CSQLDelete.AppendLine("FROM   TipoCartaFrete")
        CSQLDelete.AppendLine("WHERE  Cd_TipoCartaFrete = @Cd_TipoCartaFrete")

        Return CSQLDelete.ToString
    End Function

    ''' <summary>
    ''' Stores, in No_CheckSumPAF, a checksum over a fixed literal and every non-key column. The
    ''' literal and the column order must stay identical to _selectValidarCheckSumDeRegistroPAFSQL,
    ''' or validation will never come out as zero. Because Ic_Sincronizado is included, even
    ''' changing only that flag calls for running this again.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim CSQLUpdate As New StringBuilder

        CSQLUpdate.AppendLine("Update TipoCartaFrete")
        CSQLUpdate.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_DigitarAdiantamento")
        CSQLUpdate.AppendLine("      ,Ic_DigitarCustoMercadoria")
        CSQLUpdate.AppendLine("      ,Ic_DigitarDescontoQuebra")
        CSQLUpdate.AppendLine("      ,Ic_DigitarDescontos")
        CSQLUpdate.AppendLine("      ,Ic_DigitarPeso")
        CSQLUpdate.AppendLine("      ,Ic_DigitarValorMercadoria")
        CSQLUpdate.AppendLine("      ,Ic_Sincronizado")
        CSQLUpdate.AppendLine("      ,Nm_TipoCartaFrete)")
        CSQLUpdate.AppendLine("WHERE  Cd_TipoCartaFrete = @Cd_TipoCartaFrete")

        Return CSQLUpdate.ToString
    End Function

    ''' <summary>
    ''' Writes the current row count of TipoCartaFrete into the CheckSumTabela row named
    ''' 'TipoCartaFrete'. If that row doesn't exist, the UPDATE affects nothing and no count is
    ''' stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("UPDATE CheckSumTabela")
        CSQLSelect.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoCartaFrete)")
        CSQLSelect.AppendLine("WHERE  Nm_Tabela = 'TipoCartaFrete'")

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. Example: 12 rows against a stored 11
    ''' gives Qt_DiferencaCheckSum = 1, and 0 means the count hasn't changed since
    ''' _selectUpDateCheckSumDeTabelaPAFSQL last ran. If no CheckSumTabela row exists, the subquery
    ''' is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        CSQLSelect.AppendLine("                             FROM   CheckSumTabela")
        CSQLSelect.AppendLine("                            WHERE  Nm_Tabela = 'TipoCartaFrete') As Qt_DiferencaCheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaFrete")

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Subtracts a freshly computed checksum from the stored No_CheckSumPAF for one key. The result
    ''' is 0 while the row still matches what was stored and usually nonzero after a column has
    ''' changed. A missing key gives no row, and a NULL stored value gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_DigitarAdiantamento")
        CSQLSelect.AppendLine("      ,Ic_DigitarCustoMercadoria")
        CSQLSelect.AppendLine("      ,Ic_DigitarDescontoQuebra")
        CSQLSelect.AppendLine("      ,Ic_DigitarDescontos")
        CSQLSelect.AppendLine("      ,Ic_DigitarPeso")
        CSQLSelect.AppendLine("      ,Ic_DigitarValorMercadoria")
        CSQLSelect.AppendLine("      ,Ic_Sincronizado")
        CSQLSelect.AppendLine("      ,Nm_TipoCartaFrete)")
        CSQLSelect.AppendLine("FROM   TipoCartaFrete")
        CSQLSelect.AppendLine("WHERE  Cd_TipoCartaFrete = @Cd_TipoCartaFrete")

        Return CSQLSelect.ToString
    End Function

#End Region

End Class
