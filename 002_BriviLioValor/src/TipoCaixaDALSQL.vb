' Builds the SQL Server command texts for the TipoCaixa table, keyed by the Byte Cd_TipoCaixa. The
' texts cover listing, fetching, existence and checksum reads, insert, update and delete, plus the
' row-count check kept in CheckSumTabela. Each function only returns text for the caller to bind
' and run.
Imports System.Text

Friend Class TipoCaixaDALSQL

#Region "  SELECT   "
#Region "   Identificador   "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function
#End Region

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoCaixa As Byte = Nothing) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TipoCaixa.Cd_TipoCaixa,")
        sql.AppendLine("       TipoCaixa.Ic_Sincronizado,")
        sql.AppendLine("       TipoCaixa.Nm_TipoCaixa,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoCaixa")
        Dim Where As Boolean
        If Not CdTipoCaixa = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoCaixa.Cd_TipoCaixa=@CdTipoCaixa")
        End If
        Return sql.ToString
    End Function


    ''' <summary>
    ''' Same text as _consultarSQLSelect; the ByRef code is only read, and 0 yields the unfiltered
    ''' query.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoCaixa As Byte) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TipoCaixa.Cd_TipoCaixa,")
        sql.AppendLine("       TipoCaixa.Ic_Sincronizado,")
        sql.AppendLine("       TipoCaixa.Nm_TipoCaixa,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoCaixa")
        Dim Where As Boolean
        If Not CdTipoCaixa = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoCaixa.Cd_TipoCaixa=@CdTipoCaixa")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same filter without the No_CheckSum column, so readers of this result must not expect it.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoCaixa As Byte) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TipoCaixa.Cd_TipoCaixa,")
        sql.AppendLine("       TipoCaixa.Ic_Sincronizado,")
        sql.AppendLine("       TipoCaixa.Nm_TipoCaixa")
        sql.AppendLine("FROM   TipoCaixa")
        Dim Where As Boolean
        If Not CdTipoCaixa = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoCaixa.Cd_TipoCaixa=@CdTipoCaixa")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum; with code 0 it returns one checksum for each row in the
    ''' table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoCaixa As Byte) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoCaixa")
        Dim Where As Boolean
        If Not CdTipoCaixa = Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoCaixa.Cd_TipoCaixa=@CdTipoCaixa")
        End If
        Return sql.ToString
    End Function

#End Region

    ''' <summary>
    ''' Parameters are named after the columns with underscores, and the caller must supply all
    ''' three, including the key.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO TipoCaixa")
        sql.AppendLine("           (Cd_TipoCaixa")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_TipoCaixa)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_TipoCaixa")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_TipoCaixa)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Changes the flag and the name; the key only locates the row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update TipoCaixa")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_TipoCaixa = @Nm_TipoCaixa")
        sql.AppendLine("WHERE  Cd_TipoCaixa = @Cd_TipoCaixa")
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   TipoCaixa")
        sql.AppendLine("WHERE  Cd_TipoCaixa = @Cd_TipoCaixa")
        Return sql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update TipoCaixa")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_TipoCaixa")
        sql.AppendLine("WHERE  Cd_TipoCaixa = @Cd_TipoCaixa")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count as the table check value: with 3 rows it becomes 3. It updates
    ''' the existing CheckSumTabela row only.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoCaixa)")
        sql.AppendLine("WHERE  Nm_Tabela = 'TipoCaixa'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Gives current count minus stored count. For example, 3 stored and 4 present gives 1. The
    ''' result is NULL when CheckSumTabela has no TipoCaixa row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'TipoCaixa') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   TipoCaixa")
        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_TipoCaixa")
        sql.AppendLine("WHERE  Cd_TipoCaixa = @Cd_TipoCaixa")
        Return sql.ToString
    End Function

End Class
