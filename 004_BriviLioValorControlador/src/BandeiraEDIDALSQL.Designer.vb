Imports System.Text

Partial Friend Class BandeiraEDIDALSQL

#Region " _consultarSQLSelect "


    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As StringBuilder = New StringBuilder


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBandeira"> </param>
    ''' <param name="NmBandeira"> </param>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdBandeira As Integer = 0, Optional ByVal NmBandeira As String = "") As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       bandeira.id_bandeira,")
        SQL.AppendLine("       bandeira.nm_bandeira,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   bandeira With (NoLock)")


        Dim Where As Boolean

        If IdBandeira <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("bandeira.id_bandeira=@IdBandeira")
        End If
        If NmBandeira.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(bandeira.nm_bandeira) Like @NmBandeira")
        End If

        _consultarSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _obterSQLSelect "

    Friend Shared Function _obterSQLSelect() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BandeiraEDI.IdBandeira,")
        SQL.AppendLine("       BandeiraEDI.NmBandeira,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   BandeiraEDI With (NoLock)")

        _obterSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _existeSQLSelect "

    Friend Shared Function _existeSQLSelect() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BandeiraEDI.IdBandeira,")
        SQL.AppendLine("       BandeiraEDI.NmBandeira")
        SQL.AppendLine("FROM   BandeiraEDI With (NoLock)")

        _existeSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _obterNoCheckSumSQLSelect "

    Friend Shared Function _obterNoCheckSumSQLSelect() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   BandeiraEDI With (NoLock)")


        _obterNoCheckSumSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLInsert "

    ''' <summary>
    ''' Monta SQL de insert
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("INSERT INTO BandeiraEDI")
        SQL.AppendLine("           (IdBandeira")
        SQL.AppendLine("           ,NmBandeira)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@IdBandeira")
        SQL.AppendLine("           ,@NmBandeira)")

        _consultarSQLInsert = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLUpdate "

    ''' <summary>
    ''' Monta SQL de update
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("Update BandeiraEDI")
        SQL.AppendLine("SET    IdBandeira = @IdBandeira")
        SQL.AppendLine("      ,NmBandeira = @NmBandeira")

        _consultarSQLUpdate = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLDelete "

    ''' <summary>
    ''' Monta SQL de delete
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   BandeiraEDI")


        _consultarSQLDelete = SQL.ToString()

    End Function

#End Region


End Class
