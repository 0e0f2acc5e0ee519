' Builds SQL Server command texts for ParametroEDI, whose update and delete texts address rows by
' the pair IdAdministradoraCartao and NoEstabelecimento. The fuller selects join
' AdministradoraCartaoEDI, Cliente and LeiauteImportacaoEDI to add the administrator name, the
' client's NmApelido and the layout description. The existence check reads ParametroEDI alone.
' Optional filters are appended only for non-zero or non-empty arguments, and a boWhere flag makes
' the first one WHERE and the later ones And. _obterPastaArquivos gives a query for a folder path
' made of the administrator's root plus the row's complement.
Imports System.Text

Friend Class ParametroEDIDALSQL

#Region " Instrução SQL SELECT "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdAdministradoraCartao As Int32 = 0,
                                               Optional ByVal IdCliente As Int32 = 0,
                                               Optional ByVal NoEstabelecimento As Int32 = 0
                                               ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParametroEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       AdministradoraCartaoEDI.NmAdministradoraCartao,")
        SQL.AppendLine("       ParametroEDI.IdCliente,")
        SQL.AppendLine("       Cliente.NmApelido As NmCliente,")
        SQL.AppendLine("       ParametroEDI.NoEstabelecimento,")
        SQL.AppendLine("       ParametroEDI.DsComplementoCaminhoArquivosEDI,")
        SQL.AppendLine("       ParametroEDI.NoLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DsLeiauteImportacaoEDI,")
        ' _obterNoCheckSumSQLSelect repeats this same FROM with its joins, so both checksums are
        ' taken from the same source rows.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParametroEDI With (NoLock)")
        ' Inner joins drop any ParametroEDI row whose administrator, client or layout has no
        ' matching row. Such rows never show up in these selects, yet _existeSQLSelect, which has
        ' no joins, still finds them.
        SQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI With (NoLock) On AdministradoraCartaoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = ParametroEDI.IdCliente")
        SQL.AppendLine("       INNER JOIN LeiauteImportacaoEDI With (NoLock) On LeiauteImportacaoEDI.NoLeiauteImportacaoEDI = ParametroEDI.NoLeiauteImportacaoEDI")
        If IdAdministradoraCartao <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If IdCliente <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.IdCliente=@IdCliente")
        End If
        If NoEstabelecimento <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' It has the same columns and joins as _consultarSQLSelect but filters only on the two key
    ''' columns. With both at zero it returns every row. With both set it returns only rows carrying
    ''' that exact pair.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByVal IdAdministradoraCartao As Int32,
                                           ByVal NoEstabelecimento As Int32) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParametroEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       AdministradoraCartaoEDI.NmAdministradoraCartao,")
        SQL.AppendLine("       ParametroEDI.IdCliente,")
        SQL.AppendLine("       Cliente.NmApelido As NmCliente,")
        SQL.AppendLine("       ParametroEDI.NoEstabelecimento,")
        SQL.AppendLine("       ParametroEDI.DsComplementoCaminhoArquivosEDI,")
        SQL.AppendLine("       ParametroEDI.NoLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DsLeiauteImportacaoEDI,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParametroEDI With (NoLock)")
        SQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI With (NoLock) On AdministradoraCartaoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = ParametroEDI.IdCliente")
        SQL.AppendLine("       INNER JOIN LeiauteImportacaoEDI With (NoLock) On LeiauteImportacaoEDI.NoLeiauteImportacaoEDI = ParametroEDI.NoLeiauteImportacaoEDI")
        If IdAdministradoraCartao <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoEstabelecimento <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The arguments are ByRef but only read. The row is read without joins and without a checksum
    ''' column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdAdministradoraCartao As Int32,
                                           ByRef NoEstabelecimento As Int32) As String

        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParametroEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       ParametroEDI.IdCliente,")
        SQL.AppendLine("       ParametroEDI.NoEstabelecimento,")
        SQL.AppendLine("       ParametroEDI.DsComplementoCaminhoArquivosEDI,")
        SQL.AppendLine("       ParametroEDI.NoLeiauteImportacaoEDI")
        SQL.AppendLine("FROM   ParametroEDI With (NoLock)")
        If IdAdministradoraCartao <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoEstabelecimento <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' It filters on the same key pair and joins as _obterSQLSelect, so for the same arguments it
    ''' yields that select's No_CheckSum values alone.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByVal IdAdministradoraCartao As Int32,
                                                     ByVal NoEstabelecimento As Int32) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParametroEDI With (NoLock)")
        SQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI With (NoLock) On AdministradoraCartaoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = ParametroEDI.IdCliente")
        SQL.AppendLine("       INNER JOIN LeiauteImportacaoEDI With (NoLock) On LeiauteImportacaoEDI.NoLeiauteImportacaoEDI = ParametroEDI.NoLeiauteImportacaoEDI")
        If IdAdministradoraCartao <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoEstabelecimento <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL INSERT "

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ParametroEDI")
        SQL.AppendLine("           (DsComplementoCaminhoArquivosEDI")
        SQL.AppendLine("           ,IdAdministradoraCartao")
        SQL.AppendLine("           ,IdCliente")
        SQL.AppendLine("           ,NoEstabelecimento")
        SQL.AppendLine("           ,NoLeiauteImportacaoEDI)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@DsComplementoCaminhoArquivosEDI")
        SQL.AppendLine("           ,@IdAdministradoraCartao")
        SQL.AppendLine("           ,@IdCliente")
        SQL.AppendLine("           ,@NoEstabelecimento")
        SQL.AppendLine("           ,@NoLeiauteImportacaoEDI)")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL UPDATE "

    ''' <summary>
    ''' The two key columns appear only in the WHERE clause. This update can therefore change a
    ''' row's folder complement, client and layout, but never move the row to another administrator
    ''' or establishment. A key pair with no row changes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ParametroEDI")
        SQL.AppendLine("SET    DsComplementoCaminhoArquivosEDI = @DsComplementoCaminhoArquivosEDI")
        SQL.AppendLine("      ,IdCliente = @IdCliente")
        SQL.AppendLine("      ,NoLeiauteImportacaoEDI = @NoLeiauteImportacaoEDI")
        SQL.AppendLine("WHERE IdAdministradoraCartao = @IdAdministradoraCartao")
        SQL.AppendLine("      AND NoEstabelecimento = @NoEstabelecimento")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL DELETE "

    ''' <summary>
    ''' Both key parameters are always part of the condition here, unlike the selects, where a zero
    ''' argument drops a filter.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ParametroEDI")
        SQL.AppendLine("WHERE IdAdministradoraCartao = @IdAdministradoraCartao")
        SQL.AppendLine("      AND NoEstabelecimento = @NoEstabelecimento")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL de Apoio "

    ''' <summary>
    ''' Both filters are optional, so a blank name and a zero establishment return a path for every
    ''' parameter row. The VB string &lt;&gt; operator treats Nothing like an empty string, so a
    ''' Nothing name also skips its filter.
    ''' </summary>
    Friend Shared Function _obterPastaArquivos(ByVal NmAdministradoraCartao As String,
                                               ByVal NoEstabelecimento As Integer) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        ' The path is plain string concatenation, so any separator between root and complement
        ' must already be in the stored values. Under SQL Server's default null handling, a NULL
        ' in either column makes the result NULL. Unlike the other selects, this one has no NoLock
        ' hint and reads under normal locking.
        SQL.AppendLine("SELECT AdministradoraCartaoEDI.DsRaizCaminhoArquivosEDI + ParametroEDI.DsComplementoCaminhoArquivosEDI ")
        SQL.AppendLine("FROM   ParametroEDI")
        SQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        If NmAdministradoraCartao <> "" Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AdministradoraCartaoEDI.NmAdministradoraCartao=@NmAdministradoraCartao")
        End If
        If NoEstabelecimento <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return SQL.ToString

    End Function

#End Region

End Class
