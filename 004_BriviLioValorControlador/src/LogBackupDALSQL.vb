' Builds SQL Server command text for the LogBackup table and returns it as strings. A caller
' executes each string and binds the named parameters it uses; nothing here opens a connection or
' runs a query. The select builders join LogBackup to Backups and Cliente and add one condition
' per supplied filter, while insert, update and delete address a single row by @IdLogBackup.
' _consultarSQLSelectIdentificador yields the next key, which a caller passes as @IdLogBackup to
' an insert. The later builders serve a batch flow: listing rows whose IcFoiConferidoBackupNuvem
' is 0, summarising them per client, inserting by column position and deleting by @IdBackup.
Imports System.Text

Friend Class LogBackupDALSQL

    ''' <summary>
    ''' Returns the highest IdLogBackup plus one, or 1 for an empty table because IsNull turns the
    ''' empty Max into 0; with a maximum of 41 the result is 42. Under NoLock, rows from uncommitted
    ''' transactions are counted too.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Select  IsNull(Max(IdLogBackup),0) + 1")
        sbSql.AppendLine("FROM    LogBackup With (NoLock)")

        Return sbSql.ToString
    End Function

    ''' <summary>
    ''' An argument left at its default adds no condition, so both the query text and the set of
    ''' parameters the caller must bind depend on which arguments were given.
    ''' IcFoiConferidoBackupNuvem defaults to -1 so that 0 can be requested as a real filter, while
    ''' the integer ids use 0 as "not given", so id 0 cannot be searched for.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional IdLogBackup As Integer = 0, Optional DsHashMD5 As String = "", Optional IcFoiConferidoBackupNuvem As Integer = -1, Optional IdBackup As Integer = 0, Optional NmApelido As String = "", Optional IdCliente As Integer = 0) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogBackup.IdLogBackup,")
        sbSql.AppendLine("       LogBackup.DsHashMD5,")
        sbSql.AppendLine("       LogBackup.HrBackupCliente,")
        sbSql.AppendLine("       LogBackup.HrBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IcFoiConferidoBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IdBackup,")
        sbSql.AppendLine("       LogBackup.NoSequenciaBackup,")
        sbSql.AppendLine("       Backups.DsCaminhoBackupNuvem,")
        sbSql.AppendLine("       Backups.NmBD,")
        sbSql.AppendLine("       Cliente.IdCliente,")
        sbSql.AppendLine("       Cliente.NmApelido,")
        sbSql.AppendLine("       Cliente.NoPortaHospedado,")
        ' BINARY_CHECKSUM(*) spans every column of the joined row, so it changes when any of them
        ' changes, collisions aside. _obterNoCheckSumSQLSelect repeats this FROM clause so the two
        ' values are comparable for one IdLogBackup.
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   LogBackup With (NoLock)")
        sbSql.AppendLine("       INNER JOIN Backups  With (NoLock) On Backups.IdBackup = LogBackup.IdBackup")
        sbSql.AppendLine("       INNER JOIN Cliente  With (NoLock) On Cliente.IdCliente = Backups.IdCliente ")

        ' bWhere records whether WHERE has been written: the first active filter emits WHERE and
        ' each later one emits And. With IdBackup 5 and NmApelido given, the tail reads WHERE
        ' LogBackup.IdBackup=@IdBackup And Cliente.NmApelido=@NmApelido.
        Dim bWhere As Boolean
        ' Comparing an Integer with Nothing compares it with 0, so this filter applies only to a
        ' non-zero id.
        If IdLogBackup <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogBackup.IdLogBackup=@IdLogBackup")
        End If
        ' Trim is called on DsHashMD5, so it must not be Nothing; a blank or whitespace-only value
        ' adds no filter.
        If DsHashMD5.Trim <> "" Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            ' Only the column is upper-cased; the pattern, including any wildcards, comes wholly
            ' from the bound @DsHashMD5 value.
            sbSql.AppendLine("Upper(LogBackup.DsHashMD5) Like @DsHashMD5")
        End If
        If IcFoiConferidoBackupNuvem <> -1 Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogBackup.IcFoiConferidoBackupNuvem=@IcFoiConferidoBackupNuvem")
        End If
        If IdBackup <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogBackup.IdBackup=@IdBackup")
        End If
        If IdCliente <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("Cliente.IdCliente=@IdCliente")
        End If
        ' Visual Basic's <> treats Nothing as equal to an empty string, so a Nothing NmApelido
        ' also adds no filter. This match is exact, unlike the Like used for the hash.
        If NmApelido <> String.Empty Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("Cliente.NmApelido=@NmApelido")
        End If
        Return sbSql.ToString

    End Function
    ''' <summary>
    ''' Uses the same select list and joins as _consultarSQLSelect but filters only by id. When
    ''' IdLogBackup is 0, no WHERE is written and every joined row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdLogBackup As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogBackup.IdLogBackup,")
        sbSql.AppendLine("       LogBackup.DsHashMD5,")
        sbSql.AppendLine("       LogBackup.HrBackupCliente,")
        sbSql.AppendLine("       LogBackup.HrBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IcFoiConferidoBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IdBackup,")
        sbSql.AppendLine("       LogBackup.NoSequenciaBackup,")
        sbSql.AppendLine("       Backups.DsCaminhoBackupNuvem,")
        sbSql.AppendLine("       Backups.NmBD,")
        sbSql.AppendLine("       Cliente.IdCliente,")
        sbSql.AppendLine("       Cliente.NmApelido,")
        sbSql.AppendLine("       Cliente.NoPortaHospedado,")
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   LogBackup With (NoLock)")
        sbSql.AppendLine("       INNER JOIN Backups With (NoLock) On Backups.IdBackup = LogBackup.IdBackup")
        sbSql.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = Backups.IdCliente ")

        Dim bWhere As Boolean
        If IdLogBackup <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogBackup.IdLogBackup=@IdLogBackup")
        End If


        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' Reads LogBackup without joins, so a row whose IdBackup has no Backups match is still found;
    ''' a non-empty result shows the id exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdLogBackup As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogBackup.IdLogBackup,")
        sbSql.AppendLine("       LogBackup.DsHashMD5,")
        sbSql.AppendLine("       LogBackup.HrBackupCliente,")
        sbSql.AppendLine("       LogBackup.HrBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IcFoiConferidoBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IdBackup,")
        sbSql.AppendLine("       LogBackup.NoSequenciaBackup")
        sbSql.AppendLine("FROM   LogBackup With (NoLock)")

        Dim bWhere As Boolean
        If IdLogBackup <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogBackup.IdLogBackup=@IdLogBackup")
        End If


        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' Returns only the checksum, over the same joined columns as _consultarSQLSelect, for
    ''' comparison with a No_CheckSum read earlier. An id of 0 yields one checksum per joined row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdLogBackup As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   LogBackup With (NoLock)")
        sbSql.AppendLine("       INNER JOIN Backups  With (NoLock) On Backups.IdBackup = LogBackup.IdBackup")
        sbSql.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = Backups.IdCliente ")

        Dim bWhere As Boolean
        If IdLogBackup <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogBackup.IdLogBackup=@IdLogBackup")
        End If


        Return sbSql.ToString
    End Function

    ''' <summary>
    ''' Names every column, so values bind by parameter name. The statement does not generate the
    ''' key; the caller supplies it, and _consultarSQLSelectIdentificador yields the next value for
    ''' it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("INSERT INTO LogBackup")
        sbSql.AppendLine("           (IdLogBackup")
        sbSql.AppendLine("           ,DsHashMD5")
        sbSql.AppendLine("           ,HrBackupCliente")
        sbSql.AppendLine("           ,HrBackupNuvem")
        sbSql.AppendLine("           ,IcFoiConferidoBackupNuvem")
        sbSql.AppendLine("           ,IdBackup")
        sbSql.AppendLine("           ,NoSequenciaBackup)")
        sbSql.AppendLine("VALUES")
        sbSql.AppendLine("           (@IdLogBackup")
        sbSql.AppendLine("           ,@DsHashMD5")
        sbSql.AppendLine("           ,@HrBackupCliente")
        sbSql.AppendLine("           ,@HrBackupNuvem")
        sbSql.AppendLine("           ,@IcFoiConferidoBackupNuvem")
        sbSql.AppendLine("           ,@IdBackup")
        sbSql.AppendLine("           ,@NoSequenciaBackup)")
        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Update LogBackup")
        sbSql.AppendLine("SET    DsHashMD5 = @DsHashMD5")
        sbSql.AppendLine("      ,HrBackupCliente = @HrBackupCliente")
        sbSql.AppendLine("      ,HrBackupNuvem = @HrBackupNuvem")
        sbSql.AppendLine("      ,IcFoiConferidoBackupNuvem = @IcFoiConferidoBackupNuvem")
        sbSql.AppendLine("      ,IdBackup = @IdBackup")
        sbSql.AppendLine("      ,NoSequenciaBackup = @NoSequenciaBackup")
        sbSql.AppendLine("WHERE  IdLogBackup = @IdLogBackup")
        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("DELETE ")
        sbSql.AppendLine("FROM   LogBackup")
        sbSql.AppendLine("WHERE  IdLogBackup = @IdLogBackup")
        Return sbSql.ToString
    End Function

    ''' <summary>
    ''' Lists each LogBackup row with IcFoiConferidoBackupNuvem 0 together with its Backups and
    ''' Cliente columns. Rows are ordered by IdCliente so that each client's rows come together.
    ''' Unlike the builders above, it uses no NoLock hint and takes no parameters.
    ''' </summary>
    Friend Shared Function _consultarLogBackupSQLSelect() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogBackup.IdLogBackup,")
        sbSql.AppendLine("       LogBackup.DsHashMD5,")
        sbSql.AppendLine("       LogBackup.HrBackupCliente,")
        sbSql.AppendLine("       LogBackup.HrBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IcFoiConferidoBackupNuvem,")
        sbSql.AppendLine("       LogBackup.IdBackup,")
        sbSql.AppendLine("       LogBackup.NoSequenciaBackup,")
        sbSql.AppendLine("       Backups.DsCaminhoBackupNuvem,")
        sbSql.AppendLine("       Backups.NmBD,")
        sbSql.AppendLine("       Cliente.IdCliente,")
        sbSql.AppendLine("       Cliente.NmApelido,")
        sbSql.AppendLine("       Cliente.NoPortaHospedado")
        sbSql.AppendLine("FROM   LogBackup")
        sbSql.AppendLine("       INNER JOIN Backups On Backups.IdBackup = LogBackup.IdBackup")
        sbSql.AppendLine("       INNER JOIN Cliente On Cliente.IdCliente = Backups.IdCliente ")
        sbSql.AppendLine("Where  IcFoiConferidoBackupNuvem = 0")
        sbSql.AppendLine("Order By Cliente.IdCliente")
        Return sbSql.ToString
    End Function

    ''' <summary>
    ''' No column list is given, so the seven values fill the table's columns by position in this
    ''' order: IdLogBackup, IdBackup, NoSequenciaBackup, HrBackupNuvem, HrBackupCliente, DsHashMD5,
    ''' IcFoiConferidoBackupNuvem. This holds only while the target table has exactly those columns
    ''' in that order, which differs from the order listed in _consultarSQLInsert.
    ''' </summary>
    Friend Shared Function _inserirLogBackupNoBancoBrivilioSQL() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Insert Into LogBackup")
        sbSql.AppendLine("VALUES")
        sbSql.AppendLine("    (@IdLogBackup")
        sbSql.AppendLine("    ,@IdBackup")
        sbSql.AppendLine("    ,@NoSequenciaBackup")
        sbSql.AppendLine("    ,@HrBackupNuvem")
        sbSql.AppendLine("    ,@HrBackupCliente")
        sbSql.AppendLine("    ,@DsHashMD5")
        sbSql.AppendLine("    ,@IcFoiConferidoBackupNuvem)")

        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' Collapses unchecked rows to one per IdCliente and DsCaminhoBackupNuvem pair, keeping the
    ''' earliest HrBackupCliente. Rows at 08:00 and 10:00 for client 7 under one path give a single
    ''' row with 08:00, and a client with two paths gives two rows.
    ''' </summary>
    Friend Shared Function _consultarClienteLogBackupSQL() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       Min(LogBackup.HrBackupCliente) As HrBackupCliente,")
        sbSql.AppendLine("       Cliente.IdCliente,")
        sbSql.AppendLine("       Backups.DsCaminhoBackupNuvem")
        sbSql.AppendLine("FROM   LogBackup")
        sbSql.AppendLine("       INNER JOIN Backups On Backups.IdBackup = LogBackup.IdBackup")
        sbSql.AppendLine("       INNER JOIN Cliente On Cliente.IdCliente = Backups.IdCliente")
        sbSql.AppendLine("Where  IcFoiConferidoBackupNuvem = 0")
        sbSql.AppendLine("Group By Cliente.IdCliente,")
        sbSql.AppendLine("          DsCaminhoBackupNuvem")
        sbSql.AppendLine("Order By Cliente.IdCliente")

        Return sbSql.ToString
    End Function
    Friend Shared Function _excluirLogBackupAntigosSQL(IdCliente As Integer)
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Delete From  LogBackup")
        sbSql.AppendLine("Where  IdBackup =@IdBackup")
        sbSql.AppendLine("       And DATEDIFF(DAY,HrBackupCliente,GetDate()) >= 1")
        Return sbSql.ToString
    End Function
    Friend Shared Function _excluirLogBackupSQL(IdCliente As Integer)
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Delete From  LogBackup")
        sbSql.AppendLine("Where  IdBackup =@IdBackup")
        Return sbSql.ToString
    End Function
End Class
