' Builds SQL Server command text for the Cliente table, with every value passed as a named
' parameter that the caller binds. The next free IdCliente comes from Max plus one. The select
' builders add one WHERE condition per filter given and decode NoSituacao and NoInterface into
' text columns. Insert, update and delete address one row by IdCliente. Nothing is kept between
' calls, so the builders can be called in any order, and every text here names the key parameter
' @IdCliente.
Imports System.Text

Friend Class ClienteDALSQL

#Region " Métodos Internos "

    ''' <summary>
    ''' Returns one value, the largest IdCliente plus one. An empty table gives 1, because IsNull
    ''' turns the NULL from Max into 0; a maximum of 120 gives 121.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Select  IsNull(Max(IdCliente),0) + 1")
        sSQL.AppendLine("FROM    Cliente")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional IdCliente As Int32 = 0,
                                         Optional CdCnpjOucCpf As String = "",
                                         Optional NmApelido As String = "",
                                         Optional NmCliente As String = "",
                                         Optional NoSituacao As Int32 = -1) As String
        Dim sSQL As New StringBuilder
        ' Stays False until the first condition writes WHERE; every later condition then begins
        ' with And.
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       Cliente.IdCliente,")
        sSQL.AppendLine("       Cliente.CdCnpjOucCpf,")
        sSQL.AppendLine("       Cliente.DsEmailBackupNuvem,")
        sSQL.AppendLine("       Cliente.DsIPServidorHospedado,")
        sSQL.AppendLine("       Cliente.DsTelefone,")
        sSQL.AppendLine("       Cliente.NmApelido,")
        sSQL.AppendLine("       Cliente.NmCliente,")
        sSQL.AppendLine("       Cliente.NoPortaHospedado,")
        sSQL.AppendLine("       Cliente.NoSituacao,")
        ' Maps 0 to INATIVO and 1 to ATIVO. Any other NoSituacao, or a NULL one, has no When
        ' branch and so gives a NULL DsSituacao.
        sSQL.AppendLine("       Case Cliente.NoSituacao When 0 Then 'INATIVO'")
        sSQL.AppendLine("                               When 1 Then 'ATIVO'")
        sSQL.AppendLine("       End As DsSituacao,")
        sSQL.AppendLine("       Cliente.NoInterface,")
        ' Only codes 1 through 5 get a label; any other NoInterface, such as 0 or 6, yields NULL
        ' in DsInterface.
        sSQL.AppendLine("       Case Cliente.NoInterface When 1 Then 'POSTO'")
        sSQL.AppendLine("                                When 2 Then 'POSTO GARAGEM'")
        sSQL.AppendLine("                                When 3 Then 'FAZENDA'")
        sSQL.AppendLine("                                When 4 Then 'TRANSPORTADORA'")
        sSQL.AppendLine("                                When 5 Then 'FastFood'")
        sSQL.AppendLine("       End As DsInterface,")
        ' Folds all columns of the Cliente row into one integer, which changes for most edits to
        ' the row, although different data can collide on the same value.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' Reads without shared locks, so changes from other transactions that are not yet
        ' committed may be seen.
        sSQL.AppendLine("FROM   Cliente With (NoLock)")

        ' Verificar IdCliente
        If IdCliente <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cliente.IdCliente=@IdCliente")
        End If

        ' Verificar CdCnpjOucCpf
        If CdCnpjOucCpf.Trim <> "" Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            ' Upper applies only to the column, so the caller's value decides both case and
            ' wildcards. For example, '123%' matches any CdCnpjOucCpf that starts with 123.
            sSQL.AppendLine("Upper(Cliente.CdCnpjOucCpf) Like @CdCnpjOucCpf")
        End If

        ' Verificar NmApelido
        If NmApelido.Trim <> "" Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Upper(Cliente.NmApelido) Like @NmApelido")
        End If

        ' Verificar NmCliente
        If NmCliente.Trim <> "" Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Upper(Cliente.NmCliente) Like @NmCliente")
        End If

        ' Verificar Situação
        If NoSituacao <> -1 Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cliente.NoSituacao=@NoSituacao")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns and decoded labels as the list query, limited to one IdCliente.
    ''' Passing 0 omits the WHERE and returns every client; the ByRef argument is never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdCliente As Int32) As String
        Dim sSQL As New StringBuilder
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       Cliente.IdCliente,")
        sSQL.AppendLine("       Cliente.CdCnpjOucCpf,")
        sSQL.AppendLine("       Cliente.DsEmailBackupNuvem,")
        sSQL.AppendLine("       Cliente.DsIPServidorHospedado,")
        sSQL.AppendLine("       Cliente.DsTelefone,")
        sSQL.AppendLine("       Cliente.NmApelido,")
        sSQL.AppendLine("       Cliente.NmCliente,")
        sSQL.AppendLine("       Cliente.NoPortaHospedado,")
        sSQL.AppendLine("       Cliente.NoSituacao,")
        sSQL.AppendLine("       Case Cliente.NoSituacao When 0 Then 'INATIVO'")
        sSQL.AppendLine("                               When 1 Then 'ATIVO'")
        sSQL.AppendLine("       End As DsSituacao,")
        sSQL.AppendLine("       Cliente.NoInterface,")
        sSQL.AppendLine("       Case Cliente.NoInterface When 1 Then 'POSTO'")
        sSQL.AppendLine("                                When 2 Then 'POSTO GARAGEM'")
        sSQL.AppendLine("                                When 3 Then 'FAZENDA'")
        sSQL.AppendLine("                                When 4 Then 'TRANSPORTADORA'")
        sSQL.AppendLine("                                When 5 Then 'FastFood'")
        sSQL.AppendLine("       End As DsInterface,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   Cliente With (NoLock)")

        ' Verificar IdCliente
        If IdCliente <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cliente.IdCliente=@IdCliente")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Selects the stored Cliente columns by key, without the decoded labels or the checksum. It
    ''' uses the same rule that 0 means no filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdCliente As Int32) As String
        Dim sSQL As New StringBuilder
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       Cliente.IdCliente,")
        sSQL.AppendLine("       Cliente.CdCnpjOucCpf,")
        sSQL.AppendLine("       Cliente.DsEmailBackupNuvem,")
        sSQL.AppendLine("       Cliente.DsIPServidorHospedado,")
        sSQL.AppendLine("       Cliente.DsTelefone,")
        sSQL.AppendLine("       Cliente.NmApelido,")
        sSQL.AppendLine("       Cliente.NmCliente,")
        sSQL.AppendLine("       Cliente.NoPortaHospedado,")
        sSQL.AppendLine("       Cliente.NoSituacao,")
        sSQL.AppendLine("       Cliente.NoInterface")
        sSQL.AppendLine("FROM   Cliente With (NoLock)")

        ' Verificar IdCliente
        If IdCliente <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cliente.IdCliente=@IdCliente")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Selects only No_CheckSum for the given IdCliente, one value per matching row; 0 returns a
    ''' checksum for every row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdCliente As Int32) As String
        Dim sSQL As New StringBuilder
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   Cliente With (NoLock)")

        ' Verificar IdCliente
        If IdCliente <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cliente.IdCliente=@IdCliente")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Inserts one client with an explicit IdCliente, and all ten parameters must be bound.
    ''' NoSituacao and NoInterface are stored as their numeric codes; the text labels exist only in
    ''' the select queries.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("INSERT INTO Cliente")
        sSQL.AppendLine("           (IdCliente")
        sSQL.AppendLine("           ,CdCnpjOucCpf")
        sSQL.AppendLine("           ,DsEmailBackupNuvem")
        sSQL.AppendLine("           ,DsIPServidorHospedado")
        sSQL.AppendLine("           ,DsTelefone")
        sSQL.AppendLine("           ,NmApelido")
        sSQL.AppendLine("           ,NmCliente")
        sSQL.AppendLine("           ,NoPortaHospedado")
        sSQL.AppendLine("           ,NoSituacao")
        sSQL.AppendLine("           ,NoInterface)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@IdCliente")
        sSQL.AppendLine("           ,@CdCnpjOucCpf")
        sSQL.AppendLine("           ,@DsEmailBackupNuvem")
        sSQL.AppendLine("           ,@DsIPServidorHospedado")
        sSQL.AppendLine("           ,@DsTelefone")
        sSQL.AppendLine("           ,@NmApelido")
        sSQL.AppendLine("           ,@NmCliente")
        sSQL.AppendLine("           ,@NoPortaHospedado")
        sSQL.AppendLine("           ,@NoSituacao")
        sSQL.AppendLine("           ,@NoInterface)")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Update Cliente")
        sSQL.AppendLine("SET    CdCnpjOucCpf = @CdCnpjOucCpf")
        sSQL.AppendLine("      ,DsEmailBackupNuvem = @DsEmailBackupNuvem")
        sSQL.AppendLine("      ,DsIPServidorHospedado = @DsIPServidorHospedado")
        sSQL.AppendLine("      ,DsTelefone = @DsTelefone")
        sSQL.AppendLine("      ,NmApelido = @NmApelido")
        sSQL.AppendLine("      ,NmCliente = @NmCliente")
        sSQL.AppendLine("      ,NoPortaHospedado = @NoPortaHospedado")
        sSQL.AppendLine("      ,NoSituacao = @NoSituacao")
        sSQL.AppendLine("      ,NoInterface = @NoInterface")
        sSQL.AppendLine("WHERE  IdCliente = @IdCliente")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   Cliente")
        sSQL.AppendLine("WHERE  IdCliente = @IdCliente")

        Return sSQL.ToString

    End Function

#End Region

End Class
