' Builds the SQL text for reading, checking, inserting, updating and deleting rows of the
' AnexoTarefa table, with one shared function for each statement. Each function only returns text
' that contains named parameters such as @IdAnexoTarefa, so the caller must create the command,
' bind matching values and run it. The select builders add a WHERE condition only for each
' argument that differs from its default, and a flag decides whether that condition opens with
' WHERE or joins with And. The insert takes IdAnexoTarefa as an explicit value, and the next-key
' query yields a candidate for it. Conditional imports choose Npgsql or SqlClient according to the
' PostgreSQL compile symbol.
#If PostgreSQL Then
Imports Npgsql
#End If

Imports System.Text

#If Not PostgreSQL Then
Imports System.Data.SqlClient
#End If

Friend Class AnexoTarefaDALSQL


#Region " Métodos Auxiliares "

    ''' <summary>
    ''' Returns one more than the highest stored IdAnexoTarefa, and IsNull turns the Max of an empty
    ''' table into 0 so the first key is 1; for stored ids 1, 2 and 7 the result is 8.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder()

        sql.AppendLine("Select  IsNull(Max(IdAnexoTarefa),0) + 1")
        sql.AppendLine("FROM    AnexoTarefa")

        Return sql.ToString()


    End Function
#End Region


    ''' <summary>
    ''' Retorna o comando SQL usado para consulta na tabela AnexoTarefa.
    ''' </summary>
    ''' <param name="IdAnexoTarefa"></param>
    ''' <param name="IdTarefa"></param>
    ''' <param name="HrAnexoTarefaInicial"></param>
    ''' <param name="HrAnexoTarefaFinal"></param>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdAnexoTarefa As Integer = 0,
                                       Optional ByVal HrAnexoTarefaInicial As DateTime = Nothing, Optional ByVal HrAnexoTarefaFinal As DateTime = Nothing, Optional ByVal IdTarefa As Integer = 0) As String

        ' Optional arguments left at their defaults add no condition, because a zero id and a
        ' DateTime equal to Nothing (DateTime.MinValue) both count as absent; calling with no
        ' arguments therefore returns every row.
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AnexoTarefa.IdAnexoTarefa,")
        sql.AppendLine("       AnexoTarefa.ByArquivo,")
        sql.AppendLine("       AnexoTarefa.HrAnexoTarefa,")
        sql.AppendLine("       AnexoTarefa.IdTarefa,")
        sql.AppendLine("       AnexoTarefa.NmArquivo,")
        sql.AppendLine("       NULL As NmCliente,")
        ' BINARY_CHECKSUM(*) hashes the row's column values into No_CheckSum, and NmCliente is
        ' always emitted as a constant NULL column.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AnexoTarefa With (NoLock)")

        ' filtro starts False, so whichever condition comes first writes WHERE and every later one
        ' writes And; for example, IdAnexoTarefa=5 with IdTarefa=3 yields WHERE
        ' AnexoTarefa.IdAnexoTarefa=@IdAnexoTarefa And AnexoTarefa.IdTarefa=@IdTarefa.
        Dim filtro As Boolean

        If IdAnexoTarefa <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AnexoTarefa.IdAnexoTarefa=@IdAnexoTarefa")
        End If

        ' The time range is added only when both bounds are set, so a single bound adds no time
        ' condition at all; Between includes both endpoints.
        If HrAnexoTarefaInicial <> Nothing And HrAnexoTarefaFinal <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AnexoTarefa.HrAnexoTarefa Between @HrAnexoTarefaInicial AND @HrAnexoTarefaFinal")
        End If

        If IdTarefa <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AnexoTarefa.IdTarefa=@IdTarefa")
        End If


        Return sql.ToString()


    End Function

    ''' <summary>
    ''' Retorna o comando SQL usado para obter todos os registros na tabela AnexoTarefa.
    ''' </summary>
    ''' <param name="IdAnexoTarefa"></param>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _obterSQLSelect(ByRef IdAnexoTarefa As Integer) As String

        ' Returns the same columns as _consultarSQLSelect but filters only by id; IdAnexoTarefa is
        ' ByRef yet only read here, and a value of 0 leaves out the WHERE so every row is
        ' returned.
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AnexoTarefa.IdAnexoTarefa,")
        sql.AppendLine("       AnexoTarefa.ByArquivo,")
        sql.AppendLine("       AnexoTarefa.HrAnexoTarefa,")
        sql.AppendLine("       AnexoTarefa.IdTarefa,")
        sql.AppendLine("       AnexoTarefa.NmArquivo,")
        sql.AppendLine("       NULL As NmCliente,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AnexoTarefa With (NoLock)")

        Dim filtro As Boolean

        If IdAnexoTarefa <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AnexoTarefa.IdAnexoTarefa=@IdAnexoTarefa")
        End If

        Return sql.ToString()


    End Function


    ''' <summary>
    ''' Retorna a consulta SQL utilizada para obter os dados de Id(s) e 
    ''' No_CheckSum(Binary_CheckSum).
    ''' </summary>
    ''' <param name="IdAnexoTarefa"></param>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _existeSQLSelect(ByRef IdAnexoTarefa As Integer) As String

        ' Unlike the other selects, this one returns only the five stored columns, with no
        ' NmCliente or No_CheckSum.
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AnexoTarefa.IdAnexoTarefa,")
        sql.AppendLine("       AnexoTarefa.ByArquivo,")
        sql.AppendLine("       AnexoTarefa.HrAnexoTarefa,")
        sql.AppendLine("       AnexoTarefa.IdTarefa,")
        sql.AppendLine("       AnexoTarefa.NmArquivo")
        sql.AppendLine("FROM   AnexoTarefa With (NoLock)")

        Dim filtro As Boolean

        If IdAnexoTarefa <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AnexoTarefa.IdAnexoTarefa=@IdAnexoTarefa")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Retorna a consulta SQL utilizada para obter o No_CheckSum(Binary_CheckSum).
    ''' </summary>
    ''' <param name="IdAnexoTarefa"></param>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdAnexoTarefa As Integer) As String

        ' Returns only the row hash, so the current No_CheckSum for an id can be read without
        ' fetching ByArquivo or the other columns.
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AnexoTarefa With (NoLock)")

        Dim filtro As Boolean

        If IdAnexoTarefa <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AnexoTarefa.IdAnexoTarefa=@IdAnexoTarefa")
        End If

        Return sql.ToString()


    End Function

    ''' <summary>
    ''' Retorna o comando SQL usado para inclusão na tabela AnexoTarefa.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _consultarSQLInsert() As String

        ' The key is written explicitly rather than generated by the table, so all five
        ' parameters, including @IdAnexoTarefa, must be bound before execution.
        Dim sql As New StringBuilder()

        sql.AppendLine("INSERT INTO AnexoTarefa")
        sql.AppendLine("           (IdAnexoTarefa")
        sql.AppendLine("           ,ByArquivo")
        sql.AppendLine("           ,HrAnexoTarefa")
        sql.AppendLine("           ,IdTarefa")
        sql.AppendLine("           ,NmArquivo)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@IdAnexoTarefa")
        sql.AppendLine("           ,@ByArquivo")
        sql.AppendLine("           ,@HrAnexoTarefa")
        sql.AppendLine("           ,@IdTarefa")
        sql.AppendLine("           ,@NmArquivo)")


        Return sql.ToString()


    End Function

    ''' <summary>
    ''' Retorna o comando SQL usado para alteração na tabela AnexoTarefa.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Overwrites every non-key column and matches rows on the key, so all five parameters must
        ' be bound, while IdAnexoTarefa itself is never changed.
        Dim sql As New StringBuilder()
        sql.AppendLine("Update AnexoTarefa")
        sql.AppendLine("SET    ByArquivo = @ByArquivo")
        sql.AppendLine("      ,HrAnexoTarefa = @HrAnexoTarefa")
        sql.AppendLine("      ,IdTarefa = @IdTarefa")
        sql.AppendLine("      ,NmArquivo = @NmArquivo")
        sql.AppendLine("WHERE  IdAnexoTarefa = @IdAnexoTarefa")

        Return sql.ToString()


    End Function

    ''' <summary>
    ''' Retorna o comando SQL usado para exclusão na tabela AnexoTarefa.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Autogerado</remarks>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes the rows whose IdAnexoTarefa equals the bound parameter, which is the only value
        ' this statement needs.
        Dim sql As New StringBuilder()

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   AnexoTarefa")
        sql.AppendLine("WHERE  IdAnexoTarefa = @IdAnexoTarefa")


        Return sql.ToString()


    End Function

End Class
