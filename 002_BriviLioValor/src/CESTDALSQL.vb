' Builds the SQL text that the data layer runs against the CEST table. It covers filtered
' listings, single-row lookups, existence checks, whole-row checksums, parameterized insert,
' update and delete, and statements that keep a per-table row count in CheckSumTabela. Each method
' only returns a string, and the caller binds parameters under the @-names written into it. The
' select methods use names like @CdCEST, while the write methods use names like @Cd_CEST. In the
' filter methods the first non-blank argument opens a WHERE clause and any later one is joined
' with And, so a blank argument simply drops its condition.
Imports System.Text
Friend Class CESTDALSQL

    ''' <summary>
    ''' Returns an empty string, since nothing is appended to the builder.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Lists CEST rows with a whole-row BINARY_CHECKSUM as No_CheckSum. With both arguments blank
    ''' no WHERE is written and the whole table is returned. A Nothing argument fails at Trim.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCEST As String = "",
                                               Optional ByVal DsCEST As String = "") As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CEST.Cd_CEST,")
        SQL.AppendLine("       CEST.Ds_CEST,")
        SQL.AppendLine("       CEST.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CEST")

        ' Starts False, so the first active filter writes WHERE and a later one writes And, which
        ' keeps the clause valid for any subset of filters.
        Dim PrimeiraCondicao As Boolean
        If CdCEST.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Despite the parameter name, @CdCEST is compared with NCMSubItem.Ds_NCM, and each
            ' matching subitem is resolved to a CEST code. The nested ISNULL prefers subitem, then
            ' item, subposition, position and chapter. For example, a subitem with only a
            ' subposition mapping yields the subposition's code, and one with no mapping yields
            ' the fixed fallback literal.
            SQL.AppendLine("Cd_CEST IN (SELECT ISNULL(NCMSubItemCEST.Cd_CEST,ISNULL(NCMItemCEST.Cd_CEST,ISNULL(NCMSubPosicaoCEST.Cd_CEST,ISNULL(NCMPosicaoCEST.Cd_CEST,ISNULL(NCMCapituloCEST.Cd_CEST,'0000000')))))")
            SQL.AppendLine("FROM NCMSubItem")
            ' Each later LEFT JOIN matches on one fewer level of the NCM code, and missing
            ' mappings give NULLs instead of dropping the subitem.
            SQL.AppendLine("     LEFT  JOIN NCMSubItemCEST ON NCMSubItemCEST.Cd_NCMCapitulo = NCMSubItem.Cd_NCMCapitulo")
            SQL.AppendLine("                               And NCMSubItemCEST.Cd_NCMPosicao = NCMSubItem.Cd_NCMPosicao")
            SQL.AppendLine("                               And NCMSubItemCEST.Cd_NCMSubPosicao = NCMSubItem.Cd_NCMSubPosicao")
            SQL.AppendLine("                               And NCMSubItemCEST.Cd_NCMItem = NCMSubItem.Cd_NCMItem")
            SQL.AppendLine("                               And NCMSubItemCEST.Cd_NCMSubItem = NCMSubItem.Cd_NCMSubItem")
            SQL.AppendLine("     LEFT  JOIN NCMItemCEST ON NCMItemCEST.Cd_NCMCapitulo = NCMSubItem.Cd_NCMCapitulo")
            SQL.AppendLine("                            And NCMItemCEST.Cd_NCMPosicao = NCMSubItem.Cd_NCMPosicao")
            SQL.AppendLine("                            And NCMItemCEST.Cd_NCMSubPosicao = NCMSubItem.Cd_NCMSubPosicao")
            SQL.AppendLine("                            And NCMItemCEST.Cd_NCMItem = NCMSubItem.Cd_NCMItem")
            SQL.AppendLine("     LEFT  JOIN NCMSubPosicaoCEST ON NCMSubPosicaoCEST.Cd_NCMCapitulo = NCMSubItem.Cd_NCMCapitulo")
            SQL.AppendLine("                                  And NCMSubPosicaoCEST.Cd_NCMPosicao = NCMSubItem.Cd_NCMPosicao")
            SQL.AppendLine("                                  And NCMSubPosicaoCEST.Cd_NCMSubPosicao = NCMSubItem.Cd_NCMSubPosicao")
            SQL.AppendLine("     LEFT  JOIN NCMPosicaoCEST ON NCMPosicaoCEST.Cd_NCMCapitulo = NCMSubItem.Cd_NCMCapitulo")
            SQL.AppendLine("                               And NCMPosicaoCEST.Cd_NCMPosicao = NCMSubItem.Cd_NCMPosicao")
            SQL.AppendLine("     LEFT  JOIN NCMCapituloCEST ON NCMCapituloCEST.Cd_NCMCapitulo = NCMSubItem.Cd_NCMCapitulo")
            ' Append leaves no line break after the closing parenthesis. A following And line
            ' starts with spaces, so the tokens stay separated.
            SQL.Append("WHERE  NCMSubItem.Ds_NCM = @CdCEST").Append(")")
        End If
        If DsCEST.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The match is case-insensitive only if the caller upper-cases the bound value. Any %
            ' wildcards must be part of that value, since none are added here.
            SQL.AppendLine("Upper(CEST.Ds_CEST) Like @DsCEST")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Looks up by code and returns the same columns and No_CheckSum as the listing. CdCEST is
    ''' ByRef but only read. Because the test is Like rather than =, a bound value with wildcards
    ''' can return several rows, and a blank code returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCEST As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CEST.Cd_CEST,")
        SQL.AppendLine("       CEST.Ds_CEST,")
        SQL.AppendLine("       CEST.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CEST")

        Dim PrimeiraCondicao As Boolean
        If CdCEST.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(CEST.Cd_CEST) Like @CdCEST")
        End If


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but omits the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCEST As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CEST.Cd_CEST,")
        SQL.AppendLine("       CEST.Ds_CEST,")
        SQL.AppendLine("       CEST.Ic_Sincronizado")
        SQL.AppendLine("FROM   CEST")

        Dim PrimeiraCondicao As Boolean
        If CdCEST.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(CEST.Cd_CEST) Like @CdCEST")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum, computed the same way as the No_CheckSum of the select
    ''' methods, so the two values can be compared.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCEST As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CEST")

        Dim PrimeiraCondicao As Boolean
        If CdCEST.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(CEST.Cd_CEST) Like @CdCEST")
        End If


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Every parameter in the VALUES list must be bound by the caller.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO CEST")
        SQL.AppendLine("           (Cd_CEST")
        SQL.AppendLine("           ,Ds_CEST")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_CEST")
        SQL.AppendLine("           ,@Ds_CEST")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CEST")
        SQL.AppendLine("SET    Ds_CEST = @Ds_CEST")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Deletes by exact equality, unlike the Like used in the select methods.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   CEST")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CEST")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_CEST")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Stores the CEST row count, not a hash, under the name CEST. The table name is a literal in
    ''' the text, so no parameter is needed.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CEST)")
        SQL.AppendLine("WHERE  Nm_Tabela = '" & "CEST" & "'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current count minus the stored one. For example, 120 rows now and 118 stored
    ''' gives 2, and 0 means the counts match. If CheckSumTabela has no CEST row, the subquery and
    ''' so the difference are NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = '" & "CEST" & "') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   CEST")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ds_CEST")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")

        Return SQL.ToString

    End Function

End Class
