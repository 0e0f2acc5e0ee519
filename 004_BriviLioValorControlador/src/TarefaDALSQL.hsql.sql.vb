' Builds the SQL text for the Tarefa table, covering the next-number query, the searches and
' single-row reads, and insert, update and delete. Searches on the two text columns compare the
' upper-cased column with Like against a caller-bound pattern. Ids and texts travel only as named
' parameters. The checksum-only select reads the same table as the row selects, so a stored
' checksum can be compared with a fresh one.
Imports System.Text
Friend Class TarefaDALSQL
    ''' <summary>
    ''' Yields the maximum plus one, or 1 on an empty table because IsNull maps the NULL maximum to
    ''' 0.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Select  IsNull(Max(IdTarefa),0) + 1")
        slSQL.AppendLine("FROM    Tarefa With (NoLock)")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdTarefa As Int32 = 0, Optional ByVal DsTarefa As String = "", Optional ByVal DsTituloTarefa As String = "") As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       Tarefa.IdTarefa,")
        slSQL.AppendLine("       Tarefa.DsTarefa,")
        slSQL.AppendLine("       Tarefa.DsTituloTarefa,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   Tarefa With (NoLock)")
        If IdTarefa <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("Tarefa.IdTarefa=@IdTarefa")
        End If
        ' Because of Trim, a string of spaces counts as blank and drops the filter. The arguments
        ' must be actual strings, since Trim is called on them directly.
        If DsTarefa.Trim <> "" Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so for a case-insensitive match the bound @DsTarefa
            ' pattern must be upper case and carry its own wildcards.
            slSQL.AppendLine("Upper(Tarefa.DsTarefa) Like @DsTarefa")
        End If
        If DsTituloTarefa.Trim <> "" Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("Upper(Tarefa.DsTituloTarefa) Like @DsTituloTarefa")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' The ByRef id is only compared with zero, and zero returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdTarefa As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       Tarefa.IdTarefa,")
        slSQL.AppendLine("       Tarefa.DsTarefa,")
        slSQL.AppendLine("       Tarefa.DsTituloTarefa,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   Tarefa With (NoLock)")
        If IdTarefa <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("Tarefa.IdTarefa=@IdTarefa")
        End If
        Return slSQL.ToString
    End Function
    Friend Shared Function _existeSQLSelect(ByRef IdTarefa As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       Tarefa.IdTarefa,")
        slSQL.AppendLine("       Tarefa.DsTarefa,")
        slSQL.AppendLine("       Tarefa.DsTituloTarefa")
        slSQL.AppendLine("FROM   Tarefa With (NoLock)")
        If IdTarefa <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("Tarefa.IdTarefa=@IdTarefa")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Reads the same table as _obterSQLSelect, so the checksum can be compared with the value read
    ''' earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdTarefa As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   Tarefa With (NoLock)")
        If IdTarefa <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("Tarefa.IdTarefa=@IdTarefa")
        End If
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("INSERT INTO Tarefa")
        slSQL.AppendLine("           (IdTarefa")
        slSQL.AppendLine("           ,DsTarefa")
        slSQL.AppendLine("           ,DsTituloTarefa)")
        slSQL.AppendLine("VALUES")
        slSQL.AppendLine("           (@IdTarefa")
        slSQL.AppendLine("           ,@DsTarefa")
        slSQL.AppendLine("           ,@DsTituloTarefa)")
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Both text columns are rewritten, and the id only selects the row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Update Tarefa")
        slSQL.AppendLine("SET    DsTarefa = @DsTarefa")
        slSQL.AppendLine("      ,DsTituloTarefa = @DsTituloTarefa")
        slSQL.AppendLine("WHERE  IdTarefa = @IdTarefa")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("DELETE ")
        slSQL.AppendLine("FROM   Tarefa")
        slSQL.AppendLine("WHERE  IdTarefa = @IdTarefa")
        Return slSQL.ToString
    End Function
End Class
