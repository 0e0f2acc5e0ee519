' Builds the SQL text for the TarefaBD table, whose rows tie a task to a BD row through IdBD and
' carry a statement as text in DsTarefaBD. Two batch builders queue switch tasks. Each first
' deletes pending tasks of types 1 and 2 for clients bound to @NoInterface, then purges old
' concluded ones, then inserts one row per BD of the matching clients, with ids derived from the
' table's maximum. A separate update marks all pending tasks of one BD as concluded and stamps
' DtConclusao, the date the purge measures from. The remaining builders use the same
' zero-means-no-filter selects, checksum selects and parameterised insert, update and delete as
' the other table classes.
Imports System.Text
Friend Class TarefaBDDALSQL
    Friend Shared Function _colocarClienteParaEmitirNFCeOffLineSQL(ByVal QtMinutoOffLine As Int32) As String
        Dim slSQL As New StringBuilder
        ' Drops every pending switch task of either kind (1 offline, 2 online) on databases of
        ' clients with the interface bound to @NoInterface. After the insert, each BD row of that
        ' interface is left with only the one pending switch task this batch queues.
        slSQL.AppendLine("DELETE")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("WHERE  NoTipoTarefa In (1,2)")
        slSQL.AppendLine("       And (IcConcluido = 0)")
        ' The subquery ignores NoSituacao. A client whose NoSituacao is not 1 loses its pending
        ' switch tasks here but gets none from the INSERT below.
        slSQL.AppendLine("       And IdBD In (SELECT BD.IdBD FROM BD INNER JOIN Cliente ON Cliente.IdCliente = BD.IdCliente WHERE Cliente.NoInterface = @NoInterface)")
        slSQL.AppendLine("")
        ' Purges type 1 and 2 tasks of every interface whose DtConclusao lies more than 30 day
        ' boundaries back. Pending rows have a NULL DtConclusao, so DATEDIFF yields NULL, the
        ' comparison fails, and they stay.
        slSQL.AppendLine("DELETE")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("WHERE  NoTipoTarefa In (1,2)")
        slSQL.AppendLine("       And DATEDIFF(DAY,DtConclusao,GetDate()) > 30")
        slSQL.AppendLine("")
        slSQL.AppendLine("--ColocarClienteParaEmitirNFCeOffLine")
        slSQL.AppendLine("INSERT INTO TarefaBD (IdTarefaBD,DsTarefaBD,DsTituloTarefaBD,IcConcluido,DtConclusao,IdBD,NoTipoTarefa)")
        ' The maximum is read after the deletes, and the first new id is that maximum plus two.
        ' With a maximum of 100 the subquery gives 101, so three new rows numbered 1 to 3 get 102,
        ' 103 and 104. ROW_NUMBER stays distinct even when one client owns several BD rows.
        slSQL.AppendLine("SELECT (ROW_NUMBER() Over(Order By Cliente.IdCliente)) +  (Select IsNULL(Max(IdTarefaBD),0) + 1 From TarefaBD),")
        ' For example, QtMinutoOffLine = 30 stores 'UPDATE COMPUTADOR SET DT_MAXIMAENVIONFEOFFLINE
        ' = DATEADD(MINUTE,30,GETDATE())'. GETDATE inside the literal is not evaluated by this
        ' batch; it is evaluated only when the stored statement runs. Append leaves the line open,
        ' and the AppendLine below ends it.
        slSQL.Append("       'UPDATE COMPUTADOR SET DT_MAXIMAENVIONFEOFFLINE = DATEADD(MINUTE,").Append(QtMinutoOffLine).Append(",GETDATE())' As DsTarefaBD,")
        slSQL.AppendLine("")
        slSQL.AppendLine("	   'COLOCAR CLIENTE PARA EMITIR NFCE OFFLINE' As DsTituloTarefaBD,")
        slSQL.AppendLine("	   0 As IcConcluido,")
        slSQL.AppendLine("	   NULL As DtConclusao,")
        slSQL.AppendLine("       BD.IdBD,")
        slSQL.AppendLine("	   1 As NoTipoTarefa --ColocarClienteParaEmitirNFCeOffLine")
        slSQL.AppendLine("FROM   Cliente ")
        slSQL.AppendLine("       INNER JOIN BD ON BD.IdCliente = Cliente.IdCliente ")
        ' Only clients with NoSituacao = 1 receive tasks, one for each of their BD rows.
        slSQL.AppendLine("WHERE  Cliente.NoSituacao = 1")
        slSQL.AppendLine("       AND Cliente.NoInterface = @NoInterface --1 =Posto, 2=POSTO GARAGEM, 3=FAZENDA, 4=TRANSPORTADORA, 5=CONVENIÊNCIA")
        slSQL.AppendLine("")
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Follows the same three steps as the offline batch but takes no minute value. The queued
    ''' statement sets DT_MAXIMAENVIONFEOFFLINE to NULL, and the row is typed 2. Because the first
    ''' DELETE covers both types, queuing this drops a still-pending offline task for the interface,
    ''' and the offline batch does the same to this one.
    ''' </summary>
    Friend Shared Function _colocarClienteParaEmitirNFCeOnLineSQL() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("DELETE")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("WHERE  NoTipoTarefa In (1,2)")
        slSQL.AppendLine("       And (IcConcluido = 0)")
        slSQL.AppendLine("       And IdBD In (SELECT BD.IdBD FROM BD INNER JOIN Cliente ON Cliente.IdCliente = BD.IdCliente WHERE Cliente.NoInterface = @NoInterface)")
        slSQL.AppendLine("")
        slSQL.AppendLine("DELETE")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("WHERE  NoTipoTarefa In (1,2)")
        slSQL.AppendLine("       And DATEDIFF(DAY,DtConclusao,GetDate()) > 30")
        slSQL.AppendLine("")
        slSQL.AppendLine("--ColocarClienteParaEmitirNFCeOffLine")
        slSQL.AppendLine("INSERT INTO TarefaBD (IdTarefaBD,DsTarefaBD,DsTituloTarefaBD,IcConcluido,DtConclusao,IdBD,NoTipoTarefa)")
        slSQL.AppendLine("Select (ROW_NUMBER() Over(Order By Cliente.IdCliente)) +  (Select IsNULL(Max(IdTarefaBD),0) + 1 From TarefaBD),")
        slSQL.AppendLine("       'UPDATE COMPUTADOR SET DT_MAXIMAENVIONFEOFFLINE = NULL' As DsTarefaBD,")
        slSQL.AppendLine("	   'COLOCAR CLIENTE PARA EMITIR NFCE ONLINE' As DsTituloTarefaBD,")
        slSQL.AppendLine("	   0 As IcConcluido,")
        slSQL.AppendLine("	   NULL As DtConclusao,")
        slSQL.AppendLine("       BD.IdBD,")
        slSQL.AppendLine("	   2 As NoTipoTarefa --ColocarClienteParaEmitirNFCeOnLine")
        slSQL.AppendLine("From   Cliente ")
        slSQL.AppendLine("       INNER JOIN BD ON BD.IdCliente = Cliente.IdCliente ")
        slSQL.AppendLine("Where  Cliente.NoSituacao = 1")
        slSQL.AppendLine("       AND Cliente.NoInterface = @NoInterface --1 =Posto, 2=POSTO GARAGEM, 3=FAZENDA, 4=TRANSPORTADORA, 5=CONVENIÊNCIA")
        slSQL.AppendLine("")
        Return slSQL.ToString
    End Function
    Friend Shared Function _atualizaTarefaBDComoConcluidoSQL() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("UPDATE TarefaBD")
        slSQL.AppendLine("SET    IcConcluido = 1")
        slSQL.AppendLine("      ,DtConclusao = GetDate()")
        slSQL.AppendLine("WHERE  IdBD = @IdBD")
        slSQL.AppendLine("       And (IcConcluido = 0)")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Select  IsNull(Max(IdTarefaBD),0) + 1")
        slSQL.AppendLine("FROM    TarefaBD")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdTarefaBD As Int32 = 0, Optional ByVal DtConclusao As Date = Nothing, Optional ByVal IcConcluido As Int32 = -1, Optional IdBD As Int32 = 0, Optional IdCliente As Int32 = 0) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TarefaBD.IdTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DsTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DsTituloTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DtConclusao,")
        slSQL.AppendLine("       TarefaBD.IcConcluido,")
        slSQL.AppendLine("       TarefaBD.IdBD,")
        slSQL.AppendLine("       TarefaBD.NoTipoTarefa,")
        slSQL.AppendLine("       Cliente.NmApelido,")
        ' With the joins below, BINARY_CHECKSUM(*) also spans the BD and Cliente columns, so a
        ' change in either row changes the value.
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TarefaBD")
        ' The inner joins drop any task whose BD or Cliente row is missing, and they let NmApelido
        ' and the IdCliente filter reach Cliente through BD.
        slSQL.AppendLine("       INNER JOIN BD On BD.IdBD = TarefaBD.IdBD")
        slSQL.AppendLine("       INNER JOIN Cliente On Cliente.IdCliente = BD.IdCliente")
        If IdTarefaBD <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.IdTarefaBD=@IdTarefaBD")
        End If
        ' A Date left at Nothing holds Date.MinValue, which is the value tested here.
        If DtConclusao <> Nothing Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.DtConclusao=@DtConclusao")
        End If
        If IcConcluido <> -1 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.IcConcluido=@IcConcluido")
        End If
        If IdBD <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.IdBD=@IdBD")
        End If
        If IdCliente <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("Cliente.IdCliente=@IdCliente")
        End If
        Return slSQL.ToString
    End Function
    Friend Shared Function _obterSQLSelect(ByRef IdTarefaBD As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TarefaBD.IdTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DsTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DsTituloTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DtConclusao,")
        slSQL.AppendLine("       TarefaBD.IcConcluido,")
        slSQL.AppendLine("       TarefaBD.IdBD,")
        slSQL.AppendLine("       TarefaBD.NoTipoTarefa,")
        slSQL.AppendLine("       Cliente.NmApelido,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("       INNER JOIN BD On BD.IdBD = TarefaBD.IdBD")
        slSQL.AppendLine("       INNER JOIN Cliente On Cliente.IdCliente = BD.IdCliente")
        If IdTarefaBD <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.IdTarefaBD=@IdTarefaBD")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Unlike _obterSQLSelect, this reads TarefaBD alone, so it finds a task even when its BD or
    ''' Cliente row is missing.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdTarefaBD As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TarefaBD.IdTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DsTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DsTituloTarefaBD,")
        slSQL.AppendLine("       TarefaBD.DtConclusao,")
        slSQL.AppendLine("       TarefaBD.IcConcluido,")
        slSQL.AppendLine("       TarefaBD.IdBD,")
        slSQL.AppendLine("       TarefaBD.NoTipoTarefa")
        slSQL.AppendLine("FROM   TarefaBD")
        If IdTarefaBD <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.IdTarefaBD=@IdTarefaBD")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Uses the same joins as _obterSQLSelect, so both checksums span the same columns for one id.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdTarefaBD As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("       INNER JOIN BD On BD.IdBD = TarefaBD.IdBD")
        slSQL.AppendLine("       INNER JOIN Cliente On Cliente.IdCliente = BD.IdCliente")
        If IdTarefaBD <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TarefaBD.IdTarefaBD=@IdTarefaBD")
        End If
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("INSERT INTO TarefaBD")
        slSQL.AppendLine("           (IdTarefaBD")
        slSQL.AppendLine("           ,DsTarefaBD")
        slSQL.AppendLine("           ,DsTituloTarefaBD")
        slSQL.AppendLine("           ,DtConclusao")
        slSQL.AppendLine("           ,IcConcluido")
        slSQL.AppendLine("           ,IdBD")
        slSQL.AppendLine("           ,NoTipoTarefa)")
        slSQL.AppendLine("VALUES")
        slSQL.AppendLine("           (@IdTarefaBD")
        slSQL.AppendLine("           ,@DsTarefaBD")
        slSQL.AppendLine("           ,@DsTituloTarefaBD")
        slSQL.AppendLine("           ,@DtConclusao")
        slSQL.AppendLine("           ,@IcConcluido")
        slSQL.AppendLine("           ,@IdBD")
        slSQL.AppendLine("           ,@NoTipoTarefa)")
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Every column except the key is overwritten, IdBD included, so the caller must bind all seven
    ''' parameters and not only the changed ones.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Update TarefaBD")
        slSQL.AppendLine("SET    DsTarefaBD = @DsTarefaBD")
        slSQL.AppendLine("      ,DsTituloTarefaBD = @DsTituloTarefaBD")
        slSQL.AppendLine("      ,DtConclusao = @DtConclusao")
        slSQL.AppendLine("      ,IcConcluido = @IcConcluido")
        slSQL.AppendLine("      ,IdBD = @IdBD")
        slSQL.AppendLine("      ,NoTipoTarefa =@NoTipoTarefa")
        slSQL.AppendLine("WHERE  IdTarefaBD = @IdTarefaBD")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("DELETE ")
        slSQL.AppendLine("FROM   TarefaBD")
        slSQL.AppendLine("WHERE  IdTarefaBD = @IdTarefaBD")
        Return slSQL.ToString
    End Function
End Class
