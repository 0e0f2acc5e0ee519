' Builds the SQL Server command text for ProdutoTransportador rows, keyed by
' Cd_ProdutoTransportador, plus one statement that draws a new identifier from a shared counter.
' The search builder combines optional filters the same way throughout: a Where flag decides
' whether each active condition opens the WHERE clause or is joined with And. The full selects add
' Ds_Tipo, a text label derived from No_Tipo, and a BINARY_CHECKSUM over the row. Insert, update
' and delete act on one key value with underscore-named parameters, while the select filters use
' names without underscores. Nothing here opens a connection; callers execute the text and bind
' its parameters.
Imports BriviLio.Valor.Comum
Imports System.Text
Imports System.Data.Common

''' <summary>
''' Shared functions only and no fields, so calls carry no state between them.
''' </summary>
Friend Class ProdutoTransportadorDALSQL

#Region "_consultarSQLSelectIdentificador"
    ''' <summary>
    ''' One transaction: the SELECT, locking the counter's row, returns the counter before the UPDATE
    ''' advances it by 1. The id is the counter's digits followed by Parametro.No_BD's digits:
    ''' No_Sequencial 57 and No_BD 3 give 573, and the counter then becomes 58. Once the joined
    ''' digits exceed 2147483647, the Convert to integer fails.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql = New StringBuilder
        sql.AppendLine("BEGIN TRANSACTION")
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is listed with no join condition, so the SELECT returns one row for each
        ' Parametro row, paired with the counter row.
        sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        ' The counter used is the SequenciadorGeral row whose Nm_Atributo is 'Cd_Pessoa', so
        ' identifiers drawn here come from the same sequence as any other statement that advances
        ' that row.
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        sql.AppendLine("COMMIT TRANSACTION")
        Return sql.ToString
    End Function
#End Region


#Region "Select"
#Region "_consultarSQLSelect"
    ''' <summary>
    ''' Each filter is skipped when empty: zero for the two numeric codes, and an empty or
    ''' whitespace-only string for the three text ones, because Trim is tested. A Nothing string
    ''' throws NullReferenceException at .Trim, so "" is the value meaning no filter. With no active
    ''' filter, every row is returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdProdutoTransportador As Integer = 0,
                                               Optional DsEan13 As String = "",
                                               Optional DsNCM As String = "",
                                               Optional NmProdutoTransportador As String = "",
                                               Optional NoTipo As Integer = 0) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoTransportador.Cd_ProdutoTransportador,")
        sql.AppendLine("       ProdutoTransportador.Ds_Ean13,")
        sql.AppendLine("       ProdutoTransportador.Ds_NCM,")
        sql.AppendLine("       ProdutoTransportador.Nm_ProdutoTransportador,")
        sql.AppendLine("       ProdutoTransportador.No_Tipo,")
        ' The CASE has no ELSE, so a No_Tipo outside 1 to 12 gives a NULL Ds_Tipo. Codes 2 and 3
        ' map to the same label, so Ds_Tipo alone does not tell them apart; No_Tipo is returned
        ' alongside it.
        sql.AppendLine("       Case When No_Tipo = 1 Then 'GRANEL SOLIDO'")
        sql.AppendLine("            When No_Tipo = 2 Then 'GRANEL LIQUIDO'")
        sql.AppendLine("            When No_Tipo = 3 Then 'GRANEL LIQUIDO'")
        sql.AppendLine("            When No_Tipo = 4 Then 'FRIGORIFICADA'")
        sql.AppendLine("            When No_Tipo = 5 Then 'CONTEINERIZADA'")
        sql.AppendLine("            When No_Tipo = 6 Then 'CARGA GERAL'")
        sql.AppendLine("            When No_Tipo = 7 Then 'NEOGRANEL'")
        sql.AppendLine("            When No_Tipo = 8 Then 'PERIGOSA GRANEL SOLIDO'")
        sql.AppendLine("            When No_Tipo = 9 Then 'PERIGOSA GRANEL LIQUIDO'")
        sql.AppendLine("            When No_Tipo = 10 Then 'PERIGOSA CARGA FRIGORIFICADA'")
        sql.AppendLine("            When No_Tipo = 11 Then 'PERIGOSA CARGA CONTEINERIZADA'")
        sql.AppendLine("            When No_Tipo = 12 Then 'PERIGOSA CARGA GERAL'")
        sql.AppendLine("       End As Ds_Tipo,")
        ' Computed over the table's stored columns, not the derived Ds_Tipo, so a change to any
        ' stored value normally changes No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoTransportador")

        Dim Where As Boolean
        If CdProdutoTransportador <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransportador.Cd_ProdutoTransportador=@CdProdutoTransportador")
        End If
        ' The text filters compare the upper-cased column with LIKE. No wildcards are added here,
        ' so a value bound without % matches only the whole text; binding 'CAR%' to
        ' @NmProdutoTransportador matches names whose upper-cased form begins with CAR.
        If DsEan13.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(ProdutoTransportador.Ds_Ean13) Like @DsEan13")
        End If
        If DsNCM.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(ProdutoTransportador.Ds_NCM) Like @DsNCM")
        End If
        If NmProdutoTransportador.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(ProdutoTransportador.Nm_ProdutoTransportador) Like @NmProdutoTransportador")
        End If
        If NoTipo <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransportador.No_Tipo=@NoTipo")
        End If
        Return sql.ToString
    End Function
#End Region

#Region "_obterSQLSelect"
    ''' <summary>
    ''' Same columns as _consultarSQLSelect, but only the key filter. The ByRef code is only read.
    ''' Zero drops the WHERE and returns the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdProdutoTransportador As Integer) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoTransportador.Cd_ProdutoTransportador,")
        sql.AppendLine("       ProdutoTransportador.Ds_Ean13,")
        sql.AppendLine("       ProdutoTransportador.Ds_NCM,")
        sql.AppendLine("       ProdutoTransportador.Nm_ProdutoTransportador,")
        sql.AppendLine("       ProdutoTransportador.No_Tipo,")
        sql.AppendLine("       Case When No_Tipo = 1 Then 'GRANEL SOLIDO'")
        sql.AppendLine("            When No_Tipo = 2 Then 'GRANEL LIQUIDO'")
        sql.AppendLine("            When No_Tipo = 3 Then 'GRANEL LIQUIDO'")
        sql.AppendLine("            When No_Tipo = 4 Then 'FRIGORIFICADA'")
        sql.AppendLine("            When No_Tipo = 5 Then 'CONTEINERIZADA'")
        sql.AppendLine("            When No_Tipo = 6 Then 'CARGA GERAL'")
        sql.AppendLine("            When No_Tipo = 7 Then 'NEOGRANEL'")
        sql.AppendLine("            When No_Tipo = 8 Then 'PERIGOSA GRANEL SOLIDO'")
        sql.AppendLine("            When No_Tipo = 9 Then 'PERIGOSA GRANEL LIQUIDO'")
        sql.AppendLine("            When No_Tipo = 10 Then 'PERIGOSA CARGA FRIGORIFICADA'")
        sql.AppendLine("            When No_Tipo = 11 Then 'PERIGOSA CARGA CONTEINERIZADA'")
        sql.AppendLine("            When No_Tipo = 12 Then 'PERIGOSA CARGA GERAL'")
        sql.AppendLine("       End As Ds_Tipo,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoTransportador")

        Dim Where As Boolean
        If CdProdutoTransportador <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransportador.Cd_ProdutoTransportador=@CdProdutoTransportador")
        End If
        Return sql.ToString
    End Function
#End Region

#Region "_existeSQLSelect"
    ''' <summary>
    ''' Returns the stored columns only, without Ds_Tipo or No_CheckSum; zero again means no filter
    ''' and therefore every row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdProdutoTransportador As Integer) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoTransportador.Cd_ProdutoTransportador,")
        sql.AppendLine("       ProdutoTransportador.Ds_Ean13,")
        sql.AppendLine("       ProdutoTransportador.Ds_NCM,")
        sql.AppendLine("       ProdutoTransportador.Nm_ProdutoTransportador,")
        sql.AppendLine("       ProdutoTransportador.No_Tipo")
        sql.AppendLine("FROM   ProdutoTransportador")

        Dim Where As Boolean
        If CdProdutoTransportador <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransportador.Cd_ProdutoTransportador=@CdProdutoTransportador")
        End If

        Return sql.ToString
    End Function
#End Region

#Region "_obterNoCheckSumSQLSelect"
    ''' <summary>
    ''' Returns only No_CheckSum, the same value the full selects report, so it can be compared
    ''' without reading the other columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdProdutoTransportador As Integer) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoTransportador")

        Dim Where As Boolean
        If CdProdutoTransportador <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransportador.Cd_ProdutoTransportador=@CdProdutoTransportador")
        End If

        Return sql.ToString
    End Function
#End Region
#End Region

#Region "Insert"

#Region "_consultarSQLInsert"
    ''' <summary>
    ''' Cd_ProdutoTransportador is written from the bound parameter, so the caller must supply the
    ''' key; this text does not draw it from the counter.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql = New StringBuilder
        sql.AppendLine("INSERT INTO ProdutoTransportador")
        sql.AppendLine("           (Cd_ProdutoTransportador")
        sql.AppendLine("           ,Ds_Ean13")
        sql.AppendLine("           ,Ds_NCM")
        sql.AppendLine("           ,Nm_ProdutoTransportador")
        sql.AppendLine("           ,No_Tipo)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ProdutoTransportador")
        sql.AppendLine("           ,@Ds_Ean13")
        sql.AppendLine("           ,@Ds_NCM")
        sql.AppendLine("           ,@Nm_ProdutoTransportador")
        sql.AppendLine("           ,@No_Tipo)")
        Return sql.ToString
    End Function
#End Region

#End Region

#Region "Update"

#Region "_consultarSQLUpdate"
    ''' <summary>
    ''' Sets every non-key column from parameters, so each must be bound even when its value is
    ''' unchanged; the key is only matched, never changed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql = New StringBuilder
        sql.AppendLine("Update ProdutoTransportador")
        sql.AppendLine("SET    Ds_Ean13 = @Ds_Ean13")
        sql.AppendLine("      ,Ds_NCM = @Ds_NCM")
        sql.AppendLine("      ,Nm_ProdutoTransportador = @Nm_ProdutoTransportador")
        sql.AppendLine("      ,No_Tipo = @No_Tipo")
        sql.AppendLine("WHERE  Cd_ProdutoTransportador = @Cd_ProdutoTransportador")
        Return sql.ToString
    End Function
#End Region

#End Region

#Region "Delete"
#Region "_consultarSQLDelete"
    ''' <summary>
    ''' Removes the row with the bound key; when no row matches, nothing is deleted and this text
    ''' raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql = New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ProdutoTransportador")
        sql.AppendLine("WHERE  Cd_ProdutoTransportador = @Cd_ProdutoTransportador")
        Return sql.ToString
    End Function
#End Region
#End Region

End Class
