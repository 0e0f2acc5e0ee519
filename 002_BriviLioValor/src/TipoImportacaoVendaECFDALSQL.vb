' Builds the SQL text for reading and writing the TipoImportacaoVendaECF table: a filtered select,
' keyed selects, a checksum-only select, insert, update and delete. Each Shared method fills a new
' StringBuilder, returns its text and keeps no state, and parameter binding is left to the caller.
' Selects use @CdTipoImportacaoVendaECF while writes use underscored names such as
' @Cd_TipoImportacaoVendaECF, so the bound name must match the statement used.
Imports System.Text

Friend Class TipoImportacaoVendaECFDALSQL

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
    ''' The one optional filter defaults to 0, which adds no condition, so the query then returns
    ''' every row with a whole-row BINARY_CHECKSUM(*) as No_CheckSum.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoImportacaoVendaECF As Int32 = 0 _
                                               ) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Nm_ImportacaoVendaECF,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoImportacaoVendaECF")

        ' The first active filter writes WHERE and any later one writes And. With only one filter
        ' here, the And branch is never reached.
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoImportacaoVendaECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Filters by code only, and the ByRef argument is only read. A code of 0 removes the WHERE
    ''' clause and returns all rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoImportacaoVendaECF As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Nm_ImportacaoVendaECF,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoImportacaoVendaECF")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoImportacaoVendaECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the stored columns without the checksum. The name column is Nm_ImportacaoVendaECF,
    ''' without the Tipo prefix the table and key carry, so readers of any of these results must use
    ''' that exact name.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoImportacaoVendaECF As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Ic_Sincronizado,")
        _SQL.AppendLine("       TipoImportacaoVendaECF.Nm_ImportacaoVendaECF")
        _SQL.AppendLine("FROM   TipoImportacaoVendaECF")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoImportacaoVendaECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum. It equals No_CheckSum from the other selects for the
    ''' same code while the row is unchanged, so the two can be compared.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoImportacaoVendaECF As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoImportacaoVendaECF")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoImportacaoVendaECF <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If

        Return _SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("INSERT INTO TipoImportacaoVendaECF")
        _SQL.AppendLine("           (Cd_TipoImportacaoVendaECF")
        _SQL.AppendLine("           ,Ic_Sincronizado")
        _SQL.AppendLine("           ,Nm_ImportacaoVendaECF)")
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_TipoImportacaoVendaECF")
        _SQL.AppendLine("           ,@Ic_Sincronizado")
        _SQL.AppendLine("           ,@Nm_ImportacaoVendaECF)")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' The code is only matched in WHERE, never set, so a row's code cannot change through this
    ''' statement. An unknown code updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update TipoImportacaoVendaECF")
        _SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        _SQL.AppendLine("      ,Nm_ImportacaoVendaECF = @Nm_ImportacaoVendaECF")
        _SQL.AppendLine("WHERE  Cd_TipoImportacaoVendaECF = @Cd_TipoImportacaoVendaECF")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the underscored key parameter. A code matching no row deletes nothing, without
    ''' raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   TipoImportacaoVendaECF")
        _SQL.AppendLine("WHERE  Cd_TipoImportacaoVendaECF = @Cd_TipoImportacaoVendaECF")
        Return _SQL.ToString
    End Function

#End Region

End Class
