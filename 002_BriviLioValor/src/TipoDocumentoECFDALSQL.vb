' Builds the SQL text used against the TipoDocumentoECF table: filtered and keyed selects, insert,
' update, delete, and checksum statements kept in CheckSumTabela and in the row itself. Each
' Shared method is stateless. It fills a fresh StringBuilder line by line and returns the text,
' and the caller binds the parameters. Selects bind @CdTipoDocumentoECF while writes bind
' @Cd_TipoDocumentoECF, so the name must match the statement chosen. The table-level pair works in
' order: the update stores the current row count, and the validation later subtracts that stored
' count from a fresh one.
Imports System.Text

Friend Class TipoDocumentoECFDALSQL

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
    ''' A code of 0, the default, adds no filter and returns all rows, each with BINARY_CHECKSUM(*)
    ''' over every column as No_CheckSum.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoDocumentoECF As Int32 = 0 _
                                               ) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDocumentoECF.Cd_TipoDocumentoECF,")
        _SQL.AppendLine("       TipoDocumentoECF.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoDocumentoECF.Nm_TipoDocumentoECF,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoECF")

        ' With a single filter this flag only ever leads to WHERE. The And branch matters only if
        ' another filter is added after this one.
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoECF.Cd_TipoDocumentoECF=@CdTipoDocumentoECF")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Filters by code only, and the ByRef argument is only read. Passing 0 drops the WHERE clause,
    ''' so the result is every row rather than none.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoDocumentoECF As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDocumentoECF.Cd_TipoDocumentoECF,")
        _SQL.AppendLine("       TipoDocumentoECF.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoDocumentoECF.Nm_TipoDocumentoECF,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoECF")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoECF.Cd_TipoDocumentoECF=@CdTipoDocumentoECF")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the three stored columns without the checksum column. A code of 0 again matches
    ''' every row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoDocumentoECF As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDocumentoECF.Cd_TipoDocumentoECF,")
        _SQL.AppendLine("       TipoDocumentoECF.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoDocumentoECF.Nm_TipoDocumentoECF")
        _SQL.AppendLine("FROM   TipoDocumentoECF")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoECF.Cd_TipoDocumentoECF=@CdTipoDocumentoECF")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum. For the same code it equals the No_CheckSum read
    ''' through _consultarSQLSelect or _obterSQLSelect while the row is unchanged.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoDocumentoECF As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoECF")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoECF.Cd_TipoDocumentoECF=@CdTipoDocumentoECF")
        End If

        Return _SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("INSERT INTO TipoDocumentoECF")
        _SQL.AppendLine("           (Cd_TipoDocumentoECF")
        _SQL.AppendLine("           ,Ic_Sincronizado")
        _SQL.AppendLine("           ,Nm_TipoDocumentoECF)")
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_TipoDocumentoECF")
        _SQL.AppendLine("           ,@Ic_Sincronizado")
        _SQL.AppendLine("           ,@Nm_TipoDocumentoECF)")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Only the sync flag and name are set. The code appears only in WHERE, so it cannot change
    ''' here, and an unknown code updates no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update TipoDocumentoECF")
        _SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        _SQL.AppendLine("      ,Nm_TipoDocumentoECF = @Nm_TipoDocumentoECF")
        _SQL.AppendLine("WHERE  Cd_TipoDocumentoECF = @Cd_TipoDocumentoECF")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Deleting rows changes the row count, so the value stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL stops matching until it runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   TipoDocumentoECF")
        _SQL.AppendLine("WHERE  Cd_TipoDocumentoECF = @Cd_TipoDocumentoECF")
        Return _SQL.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update TipoDocumentoECF")
        _SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        _SQL.AppendLine("      ,Nm_TipoDocumentoECF")
        _SQL.AppendLine("WHERE  Cd_TipoDocumentoECF = @Cd_TipoDocumentoECF")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' The value stored in No_CheckSum is the row count of TipoDocumentoECF. If CheckSumTabela
    ''' lacks a row with this Nm_Tabela, no row is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("UPDATE CheckSumTabela")
        _SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoDocumentoECF)")
        _SQL.AppendLine("WHERE  Nm_Tabela = 'TipoDocumentoECF'")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count as Qt_DiferencaCheckSum. With 8 rows now
    ''' and 8 stored it gives 0, with 9 rows it gives 1, and it gives NULL if CheckSumTabela has no
    ''' row for this table.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _SQL.AppendLine("                             FROM   CheckSumTabela")
        _SQL.AppendLine("                            WHERE  Nm_Tabela = 'TipoDocumentoECF') As Qt_DiferencaCheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoECF")
        Return _SQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        _SQL.AppendLine("      ,Nm_TipoDocumentoECF")
        _SQL.AppendLine("WHERE  Cd_TipoDocumentoECF = @Cd_TipoDocumentoECF")
        Return _SQL.ToString
    End Function

#End Region

End Class
