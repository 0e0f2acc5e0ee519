' Builds SQL Server command text for the LogErros table and returns it for a caller to execute
' with the parameters each string names. The selects join LogErros to Cliente and ModuloSistema
' and add optional filters, while insert, update and delete address one row by @IdLogErros, and
' _consultarSQLSelectIdentificador gives the next key. _atualizarLogNoBancoBrivilioSQL chooses its
' statements from its arguments. It either stamps a Monitoramento date column or inserts an error
' row, then optionally deletes a client's errors for one module, writing ids into the text as
' literals.
Imports System.Text

Friend Class LogErrosDALSQL

    ''' <summary>
    ''' Returns the highest IdLogErros plus one, or 1 for an empty table; under NoLock, uncommitted
    ''' rows count too.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Select  IsNull(Max(IdLogErros),0) + 1")
        sbSql.AppendLine("FROM    LogErros With (NoLock)")

        Return sbSql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional IdLogErros As Integer = 0, Optional IdCliente As Integer = 0, Optional IdModuloSistema As Integer = 0, Optional NmCliente As String = "") As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogErros.IdLogErros,")
        sbSql.AppendLine("       LogErros.DsErro,")
        sbSql.AppendLine("       LogErros.HrLogErro,")
        sbSql.AppendLine("       LogErros.IdCliente,")
        sbSql.AppendLine("       LogErros.IdModuloSistema,")
        sbSql.AppendLine("       Cliente.NmCliente,")
        sbSql.AppendLine("       ModuloSistema.NmModuloSistema,")
        ' The inner joins drop any error row whose client or module row is missing. The checksum
        ' spans the joined columns, matching what _obterNoCheckSumSQLSelect computes for the same
        ' id.
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   LogErros With (NoLock)")
        sbSql.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = LogErros.IdCliente")
        sbSql.AppendLine("       INNER JOIN ModuloSistema With (NoLock) On ModuloSistema.IdModuloSistema = LogErros.IdModuloSistema")

        Dim bWhere As Boolean
        If IdLogErros <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogErros.IdLogErros=@IdLogErros")
        End If
        If IdCliente <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogErros.IdCliente=@IdCliente")
        End If
        If IdModuloSistema <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogErros.IdModuloSistema=@IdModuloSistema")
        End If
        If NmCliente <> String.Empty Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("Cliente.NmCliente=@NmCliente")
        End If
        Return sbSql.ToString

    End Function
    ''' <summary>
    ''' With IdLogErros 0, no WHERE is added and every joined row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdLogErros As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogErros.IdLogErros,")
        sbSql.AppendLine("       LogErros.DsErro,")
        sbSql.AppendLine("       LogErros.HrLogErro,")
        sbSql.AppendLine("       LogErros.IdCliente,")
        sbSql.AppendLine("       LogErros.IdModuloSistema,")
        sbSql.AppendLine("       Cliente.NmCliente,")
        sbSql.AppendLine("       ModuloSistema.NmModuloSistema,")
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   LogErros With (NoLock)")
        sbSql.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = LogErros.IdCliente")
        sbSql.AppendLine("       INNER JOIN ModuloSistema With (NoLock) On ModuloSistema.IdModuloSistema = LogErros.IdModuloSistema")

        Dim bWhere As Boolean
        If IdLogErros <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogErros.IdLogErros=@IdLogErros")
        End If


        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' Reads LogErros without joins, so it finds a row even when its client or module row is
    ''' absent.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdLogErros As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       LogErros.IdLogErros,")
        sbSql.AppendLine("       LogErros.DsErro,")
        sbSql.AppendLine("       LogErros.HrLogErro,")
        sbSql.AppendLine("       LogErros.IdCliente,")
        sbSql.AppendLine("       LogErros.IdModuloSistema")
        sbSql.AppendLine("FROM   LogErros With (NoLock)")

        Dim bWhere As Boolean
        If IdLogErros <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogErros.IdLogErros=@IdLogErros")
        End If


        Return sbSql.ToString
    End Function
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdLogErros As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   LogErros With (NoLock)")
        sbSql.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = LogErros.IdCliente")
        sbSql.AppendLine("       INNER JOIN ModuloSistema With (NoLock) On ModuloSistema.IdModuloSistema = LogErros.IdModuloSistema")

        Dim bWhere As Boolean
        If IdLogErros <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("LogErros.IdLogErros=@IdLogErros")
        End If


        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("INSERT INTO LogErros")
        sbSql.AppendLine("           (IdLogErros")
        sbSql.AppendLine("           ,DsErro")
        sbSql.AppendLine("           ,HrLogErro")
        sbSql.AppendLine("           ,IdCliente")
        sbSql.AppendLine("           ,IdModuloSistema)")
        sbSql.AppendLine("VALUES")
        sbSql.AppendLine("           (@IdLogErros")
        sbSql.AppendLine("           ,@DsErro")
        sbSql.AppendLine("           ,@HrLogErro")
        sbSql.AppendLine("           ,@IdCliente")
        sbSql.AppendLine("           ,@IdModuloSistema)")
        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Update LogErros")
        sbSql.AppendLine("SET    DsErro = @DsErro")
        sbSql.AppendLine("      ,HrLogErro = @HrLogErro")
        sbSql.AppendLine("      ,IdCliente = @IdCliente")
        sbSql.AppendLine("      ,IdModuloSistema = @IdModuloSistema")
        sbSql.AppendLine("WHERE  IdLogErros = @IdLogErros")
        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("DELETE ")
        sbSql.AppendLine("FROM   LogErros")
        sbSql.AppendLine("WHERE  IdLogErros = @IdLogErros")
        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' An empty pDsErro takes the success branch: modules 3 and 4 stamp DtUltimaSincronizacao, and
    ''' 5, 6, 8, 9 and 10 each stamp their own Monitoramento column with GETDATE(). Any other module
    ''' writes nothing there. A non-empty pDsErro inserts one LogErros row instead. IcResultado True
    ''' appends a delete, so module 7 with no error and IcResultado False returns an empty string.
    ''' </summary>
    Friend Shared Function _atualizarLogNoBancoBrivilioSQL(IdCliente As Integer, IdModuloSistema As Integer, IdLogErros As Integer, pDsErro As String, IcResultado As Boolean) As String
        Dim sbSql As New StringBuilder
        ' Compared with =, a Nothing pDsErro counts as empty and takes the success branch.
        If pDsErro = String.Empty Then
            If IdModuloSistema = 3 Or IdModuloSistema = 4 Then
                sbSql.AppendLine("UPDATE Monitoramento")
                sbSql.AppendLine("Set    DtUltimaSincronizacao = GETDATE()")
                ' Only @IdCliente must be bound in this branch; a client with no Monitoramento row
                ' is left unchanged.
                sbSql.AppendLine("WHERE  IdCliente = @IdCliente")
            ElseIf IdModuloSistema = 5 Then
                sbSql.AppendLine("UPDATE Monitoramento")
                sbSql.AppendLine("Set    DtUltimaExecucaoGAB = GETDATE()")
                sbSql.AppendLine("WHERE  IdCliente = @IdCliente")
            ElseIf IdModuloSistema = 6 Then
                sbSql.AppendLine("UPDATE Monitoramento")
                sbSql.AppendLine("Set    DtUltimBackupLocal = GETDATE()")
                sbSql.AppendLine("WHERE  IdCliente = @IdCliente")
            ElseIf IdModuloSistema = 8 Then
                sbSql.AppendLine("UPDATE Monitoramento")
                sbSql.AppendLine("Set    DtUltimoBackupEspelho1 = GETDATE()")
                sbSql.AppendLine("WHERE  IdCliente = @IdCliente")
            ElseIf IdModuloSistema = 9 Then
                sbSql.AppendLine("UPDATE Monitoramento")
                sbSql.AppendLine("Set    DtUltimoBackupEspelho2 = GETDATE()")
                sbSql.AppendLine("WHERE  IdCliente = @IdCliente")
            ElseIf IdModuloSistema = 10 Then
                sbSql.AppendLine("UPDATE Monitoramento")
                sbSql.AppendLine("Set    DtUltimoExecucaoAgente = GETDATE()")
                sbSql.AppendLine("WHERE  IdCliente = @IdCliente")
            End If
        ElseIf pDsErro <> String.Empty Then
            sbSql.AppendLine("INSERT INTO LogErros")
            sbSql.AppendLine("       (IdLogErros")
            sbSql.AppendLine("       ,IdCliente")
            sbSql.AppendLine("       ,IdModuloSistema")
            sbSql.AppendLine("       ,DsErro")
            sbSql.AppendLine("       ,HrLogErro)")
            sbSql.AppendLine("VALUES")
            ' The three ids are appended to the text as integer literals, so the batch text
            ' changes with each id. Only the error text goes through @pDsErro, and HrLogErro takes
            ' the server's GETDATE().
            sbSql.Append("        (").Append(IdLogErros)
            sbSql.AppendLine()
            sbSql.Append("         ,").Append(IdCliente)
            sbSql.AppendLine()
            sbSql.Append("        ,").Append(IdModuloSistema)
            sbSql.AppendLine()
            ' No line break follows @pDsErro, so it shares a line with GETDATE(); the leading
            ' comma keeps the VALUES list valid.
            sbSql.Append("        ,@pDsErro")
            sbSql.Append("        ,GETDATE())")
        End If

        ' The leading AppendLine keeps the DELETE from joining the end of the previous statement.
        ' After an insert it runs in the same batch, and because it matches the same module and
        ' client, it also removes the row just inserted.
        If IcResultado Then
            sbSql.AppendLine()
            sbSql.AppendLine("Delete From  LogErros")
            ' AppendLine ends the line before each number is appended. With module 5 and client
            ' 12, the text becomes "Where IdModuloSistema =", then "5      And IdCliente =", then
            ' "12", which is still one valid condition.
            sbSql.AppendLine("Where IdModuloSistema =").Append(IdModuloSistema)
            sbSql.AppendLine("      And IdCliente =").Append(IdCliente)
        End If

        Return sbSql.ToString
    End Function
End Class
