' Builds, as plain strings, the SQL text run against the TipoDivergenciaCaixa table: filtered and
' keyed selects, insert, update, delete, and statements that store and later re-check a per-row
' checksum and a per-table row count. Each Shared method holds no state. It fills a fresh
' StringBuilder line by line and returns the text, and the caller binds the parameters. Selects
' use parameter names without underscores (@CdTipoDivergenciaCaixa), while the write and checksum
' statements use underscored names (@Cd_TipoDivergenciaCaixa), so callers must bind the name the
' chosen statement contains. The checksum statements come in pairs: one stores a value, and its
' validation counterpart subtracts a fresh computation from it.
Imports System.Text

Friend Class TipoDivergenciaCaixaDALSQL

#Region "CONSTANTES"
#End Region

#Region "VARIÁVEIS"
#End Region

#Region "MÉTODOS"

    'SELECT COM IDENTIFICADOR
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _SQL As New StringBuilder
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' An argument left at its default (0 or an empty string) adds no condition, so a row whose
    ''' code or natureza is 0 cannot be picked by value. With all defaults the query returns the
    ''' whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoDivergenciaCaixa As Int32 = 0, _
                                               Optional ByVal DsDivergenciaCaixa As String = "", _
                                               Optional ByVal NoNaturezaDivergencia As Integer = 0 _
                                               ) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Ds_DivergenciaCaixa,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.No_NaturezaDivergencia,")
        ' Maps the natureza number to a label. 1 gives the credit label, 2 gives the debit label,
        ' and any other value, including 0 or NULL, gives an empty string.
        _SQL.AppendLine("       Case No_NaturezaDivergencia When 1 Then 'TIPO LANÇAMENTO CREDITO' When 2 Then 'TIPO LANÇAMENTO DEBITO' Else '' End As Ds_NaturezaDivergencia,")
        ' The * covers every column of the row, including No_CheckSumPAF written by
        ' _selectUpDateCheckSumDeRegistroPAFSQL, so running that update can change this value too.
        ' The value equals what _obterNoCheckSumSQLSelect returns for the same code while the row
        ' is unchanged.
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")

        ' Records whether WHERE has been written. The first active filter emits WHERE and each
        ' later one emits And. Example: code 5, an empty description and natureza 2 yield WHERE,
        ' the code condition, And, then the natureza condition.
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        ' Only a non-empty description adds a condition, and it is an exact equality match with no
        ' wildcard.
        If DsDivergenciaCaixa <> [String].Empty Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDivergenciaCaixa.Ds_DivergenciaCaixa=@DsDivergenciaCaixa")
        End If

        If NoNaturezaDivergencia <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDivergenciaCaixa.No_NaturezaDivergencia=@NoNaturezaDivergencia")
        End If
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the same columns as _consultarSQLSelect but filters by code only. The ByRef argument
    ''' is only read. Passing 0 leaves out the WHERE clause, so the statement then returns every row
    ''' rather than none.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoDivergenciaCaixa As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Ds_DivergenciaCaixa,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.No_NaturezaDivergencia,")
        _SQL.AppendLine("       Case No_NaturezaDivergencia When 1 Then 'TIPO LANÇAMENTO CREDITO' When 2 Then 'TIPO LANÇAMENTO DEBITO' Else '' End As Ds_NaturezaDivergencia,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Lists only the four stored columns, without the computed label or checksum. A code of 0
    ''' drops the filter, so the statement then matches every row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoDivergenciaCaixa As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Ds_DivergenciaCaixa,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoDivergenciaCaixa.No_NaturezaDivergencia")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum, the same expression the other selects output as
    ''' No_CheckSum. A value read earlier can be compared with this one for the same code.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoDivergenciaCaixa As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        Return _SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("INSERT INTO TipoDivergenciaCaixa")
        _SQL.AppendLine("           (Cd_TipoDivergenciaCaixa")
        _SQL.AppendLine("           ,Ds_DivergenciaCaixa")
        _SQL.AppendLine("           ,Ic_Sincronizado")
        _SQL.AppendLine("           ,No_NaturezaDivergencia)")
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_TipoDivergenciaCaixa")
        _SQL.AppendLine("           ,@Ds_DivergenciaCaixa")
        _SQL.AppendLine("           ,@Ic_Sincronizado")
        _SQL.AppendLine("           ,@No_NaturezaDivergencia)")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' The key appears only in the WHERE clause, so this statement changes the other three columns
    ''' but never a row's code. An unknown code updates no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update TipoDivergenciaCaixa")
        _SQL.AppendLine("SET    Ds_DivergenciaCaixa = @Ds_DivergenciaCaixa")
        _SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _SQL.AppendLine("      ,No_NaturezaDivergencia = @No_NaturezaDivergencia")
        _SQL.AppendLine("WHERE  Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' After a delete, the row count stored by _selectUpDateCheckSumDeTabelaPAFSQL no longer
    ''' matches until that statement runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")
        _SQL.AppendLine("WHERE  Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal plus the description, sync flag and
    ''' natureza of one row. _selectValidarCheckSumDeRegistroPAFSQL returns 0 for that row only
    ''' while those three columns are unchanged since this ran.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update TipoDivergenciaCaixa")
        ' The literal is part of the checksum input, so the validation query must pass the same
        ' literal and the same columns in the same order for the values to match.
        _SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_DivergenciaCaixa")
        _SQL.AppendLine("      ,Ic_Sincronizado")
        _SQL.AppendLine("      ,No_NaturezaDivergencia)")
        _SQL.AppendLine("WHERE  Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' The value stored in No_CheckSum is the current row count of TipoDivergenciaCaixa. If
    ''' CheckSumTabela has no row with this Nm_Tabela, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("UPDATE CheckSumTabela")
        _SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoDivergenciaCaixa)")
        _SQL.AppendLine("WHERE  Nm_Tabela = 'TipoDivergenciaCaixa'")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. With 12 rows
    ''' now and 10 stored, the result is 2; 0 means the count is unchanged. The result is NULL when
    ''' CheckSumTabela has no row for this table.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _SQL.AppendLine("                             FROM   CheckSumTabela")
        _SQL.AppendLine("                            WHERE  Nm_Tabela = 'TipoDivergenciaCaixa') As Qt_DiferencaCheckSum")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Subtracts a fresh checksum, built over the same literal and columns, from the stored
    ''' No_ChecksumPAF. 0 means those columns are unchanged and NULL means no checksum was stored.
    ''' An unknown code returns no row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_DivergenciaCaixa")
        _SQL.AppendLine("      ,Ic_Sincronizado")
        _SQL.AppendLine("      ,No_NaturezaDivergencia)")
        _SQL.AppendLine("FROM   TipoDivergenciaCaixa")
        _SQL.AppendLine("WHERE  Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")
        Return _SQL.ToString
    End Function

#End Region

End Class
