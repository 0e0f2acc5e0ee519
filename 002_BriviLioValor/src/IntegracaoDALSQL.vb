''' <summary>
''' Builds the SQL Server command texts for the Integracao table and returns them as strings for the
''' caller to run, binding every @ parameter each text names. The read queries share one pattern: a
''' fixed column list, then a WHERE on the key that is added only when the key is not zero. The full
''' select and the checksum-only select expose BINARY_CHECKSUM(*), so a caller can compare a row's
''' checksum from two moments to see whether it changed. The insert, update and delete texts each
''' work on rows chosen by Id_Integracao.
''' </summary>
Friend Class IntegracaoDALSQL

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New Text.StringBuilder()
        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdIntegracao As Integer = 0) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Integracao.Ds_Chave,")
        SQL.AppendLine("       Integracao.Ds_Evento,")
        SQL.AppendLine("       Integracao.Hr_Sincronizacao,")
        SQL.AppendLine("       Integracao.Id_Integracao,")
        SQL.AppendLine("       Integracao.Nm_Tabela,")
        ' BINARY_CHECKSUM(*) hashes all columns of the row into one integer, which a caller can
        ' keep and later compare with the value from _obterNoCheckSumSQLSelect.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Integracao")

        ' Where starts False, so the first active filter writes WHERE and any later one would
        ' write And; with a single filter here only the WHERE branch is reached.
        Dim Where As Boolean
        If IdIntegracao <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The parameter is named @IdIntegracao here, while the insert, update and delete texts
            ' use @Id_Integracao, so reads and writes need different parameter names bound.
            SQL.AppendLine("Integracao.Id_Integracao=@IdIntegracao")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect; the key is taken ByRef but only read, and 0
    ''' again drops the WHERE clause.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdIntegracao As Integer) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Integracao.Ds_Chave,")
        SQL.AppendLine("       Integracao.Ds_Evento,")
        SQL.AppendLine("       Integracao.Hr_Sincronizacao,")
        SQL.AppendLine("       Integracao.Id_Integracao,")
        SQL.AppendLine("       Integracao.Nm_Tabela,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Integracao")

        Dim Where As Boolean
        If IdIntegracao <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Integracao.Id_Integracao=@IdIntegracao")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "Existe"

    ''' <summary>
    ''' Same filter as the other selects, but returns only the stored fields, without the checksum
    ''' column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdIntegracao As Integer) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Integracao.Ds_Chave,")
        SQL.AppendLine("       Integracao.Ds_Evento,")
        SQL.AppendLine("       Integracao.Hr_Sincronizacao,")
        SQL.AppendLine("       Integracao.Id_Integracao,")
        SQL.AppendLine("       Integracao.Nm_Tabela")
        SQL.AppendLine("FROM   Integracao")

        Dim Where As Boolean
        If IdIntegracao <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Integracao.Id_Integracao=@IdIntegracao")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum of the matching row, enough to recheck a row read earlier with its
    ''' No_CheckSum; with a key of 0 it yields one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdIntegracao As Integer) As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Integracao")

        Dim Where As Boolean
        If IdIntegracao <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Integracao.Id_Integracao=@IdIntegracao")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "Inserir"

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("INSERT INTO Integracao")
        SQL.AppendLine("           (Ds_Chave")
        SQL.AppendLine("           ,Ds_Evento")
        SQL.AppendLine("           ,Hr_Sincronizacao")
        SQL.AppendLine("           ,Id_Integracao")
        SQL.AppendLine("           ,Nm_Tabela)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Ds_Chave")
        SQL.AppendLine("           ,@Ds_Evento")
        SQL.AppendLine("           ,@Hr_Sincronizacao")
        SQL.AppendLine("           ,@Id_Integracao")
        SQL.AppendLine("           ,@Nm_Tabela)")

        Return SQL.ToString

    End Function

#End Region

#Region "Atualizar"

    ''' <summary>
    ''' Id_Integracao serves only as the match key and is never rewritten; if no row has that key
    ''' the statement changes nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("Update Integracao")
        SQL.AppendLine("SET    Ds_Chave = @Ds_Chave")
        SQL.AppendLine("      ,Ds_Evento = @Ds_Evento")
        SQL.AppendLine("      ,Hr_Sincronizacao = @Hr_Sincronizacao")
        SQL.AppendLine("      ,Nm_Tabela = @Nm_Tabela")
        SQL.AppendLine("WHERE  Id_Integracao = @Id_Integracao")

        Return SQL.ToString

    End Function

#End Region

#Region "Excluir"
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Integracao")
        SQL.AppendLine("WHERE  Id_Integracao = @Id_Integracao")

        Return SQL.ToString
    End Function
#End Region

End Class
