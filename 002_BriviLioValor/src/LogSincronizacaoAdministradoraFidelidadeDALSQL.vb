' Builds SQL Server command text for the LogSincronizacaoAdministradoraFidelidade table, where
' Id_SincronizacaoAdministradoraFidelidade is the only filter and the column that locates a row.
' The select builders add the Id predicate only for a nonzero argument and expect the parameter
' @IdSincronizacaoAdministradoraFidelidade. Insert, update and delete expect
' @Id_SincronizacaoAdministradoraFidelidade instead, so the caller binds different names for the
' two groups. Each method builds a fresh StringBuilder and touches no shared state.
Imports System.Text
Imports BriviLio.Valor.Comum

Friend Class LogSincronizacaoAdministradoraFidelidadeDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional IdSincronizacaoAdministradoraFidelidade As Integer = 0) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Ds_Chave,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Hr_Sincronizacao,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Nm_Tabela,")
        ' No_CheckSum is SQL Server's BINARY_CHECKSUM over all columns of each returned row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogSincronizacaoAdministradoraFidelidade")

        Dim temWhere As Boolean

        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for a given Id. The ByRef argument is only
    ''' read, and an Id of 0 returns the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Ds_Chave,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Hr_Sincronizacao,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Nm_Tabela,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogSincronizacaoAdministradoraFidelidade")

        Dim temWhere As Boolean

        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same Id filter but returns the four data columns only, with no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Ds_Chave,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Hr_Sincronizacao,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade,")
        sql.AppendLine("       LogSincronizacaoAdministradoraFidelidade.Nm_Tabela")
        sql.AppendLine("FROM   LogSincronizacaoAdministradoraFidelidade")

        Dim temWhere As Boolean

        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns just No_CheckSum for the row with the given Id. With an Id of 0 there is no WHERE,
    ''' so it returns one checksum for every row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogSincronizacaoAdministradoraFidelidade")

        Dim temWhere As Boolean


        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacaoAdministradoraFidelidade.Id_SincronizacaoAdministradoraFidelidade=@IdSincronizacaoAdministradoraFidelidade")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO LogSincronizacaoAdministradoraFidelidade")
        sql.AppendLine("           (Ds_Chave")
        sql.AppendLine("           ,Hr_Sincronizacao")
        sql.AppendLine("           ,Id_SincronizacaoAdministradoraFidelidade")
        sql.AppendLine("           ,Nm_Tabela)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Ds_Chave")
        sql.AppendLine("           ,@Hr_Sincronizacao")
        sql.AppendLine("           ,@Id_SincronizacaoAdministradoraFidelidade")
        sql.AppendLine("           ,@Nm_Tabela)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Rewrites Ds_Chave, Hr_Sincronizacao and Nm_Tabela in the row matching the Id. The Id itself
    ''' is never changed by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update LogSincronizacaoAdministradoraFidelidade")
        sql.AppendLine("SET    Ds_Chave = @Ds_Chave")
        sql.AppendLine("      ,Hr_Sincronizacao = @Hr_Sincronizacao")
        sql.AppendLine("      ,Nm_Tabela = @Nm_Tabela")
        sql.AppendLine("WHERE  Id_SincronizacaoAdministradoraFidelidade = @Id_SincronizacaoAdministradoraFidelidade")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by Id. Unlike the select builders there is no zero check, so the bound value is
    ''' matched exactly as given.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LogSincronizacaoAdministradoraFidelidade")
        sql.AppendLine("WHERE  Id_SincronizacaoAdministradoraFidelidade = @Id_SincronizacaoAdministradoraFidelidade")

        Return sql.ToString
    End Function

End Class
