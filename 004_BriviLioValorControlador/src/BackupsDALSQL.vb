' Builds SQL text for the Backups table joined to Dispositivo and Cliente, for finding a device id
' through Conexao, and for a save script that updates or inserts one backup configuration. Each
' Shared function returns a fresh string whose named parameters the caller binds before running
' it. The two selects add a WHERE clause only for filters with a non-empty or non-zero argument,
' and join several of them with And through a local Where flag.
Imports System.Text

Partial Friend Class BackupsDALSQL

    ''' <summary>
    ''' Searches backups by client name and device name. Either filter is left out when its argument
    ''' is empty or Nothing, so with both empty every backup is returned. Unlike the overload taking
    ''' ids, this one uses no NoLock hints.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal NmCliente As String = "", Optional ByVal NmDispositivo As String = "") As String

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
        ' The checksum spans every column of Backups, Dispositivo and Cliente in this FROM;
        ' _obterConfiguracaoBackupSQLSelect returns the same columns without it.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Backups")
        ' The inner joins drop any backup whose device or client row is missing.
        SQL.AppendLine("       INNER JOIN Dispositivo On Dispositivo.IdDispositivo = Backups.IdDispositivo")
        SQL.AppendLine("       INNER JOIN Cliente  On Cliente.IdCliente = Backups.IdCliente")

        ' Where starts False, so with both names given the tail reads WHERE Cliente.NmCliente Like
        ' @NmCliente And Dispositivo.NmDispositivo Like @NmDispositivo.
        Dim Where As Boolean


        If NmCliente <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Filters on Cliente.NmCliente, which is not in the select list. Like wildcards such
            ' as % must be part of the bound value.
            SQL.AppendLine("Cliente.NmCliente Like @NmCliente")
        End If

        If NmDispositivo <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Dispositivo.NmDispositivo Like @NmDispositivo")
        End If

        _consultarSQLSelect = SQL.ToString()

    End Function

    ''' <summary>
    ''' Monta SQL de consulga
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _obterConfiguracaoBackupSQLSelect(Optional ByVal IdBackup As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal IdDispositivo As Integer = 0, _
                                                    Optional ByVal NmDispositivo As String = "", Optional ByVal DsSerie As String = "") As String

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
        SQL.AppendLine("       Cliente.NoPortaHospedado")
        SQL.AppendLine("FROM   Backups")
        SQL.AppendLine("       INNER JOIN Dispositivo On Dispositivo.IdDispositivo = Backups.IdDispositivo")
        SQL.AppendLine("       INNER JOIN Cliente  On Cliente.IdCliente = Backups.IdCliente")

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

        If NmDispositivo <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("Dispositivo.NmDispositivo=@NmDispositivo")

        End If


        If DsSerie <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("Dispositivo.DsSerie=@DsSerie")

        End If

        _obterConfiguracaoBackupSQLSelect = SQL.ToString()

    End Function

    ''' <summary>
    ''' Monta SQL para localizar a Conexao
    ''' </summary>
    Friend Shared Function _consultarIdDispositivoSQL()

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("Select Dispositivo.IdDispositivo")
        SQL.AppendLine("From   Conexao")
        SQL.AppendLine("       INNER JOIN Dispositivo On Dispositivo.IdDispositivo = Conexao.IdDispositivo")
        SQL.AppendLine("Where  Conexao.NmDispositivo =@NmDispositivo")

        SQL.AppendLine("       And Conexao.DsSerieHD =@DsSerieHD")
        SQL.AppendLine("       And Dispositivo.IdCliente =@IdCliente")

        _consultarIdDispositivoSQL = SQL.ToString()

    End Function

#Region "SalvarBackup"

    ''' <summary>
    ''' Monta SQL de apoio
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarBackupSQL() As String

        Dim SQL As StringBuilder = New StringBuilder

        ' The batch holds two independent statements keyed on IdCliente, IdDispositivo and NmBD.
        ' When a row with that key exists, it is updated and the second test then finds it and
        ' skips the insert. On a first save the update is skipped and the insert runs, so the same
        ' text serves both cases.
        SQL.AppendLine("IF EXISTS (SELECT * FROM Backups WHERE IdCliente =  @IdCliente And IdDispositivo =@IdDispositivo And NmBD =@NmBD)")
        SQL.AppendLine("Update Backups")
        SQL.AppendLine("SET    DsCaminhoBackupEspelho1 = @DsCaminhoBackupEspelho1")
        SQL.AppendLine("      ,DsCaminhoBackupEspelho2 = @DsCaminhoBackupEspelho2")
        ' DsCaminhoBackupNuvem is written by neither the update nor the insert in this script.
        SQL.AppendLine("      ,DsCaminhoBackupLocal = @DsCaminhoBackupLocal")

        ' IdCliente, IdDispositivo and NmBD are set to the same values the WHERE matches, so the
        ' update leaves the key unchanged.
        SQL.AppendLine("      ,IdCliente = @IdCliente")

        SQL.AppendLine("      ,IdDispositivo = @IdDispositivo")
        SQL.AppendLine("      ,NmBD = @NmBD")
        SQL.AppendLine("      ,NmEstanciaBD = @NmEstanciaBD")

        SQL.AppendLine("      ,NoPlanoDeBackup = @NoPlanoDeBackup")
        SQL.AppendLine("       WHERE IdCliente =  @IdCliente And IdDispositivo =@IdDispositivo And NmBD =@NmBD")

        ' The insert test uses the same client, device and database name key as the update, so
        ' another NmBD on the same pair gets its own row.
        SQL.AppendLine("IF NOT EXISTS (SELECT * FROM Backups WHERE IdCliente =  @IdCliente And IdDispositivo =@IdDispositivo And NmBD =@NmBD)")
        SQL.AppendLine("INSERT INTO Backups")
        ' IdBackup is supplied by the caller, not generated here, and it is written only by the
        ' insert, never by the update.
        SQL.AppendLine("           (IdBackup")
        SQL.AppendLine("           ,DsCaminhoBackupEspelho1")
        SQL.AppendLine("           ,DsCaminhoBackupEspelho2")
        SQL.AppendLine("           ,DsCaminhoBackupLocal")

        SQL.AppendLine("           ,IdCliente")

        SQL.AppendLine("           ,IdDispositivo")
        SQL.AppendLine("           ,NmBD")
        SQL.AppendLine("           ,NmEstanciaBD")

        SQL.AppendLine("           ,NoPlanoDeBackup)")
        SQL.AppendLine("VALUES")
        ' The whole batch is sent as one command, so every parameter named in either branch,
        ' @IdBackup included, has to be bound on each run, even when only the update executes.
        SQL.AppendLine("           (@IdBackup")
        SQL.AppendLine("           ,@DsCaminhoBackupEspelho1")
        SQL.AppendLine("           ,@DsCaminhoBackupEspelho2")
        SQL.AppendLine("           ,@DsCaminhoBackupLocal")

        SQL.AppendLine("           ,@IdCliente")

        SQL.AppendLine("           ,@IdDispositivo")
        SQL.AppendLine("           ,@NmBD")
        SQL.AppendLine("           ,@NmEstanciaBD")

        SQL.AppendLine("           ,@NoPlanoDeBackup)")

        _consultarBackupSQL = SQL.ToString()

    End Function

#End Region

End Class
