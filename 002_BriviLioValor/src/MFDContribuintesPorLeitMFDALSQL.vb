' Builds the SQL text for the MFDContribuintesPorLeitMF table, whose rows are addressed by CNPJ,
' returning each statement as a string with named @ placeholders for the caller to bind. No method
' here touches the database; each shared function only fills a StringBuilder and returns its text,
' so the methods share no state and can be called in any order. The four select builders share one
' optional filter, a LIKE match on the upper-cased CNPJ column, and differ only in the columns
' they return. Insert, update and delete address rows by CNPJ, while a separate builder deletes
' without any filter.
Imports System.Text
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.ObjetoComum.GerenciaMFD
Friend Class MFDContribuintesPorLeitMFDALSQL
    #Region "Selects"
    Friend Shared Function _consultarSQLSelectIdentificador () As String
       Dim sb As New Text.StringBuilder()
    
        Return sb.ToString()
    
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CNPJ As String = "") As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       MFDContribuintesPorLeitMF.CNPJ,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.CodificacaoGT,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.contCOOLeitMF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.contCRO,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.DataHoraProg,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.HoraInicioLeitMF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.HorarioVerao,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.Ic_Sincronizado,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.InscEstadual,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.InscMunicipal,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.Ordem,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.TipoImpressora,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.UF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.ValorGT,")
        ' BINARY_CHECKSUM(*) computes one value over all columns of the row, returned as
        ' No_CheckSum next to the fourteen data columns.
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   MFDContribuintesPorLeitMF")
        ' Where tracks whether WHERE has been written, so a second filter would be prefixed with
        ' And; since it starts False, the CNPJ filter here opens the clause.
        Dim Where As Boolean
        If CNPJ.Trim <> "" Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        ' Only the column is upper-cased, so stored case is ignored only when the bound @CNPJ
        ' value is itself upper case. LIKE treats % and _ in that value as wildcards, so binding
        ' 12% returns every CNPJ starting with 12, while a value with no wildcards behaves as an
        ' equality test.
        sb.AppendLine("Upper(MFDContribuintesPorLeitMF.CNPJ) Like @CNPJ")
        End If
        Return sb.ToString()
       
    End Function
    ''' <summary>
    ''' Emits the same text as _consultarSQLSelect; the difference is that CNPJ must be passed, and
    ''' a change to one builder's columns or filter has to be copied to the other.
    ''' </summary>
    Friend Shared Function _obterSQLSelect( ByRef CNPJ As String) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       MFDContribuintesPorLeitMF.CNPJ,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.CodificacaoGT,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.contCOOLeitMF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.contCRO,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.DataHoraProg,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.HoraInicioLeitMF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.HorarioVerao,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.Ic_Sincronizado,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.InscEstadual,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.InscMunicipal,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.Ordem,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.TipoImpressora,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.UF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.ValorGT,")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   MFDContribuintesPorLeitMF")
        Dim Where As Boolean
        If CNPJ.Trim <> "" Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("Upper(MFDContribuintesPorLeitMF.CNPJ) Like @CNPJ")
        End If
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Same CNPJ filter, but ValorGT ends the column list and no checksum is selected, so only the
    ''' fourteen stored columns come back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect( ByRef CNPJ As String) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       MFDContribuintesPorLeitMF.CNPJ,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.CodificacaoGT,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.contCOOLeitMF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.contCRO,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.DataHoraProg,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.HoraInicioLeitMF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.HorarioVerao,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.Ic_Sincronizado,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.InscEstadual,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.InscMunicipal,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.Ordem,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.TipoImpressora,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.UF,")
        sb.AppendLine("       MFDContribuintesPorLeitMF.ValorGT")
        sb.AppendLine("FROM   MFDContribuintesPorLeitMF")
        Dim Where As Boolean
        If CNPJ.Trim <> "" Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("Upper(MFDContribuintesPorLeitMF.CNPJ) Like @CNPJ")
        End If
        Return sb.ToString()

    End Function
    
    Friend Shared Function _obterNoCheckSumSQLSelect( ByRef CNPJ As String) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   MFDContribuintesPorLeitMF")
        Dim Where As Boolean
        If CNPJ.Trim <> "" Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("Upper(MFDContribuintesPorLeitMF.CNPJ) Like @CNPJ")
        End If
        Return sb.ToString()
    End Function
    #End Region

    #Region "Inserts Updates e Deletes"
    ''' <summary>
    ''' Writes all fourteen columns, CNPJ included; every @ name listed must be bound, and values
    ''' are matched by name rather than by position.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("INSERT INTO MFDContribuintesPorLeitMF")
        sb.AppendLine("           (CNPJ")
        sb.AppendLine("           ,CodificacaoGT")
        sb.AppendLine("           ,contCOOLeitMF")
        sb.AppendLine("           ,contCRO")
        sb.AppendLine("           ,DataHoraProg")
        sb.AppendLine("           ,HoraInicioLeitMF")
        sb.AppendLine("           ,HorarioVerao")
        sb.AppendLine("           ,Ic_Sincronizado")
        sb.AppendLine("           ,InscEstadual")
        sb.AppendLine("           ,InscMunicipal")
        sb.AppendLine("           ,Ordem")
        sb.AppendLine("           ,TipoImpressora")
        sb.AppendLine("           ,UF")
        sb.AppendLine("           ,ValorGT)")
        sb.AppendLine("VALUES")
        sb.AppendLine("           (@CNPJ")
        sb.AppendLine("           ,@CodificacaoGT")
        sb.AppendLine("           ,@contCOOLeitMF")
        sb.AppendLine("           ,@contCRO")
        sb.AppendLine("           ,@DataHoraProg")
        sb.AppendLine("           ,@HoraInicioLeitMF")
        sb.AppendLine("           ,@HorarioVerao")
        sb.AppendLine("           ,@Ic_Sincronizado")
        sb.AppendLine("           ,@InscEstadual")
        sb.AppendLine("           ,@InscMunicipal")
        sb.AppendLine("           ,@Ordem")
        sb.AppendLine("           ,@TipoImpressora")
        sb.AppendLine("           ,@UF")
        sb.AppendLine("           ,@ValorGT)")
        Return sb.ToString()
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("Update MFDContribuintesPorLeitMF")
        sb.AppendLine("SET    CodificacaoGT = @CodificacaoGT")
        sb.AppendLine("      ,contCOOLeitMF = @contCOOLeitMF")
        sb.AppendLine("      ,contCRO = @contCRO")
        sb.AppendLine("      ,DataHoraProg = @DataHoraProg")
        sb.AppendLine("      ,HoraInicioLeitMF = @HoraInicioLeitMF")
        sb.AppendLine("      ,HorarioVerao = @HorarioVerao")
        sb.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sb.AppendLine("      ,InscEstadual = @InscEstadual")
        sb.AppendLine("      ,InscMunicipal = @InscMunicipal")
        sb.AppendLine("      ,Ordem = @Ordem")
        sb.AppendLine("      ,TipoImpressora = @TipoImpressora")
        sb.AppendLine("      ,UF = @UF")
        sb.AppendLine("      ,ValorGT = @ValorGT")
        ' Unlike the select filter, this is a plain equality on the stored column with no Upper or
        ' LIKE, so wildcard characters in @CNPJ are compared literally here.
        sb.AppendLine("WHERE  CNPJ = @CNPJ")
        Return sb.ToString()
     End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("DELETE ")
        sb.AppendLine("FROM   MFDContribuintesPorLeitMF")
        sb.AppendLine("WHERE  CNPJ = @CNPJ")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' No WHERE clause: executing this text empties MFDContribuintesPorLeitMF entirely, whatever
    ''' the table holds.
    ''' </summary>
    Friend Shared Function _apagarTodosSQL() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("DELETE ")
        sb.AppendLine("FROM   MFDContribuintesPorLeitMF")
        Return sb.ToString()
    End Function
    #End Region

End Class
