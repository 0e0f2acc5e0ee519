' Builds SQL Server statement text for LogIntegracao, whose rows are keyed by the single column
' Id_Integracao. The select builders append the Id_Integracao filter only when the id is non-zero,
' so a zero id reads the whole table, and @IdIntegracao is bound only when the filter is present.
' Insert, update and delete always reference @Id_Integracao, with an underscore, alongside the
' other column parameters. Each method only returns text; executing it and binding parameters is
' left to the caller.
Imports BriviLio.Valor.Comum

Class LogIntegracaoDALSQL

#Region "Consultar"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New Text.StringBuilder
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional IdIntegracao As Int32 = Nothing) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogIntegracao.Ds_Chave,")
        sql.AppendLine("       LogIntegracao.Ds_Evento,")
        sql.AppendLine("       LogIntegracao.Hr_Sincronizacao,")
        sql.AppendLine("       LogIntegracao.Id_Integracao,")
        sql.AppendLine("       LogIntegracao.Nm_Tabela,")
        ' No_CheckSum hashes all columns of the row, so comparing it between two reads shows
        ' whether the row changed.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogIntegracao")
        Dim Diretiva As Boolean
        If IdIntegracao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogIntegracao.Id_Integracao=@IdIntegracao")
        End If
        Return sql.ToString
    End Function

#End Region

#Region "Consultar"
    ''' <summary>
    ''' Produces the same statement as _consultarSQLSelect, with the id required; it is passed ByRef
    ''' but only read, and 0 still drops the filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdIntegracao As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogIntegracao.Ds_Chave,")
        sql.AppendLine("       LogIntegracao.Ds_Evento,")
        sql.AppendLine("       LogIntegracao.Hr_Sincronizacao,")
        sql.AppendLine("       LogIntegracao.Id_Integracao,")
        sql.AppendLine("       LogIntegracao.Nm_Tabela,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogIntegracao")
        Dim Diretiva As Boolean
        If IdIntegracao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogIntegracao.Id_Integracao=@IdIntegracao")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but drops No_CheckSum, returning only the stored
    ''' columns.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdIntegracao As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogIntegracao.Ds_Chave,")
        sql.AppendLine("       LogIntegracao.Ds_Evento,")
        sql.AppendLine("       LogIntegracao.Hr_Sincronizacao,")
        sql.AppendLine("       LogIntegracao.Id_Integracao,")
        sql.AppendLine("       LogIntegracao.Nm_Tabela")
        sql.AppendLine("FROM   LogIntegracao")
        Dim Diretiva As Boolean
        If IdIntegracao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogIntegracao.Id_Integracao=@IdIntegracao")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns just the checksum column under the same filter, in the form the full selects
    ''' produce.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdIntegracao As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogIntegracao")
        Dim Diretiva As Boolean
        If IdIntegracao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogIntegracao.Id_Integracao=@IdIntegracao")
        End If
        Return sql.ToString
    End Function

#End Region

#Region "Inserir"
    ''' <summary>
    ''' Id_Integracao is supplied as a parameter, so the caller provides the key rather than this
    ''' statement generating it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("INSERT INTO LogIntegracao")
        sql.AppendLine("           (Ds_Chave")
        sql.AppendLine("           ,Ds_Evento")
        sql.AppendLine("           ,Hr_Sincronizacao")
        sql.AppendLine("           ,Id_Integracao")
        sql.AppendLine("           ,Nm_Tabela)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Ds_Chave")
        sql.AppendLine("           ,@Ds_Evento")
        sql.AppendLine("           ,@Hr_Sincronizacao")
        sql.AppendLine("           ,@Id_Integracao")
        sql.AppendLine("           ,@Nm_Tabela)")
        Return sql.ToString
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Id_Integracao appears only in WHERE, so this rewrites the other four columns of the row with
    ''' that id and never changes the id itself.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update LogIntegracao")
        sql.AppendLine("SET    Ds_Chave = @Ds_Chave")
        sql.AppendLine("      ,Ds_Evento = @Ds_Evento")
        sql.AppendLine("      ,Hr_Sincronizacao = @Hr_Sincronizacao")
        sql.AppendLine("      ,Nm_Tabela = @Nm_Tabela")
        sql.AppendLine("WHERE  Id_Integracao = @Id_Integracao")
        Return sql.ToString
    End Function
#End Region

#Region "Deletar"
    ''' <summary>
    ''' Removes the row or rows whose Id_Integracao equals the bound parameter; the text has no
    ''' optional filter.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LogIntegracao")
        sql.AppendLine("WHERE  Id_Integracao = @Id_Integracao")
        Return Sql.ToString
    End Function
#End Region

End Class
