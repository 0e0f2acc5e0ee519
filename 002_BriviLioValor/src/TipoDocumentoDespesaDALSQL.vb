' Builds the SQL text for reading and writing the TipoDocumentoDespesa table: a filtered select,
' keyed selects, a checksum-only select, insert, update and delete. Each Shared method fills a
' fresh StringBuilder and returns its text, holding no state and leaving parameter binding to the
' caller. Selects use names without underscores (@CdTipoDocumentoDespesa, @IcUtilizadoEmFolha) and
' writes use underscored names, so the bound names must follow the statement chosen.
Imports System.Text

Friend Class TipoDocumentoDespesaDALSQL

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
    ''' The code uses 0 and the flag uses -1 as the value meaning "no filter", so the flag can still
    ''' be filtered on 0. Example: the defaults return the whole table, and code 0 with flag 1 gives
    ''' WHERE followed only by the flag condition.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoDocumentoDespesa As Int32 = 0, _
                                               Optional ByVal IcUtilizadoEmFolha As Int32 = -1 _
                                               ) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDocumentoDespesa.Cd_TipoDocumentoDespesa,")
        _SQL.AppendLine("       TipoDocumentoDespesa.Ic_UtilizadoEmFolha,")
        _SQL.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoDespesa")

        ' The first active filter writes WHERE, and any later one writes And before its own
        ' condition.
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoDespesa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoDespesa.Cd_TipoDocumentoDespesa=@CdTipoDocumentoDespesa")
        End If

        ' Because -1 is the sentinel here, passing 0 adds the condition and requires
        ' @IcUtilizadoEmFolha to be bound to 0.
        If IcUtilizadoEmFolha <> -1 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoDespesa.Ic_UtilizadoEmFolha=@IcUtilizadoEmFolha")
        End If
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Filters by code only, and the ByRef argument is only read. A code of 0 omits the WHERE
    ''' clause, so every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoDocumentoDespesa As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDocumentoDespesa.Cd_TipoDocumentoDespesa,")
        _SQL.AppendLine("       TipoDocumentoDespesa.Ic_UtilizadoEmFolha,")
        _SQL.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoDespesa")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoDespesa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoDespesa.Cd_TipoDocumentoDespesa=@CdTipoDocumentoDespesa")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the three stored columns without the checksum. As with the other keyed selects, a
    ''' code of 0 matches every row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoDocumentoDespesa As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       TipoDocumentoDespesa.Cd_TipoDocumentoDespesa,")
        _SQL.AppendLine("       TipoDocumentoDespesa.Ic_UtilizadoEmFolha,")
        _SQL.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa")
        _SQL.AppendLine("FROM   TipoDocumentoDespesa")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoDespesa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoDespesa.Cd_TipoDocumentoDespesa=@CdTipoDocumentoDespesa")
        End If

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over all columns. It equals the No_CheckSum read through the
    ''' other selects for the same code while that row is unchanged.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoDocumentoDespesa As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   TipoDocumentoDespesa")
        Dim _FoiPrimeiroWhere As Boolean
        If CdTipoDocumentoDespesa <> 0 Then
            If Not _FoiPrimeiroWhere Then
                _SQL.AppendLine("WHERE    ")
                _FoiPrimeiroWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("TipoDocumentoDespesa.Cd_TipoDocumentoDespesa=@CdTipoDocumentoDespesa")
        End If

        Return _SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("INSERT INTO TipoDocumentoDespesa")
        _SQL.AppendLine("           (Cd_TipoDocumentoDespesa")
        _SQL.AppendLine("           ,Ic_UtilizadoEmFolha")
        _SQL.AppendLine("           ,Nm_TipoDocumentoDespesa)")
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_TipoDocumentoDespesa")
        _SQL.AppendLine("           ,@Ic_UtilizadoEmFolha")
        _SQL.AppendLine("           ,@Nm_TipoDocumentoDespesa)")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Only the flag and name are set; the code appears only in WHERE, so it cannot be changed
    ''' here. An unknown code updates no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update TipoDocumentoDespesa")
        _SQL.AppendLine("SET    Ic_UtilizadoEmFolha = @Ic_UtilizadoEmFolha")
        _SQL.AppendLine("      ,Nm_TipoDocumentoDespesa = @Nm_TipoDocumentoDespesa")
        _SQL.AppendLine("WHERE  Cd_TipoDocumentoDespesa = @Cd_TipoDocumentoDespesa")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the underscored key parameter. A code that matches nothing deletes nothing,
    ''' without error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   TipoDocumentoDespesa")
        _SQL.AppendLine("WHERE  Cd_TipoDocumentoDespesa = @Cd_TipoDocumentoDespesa")
        Return _SQL.ToString
    End Function

#End Region

End Class
