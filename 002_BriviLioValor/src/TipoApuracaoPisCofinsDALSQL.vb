' Builds the SQL Server command texts for the TipoApuracaoPisCofins table, keyed by
' No_OpcaoTributacaoReceitaFederal. The texts cover listing, fetching, existence and checksum
' reads, insert, update and delete, plus two integrity checks. The per-row check stores a
' BINARY_CHECKSUM in No_CheckSumPAF and later recomputes it. The per-table check keeps the row
' count in CheckSumTabela and compares it with the current count. Each function only returns text;
' the caller binds the named parameters and runs it.
Imports System.Text

Friend Class TipoApuracaoPisCofinsDALSQL

#Region "  SELECT   "
#Region "   Identificador   "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function
#End Region

    Friend Shared Function _consultarSQLSelect(Optional ByVal NoOpcaoTributacaoReceitaFederal As Integer = Nothing) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal,")
        sql.AppendLine("       TipoApuracaoPisCofins.Ds_TipoApuracaoPisCofins,")
        sql.AppendLine("       TipoApuracaoPisCofins.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        Dim Where As Boolean
        If Not NoOpcaoTributacaoReceitaFederal = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal=@NoOpcaoTributacaoReceitaFederal")
        End If
        Return sql.ToString
    End Function


    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect; the ByRef argument is only read, never
    ''' assigned, and a key of 0 still yields the unfiltered query.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef NoOpcaoTributacaoReceitaFederal As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal,")
        sql.AppendLine("       TipoApuracaoPisCofins.Ds_TipoApuracaoPisCofins,")
        sql.AppendLine("       TipoApuracaoPisCofins.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        Dim Where As Boolean
        If Not NoOpcaoTributacaoReceitaFederal = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal=@NoOpcaoTributacaoReceitaFederal")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same filter as the fetch but without the No_CheckSum column, so a caller reading this result
    ''' must not look for it.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef NoOpcaoTributacaoReceitaFederal As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal,")
        sql.AppendLine("       TipoApuracaoPisCofins.Ds_TipoApuracaoPisCofins,")
        sql.AppendLine("       TipoApuracaoPisCofins.Ic_Sincronizado")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        Dim Where As Boolean
        If Not NoOpcaoTributacaoReceitaFederal = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal=@NoOpcaoTributacaoReceitaFederal")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum, so a caller can compare a stored No_CheckSum with the current
    ''' one without reading the other columns. With key 0 it returns one checksum per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NoOpcaoTributacaoReceitaFederal As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        Dim Where As Boolean
        If Not NoOpcaoTributacaoReceitaFederal = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoApuracaoPisCofins.No_OpcaoTributacaoReceitaFederal=@NoOpcaoTributacaoReceitaFederal")
        End If
        Return sql.ToString
    End Function

#End Region

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO TipoApuracaoPisCofins")
        sql.AppendLine("           (No_OpcaoTributacaoReceitaFederal")
        sql.AppendLine("           ,Ds_TipoApuracaoPisCofins")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@No_OpcaoTributacaoReceitaFederal")
        sql.AppendLine("           ,@Ds_TipoApuracaoPisCofins")
        sql.AppendLine("           ,@Ic_Sincronizado)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Rewrites both non-key columns; the key only locates the row and is never changed here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update TipoApuracaoPisCofins")
        sql.AppendLine("SET    Ds_TipoApuracaoPisCofins = @Ds_TipoApuracaoPisCofins")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  No_OpcaoTributacaoReceitaFederal = @No_OpcaoTributacaoReceitaFederal")
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        sql.AppendLine("WHERE  No_OpcaoTributacaoReceitaFederal = @No_OpcaoTributacaoReceitaFederal")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores a BINARY_CHECKSUM of a constant literal, the description and the sync flag. The key
    ''' is not part of the value, so only those two columns are guarded. The stamp has to be redone
    ''' after each change to the row, or the record validation below reports a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update TipoApuracaoPisCofins")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_TipoApuracaoPisCofins")
        sql.AppendLine("      ,Ic_Sincronizado)")
        sql.AppendLine("WHERE  No_OpcaoTributacaoReceitaFederal = @No_OpcaoTributacaoReceitaFederal")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The table-level value is the row count, not a hash: with 5 rows, No_CheckSum becomes 5. It
    ''' only updates an existing CheckSumTabela row and inserts none.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoApuracaoPisCofins)")
        sql.AppendLine("WHERE  Nm_Tabela = 'TipoApuracaoPisCofins'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Current count minus stored count. With 5 stored and 5 present the result is 0; one insert
    ''' without refreshing gives 1, and one delete gives -1. With no CheckSumTabela row for this
    ''' table the subquery is NULL, so Qt_DiferencaCheckSum is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'TipoApuracaoPisCofins') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Recomputes the stamped expression and subtracts it from No_ChecksumPAF, so 0 means the
    ''' description and sync flag still match the last stamp. The literal and column order must stay
    ''' identical to the stamping update, or rows report a difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_TipoApuracaoPisCofins")
        sql.AppendLine("      ,Ic_Sincronizado)")
        sql.AppendLine("FROM   TipoApuracaoPisCofins")
        sql.AppendLine("WHERE  No_OpcaoTributacaoReceitaFederal = @No_OpcaoTributacaoReceitaFederal")
        Return sql.ToString
    End Function

End Class
