' Builds the SQL text for reading, inserting, updating and deleting rows of the MFDAliquotas
' table, returning each statement as a string with named @ placeholders for the caller to bind. No
' method here touches the database; each shared function only fills a StringBuilder and returns
' its text, so the methods share no state and can be called in any order. The select builders add
' a single WHERE on IDCodAliquota when the key passed is nonzero. The write builders key rows by
' IDCodAliquota, except the one that deletes without a filter.
Imports System.Text
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.ObjetoComum.GerenciaMFD
Friend Class MFDAliquotasDALSQL
    #Region "Selects"
    Friend Shared Function _consultarSQLSelectIdentificador () As String
       Dim sb As New Text.StringBuilder()
    
        Return sb.ToString()
    
    End Function

    Friend Shared Function _consultarSQLSelect(Optional IDCodAliquota As Integer = 0) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       MFDAliquotas.Aliquota,")
        sb.AppendLine("       MFDAliquotas.IDCodAliquota,")
        sb.AppendLine("       MFDAliquotas.Indice,")
        sb.AppendLine("       MFDAliquotas.Tipo,")
        sb.AppendLine("       MFDAliquotas.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) computes one value over all columns of the row, returned as
        ' No_CheckSum alongside the data columns.
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   MFDAliquotas")
        ' Where records whether the WHERE keyword is already written, so a further filter would be
        ' joined with And; it starts False, so the one filter here opens with WHERE.
        Dim Where As Boolean
        If IDCodAliquota <> 0 Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("MFDAliquotas.IDCodAliquota=@IDCodAliquota")
        End If
        Return sb.ToString()
       
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but the key has no default; edits to one
    ''' builder are not carried over to the other.
    ''' </summary>
    Friend Shared Function _obterSQLSelect( ByRef IDCodAliquota As Integer) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       MFDAliquotas.Aliquota,")
        sb.AppendLine("       MFDAliquotas.IDCodAliquota,")
        sb.AppendLine("       MFDAliquotas.Indice,")
        sb.AppendLine("       MFDAliquotas.Tipo,")
        sb.AppendLine("       MFDAliquotas.Ic_Sincronizado,")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   MFDAliquotas")
        Dim Where As Boolean
        If IDCodAliquota <> 0 Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("MFDAliquotas.IDCodAliquota=@IDCodAliquota")
        End If
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Same key filter as the other selects, but the column list ends at Ic_Sincronizado and
    ''' carries no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect( ByRef IDCodAliquota As Integer) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       MFDAliquotas.Aliquota,")
        sb.AppendLine("       MFDAliquotas.IDCodAliquota,")
        sb.AppendLine("       MFDAliquotas.Indice,")
        sb.AppendLine("       MFDAliquotas.Tipo,")
        sb.AppendLine("       MFDAliquotas.Ic_Sincronizado")
        sb.AppendLine("FROM   MFDAliquotas")
        Dim Where As Boolean
        If IDCodAliquota <> 0 Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("MFDAliquotas.IDCodAliquota=@IDCodAliquota")
        End If
        Return sb.ToString()

    End Function
    
    ''' <summary>
    ''' Returns only the No_CheckSum column: one value for the matching row, or one per table row
    ''' when the key is zero.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect( ByRef IDCodAliquota As Integer) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("SELECT ")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   MFDAliquotas")
        Dim Where As Boolean
        If IDCodAliquota <> 0 Then
            If Where = False Then
                sb.AppendLine("WHERE    ")
                Where = True
            Else
                sb.AppendLine("         And ")
            End If
        sb.AppendLine("MFDAliquotas.IDCodAliquota=@IDCodAliquota")
        End If
        Return sb.ToString()
    End Function
    #End Region

    #Region "Inserts Updates e Deletes"
    ''' <summary>
    ''' Values are matched to columns by parameter name, so Tipo coming after Ic_Sincronizado here
    ''' need not mirror the column order of the selects.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("INSERT INTO MFDAliquotas")
        sb.AppendLine("           (Aliquota")
        sb.AppendLine("           ,IDCodAliquota")
        sb.AppendLine("           ,Indice")
        sb.AppendLine("           ,Ic_Sincronizado")
        sb.AppendLine("           ,Tipo)")
        sb.AppendLine("VALUES")
        sb.AppendLine("           (@Aliquota")
        sb.AppendLine("           ,@IDCodAliquota")
        sb.AppendLine("           ,@Indice")
        sb.AppendLine("           ,@Ic_Sincronizado")
        sb.AppendLine("           ,@Tipo)")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' IDCodAliquota appears only in the WHERE clause, so this statement cannot change the key of
    ''' an existing row; the other four columns are all overwritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("Update MFDAliquotas")
        sb.AppendLine("SET    Aliquota = @Aliquota")
        sb.AppendLine("      ,Indice = @Indice")
        sb.AppendLine("      ,Ic_Sincronizado =@Ic_Sincronizado")
        sb.AppendLine("      ,Tipo = @Tipo")
        sb.AppendLine("WHERE  IDCodAliquota = @IDCodAliquota")
        Return sb.ToString()
     End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("DELETE ")
        sb.AppendLine("FROM   MFDAliquotas")
        sb.AppendLine("WHERE  IDCodAliquota = @IDCodAliquota")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Has no WHERE clause, so running it removes every row of MFDAliquotas.
    ''' </summary>
    Friend Shared Function _excluirSQL() As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("DELETE ")
        sb.AppendLine("FROM   MFDAliquotas")
        Return sb.ToString()
    End Function
    #End Region

End Class
