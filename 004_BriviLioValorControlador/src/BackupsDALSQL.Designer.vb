Imports System.Text

Partial Friend Class BackupsDALSQL

#Region " _consultarSQLSelect "


    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("Select IsNull(Max(IdBackup),0) + 1 ")
        SQL.AppendLine("From   Backups")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBackup"> </param>
    ''' <param name="IdCliente"> </param>
    ''' <param name="IdDispositivo"> </param>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLSelect(Optional ByVal IdBackup As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal IdDispositivo As Integer = 0) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Backups.IdBackup,")
        SQL.AppendLine("       Backups.DsCaminhoBackupEspelho1,")
        SQL.AppendLine("       Backups.DsCaminhoBackupEspelho2,")
        SQL.AppendLine("       Backups.DsCaminhoBackupLocal,")
        SQL.AppendLine("       Backups.DsCaminhoBackupNuvem,")

        SQL.AppendLine("       Backups.IdCliente,")

        SQL.AppendLine("       Backups.IdDispositivo,")
        SQL.AppendLine("       Backups.NmBD,")
        SQL.AppendLine("       Backups.NmEstanciaBD,")

        SQL.AppendLine("       Backups.NoPlanoDeBackup,")
        SQL.AppendLine("       Dispositivo.NmDispositivo,")
        SQL.AppendLine("       Dispositivo.DsSerie,")
        SQL.AppendLine("       Cliente.NmApelido,")
        SQL.AppendLine("       Cliente.NoPortaHospedado,")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Backups  With (NoLock)")
        SQL.AppendLine("       INNER JOIN Dispositivo  With (NoLock) On Dispositivo.IdDispositivo = Backups.IdDispositivo")
        SQL.AppendLine("       INNER JOIN Cliente   With (NoLock) On Cliente.IdCliente = Backups.IdCliente")

        Dim Where As Boolean

        If IdBackup <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Backups.IdBackup=@IdBackup")
        End If
        If IdCliente <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Backups.IdCliente=@IdCliente")
        End If
        If IdDispositivo <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Backups.IdDispositivo=@IdDispositivo")
        End If

        _consultarSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _obterSQLSelect "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBackup">Valor do campo IdBackup</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _obterSQLSelect(ByRef IdBackup As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Backups.IdBackup,")
        SQL.AppendLine("       Backups.DsCaminhoBackupEspelho1,")
        SQL.AppendLine("       Backups.DsCaminhoBackupEspelho2,")
        SQL.AppendLine("       Backups.DsCaminhoBackupLocal,")
        SQL.AppendLine("       Backups.DsCaminhoBackupNuvem,")

        SQL.AppendLine("       Backups.IdCliente,")

        SQL.AppendLine("       Backups.IdDispositivo,")
        SQL.AppendLine("       Backups.NmBD,")
        SQL.AppendLine("       Backups.NmEstanciaBD,")

        SQL.AppendLine("       Backups.NoPlanoDeBackup,")
        SQL.AppendLine("       Dispositivo.NmDispositivo,")
        SQL.AppendLine("       Dispositivo.DsSerie,")
        SQL.AppendLine("       Cliente.NmApelido,")
        SQL.AppendLine("       Cliente.NoPortaHospedado,")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Backups With (NoLock)")

        SQL.AppendLine("       INNER JOIN Dispositivo With (NoLock) On Dispositivo.IdDispositivo = Backups.IdDispositivo")
        SQL.AppendLine("       INNER JOIN Cliente  With (NoLock) On Cliente.IdCliente = Backups.IdCliente")

        Dim Where As Boolean

        If IdBackup <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Backups.IdBackup=@IdBackup")
        End If

        _obterSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _existeSQLSelect "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBackup">Valor do campo IdBackup</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _existeSQLSelect(ByRef IdBackup As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Backups.IdBackup,")
        SQL.AppendLine("       Backups.DsCaminhoBackupEspelho1,")
        SQL.AppendLine("       Backups.DsCaminhoBackupEspelho2,")
        SQL.AppendLine("       Backups.DsCaminhoBackupLocal,")
        SQL.AppendLine("       Backups.DsCaminhoBackupNuvem,")

        SQL.AppendLine("       Backups.IdCliente,")

        SQL.AppendLine("       Backups.IdDispositivo,")
        SQL.AppendLine("       Backups.NmBD,")
        SQL.AppendLine("       Backups.NmEstanciaBD,")

        SQL.AppendLine("       Backups.NoPlanoDeBackup")
        SQL.AppendLine("FROM   Backups  With (NoLock)")

        Dim Where As Boolean

        If IdBackup <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Backups.IdBackup=@IdBackup")
        End If

        _existeSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _obterNoCheckSumSQLSelect "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBackup">Valor do campo IdBackup</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _obterNoCheckSumSQLSelect(ByRef IdBackup As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Backups  With (NoLock)")

        SQL.AppendLine("       INNER JOIN Dispositivo  With (NoLock) On Dispositivo.IdDispositivo = Backups.IdDispositivo")
        SQL.AppendLine("       INNER JOIN Cliente   With (NoLock) On Cliente.IdCliente = Backups.IdCliente")

        Dim Where As Boolean

        If IdBackup <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Backups.IdBackup=@IdBackup")
        End If

        _obterNoCheckSumSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLInsert "

    ''' <summary>
    ''' Monta SQL de insert
    ''' </summary>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLInsert() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("INSERT INTO Backups")
        SQL.AppendLine("           (IdBackup")
        SQL.AppendLine("           ,DsCaminhoBackupEspelho1")
        SQL.AppendLine("           ,DsCaminhoBackupEspelho2")
        SQL.AppendLine("           ,DsCaminhoBackupLocal")
        SQL.AppendLine("           ,DsCaminhoBackupNuvem")

        SQL.AppendLine("           ,IdCliente")

        SQL.AppendLine("           ,IdDispositivo")
        SQL.AppendLine("           ,NmBD")
        SQL.AppendLine("           ,NmEstanciaBD")

        SQL.AppendLine("           ,NoPlanoDeBackup)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@IdBackup")
        SQL.AppendLine("           ,@DsCaminhoBackupEspelho1")
        SQL.AppendLine("           ,@DsCaminhoBackupEspelho2")
        SQL.AppendLine("           ,@DsCaminhoBackupLocal")
        SQL.AppendLine("           ,@DsCaminhoBackupNuvem")

        SQL.AppendLine("           ,@IdCliente")

        SQL.AppendLine("           ,@IdDispositivo")
        SQL.AppendLine("           ,@NmBD")
        SQL.AppendLine("           ,@NmEstanciaBD")

        SQL.AppendLine("           ,@NoPlanoDeBackup)")

        _consultarSQLInsert = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLUpdate "

    ''' <summary>
    ''' Monta SQL de update
    ''' </summary>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLUpdate() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("Update Backups")
        SQL.AppendLine("SET    DsCaminhoBackupEspelho1 = @DsCaminhoBackupEspelho1")
        SQL.AppendLine("      ,DsCaminhoBackupEspelho2 = @DsCaminhoBackupEspelho2")
        SQL.AppendLine("      ,DsCaminhoBackupLocal = @DsCaminhoBackupLocal")
        SQL.AppendLine("      ,DsCaminhoBackupNuvem = @DsCaminhoBackupNuvem")

        SQL.AppendLine("      ,IdCliente = @IdCliente")

        SQL.AppendLine("      ,IdDispositivo = @IdDispositivo")
        SQL.AppendLine("      ,NmBD = @NmBD")
        SQL.AppendLine("      ,NmEstanciaBD = @NmEstanciaBD")

        SQL.AppendLine("      ,NoPlanoDeBackup = @NoPlanoDeBackup")
        SQL.AppendLine("WHERE  IdBackup = @IdBackup")

        _consultarSQLUpdate = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLDelete "

    ''' <summary>
    ''' Monta SQL de delete
    ''' </summary>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLDelete() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Backups")
        SQL.AppendLine("WHERE  IdBackup = @IdBackup")

        _consultarSQLDelete = SQL.ToString()

    End Function

#End Region


End Class
