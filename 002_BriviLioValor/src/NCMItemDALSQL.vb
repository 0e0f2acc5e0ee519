''' <summary>
''' Builds the SQL Server text for reading, inserting, updating and deleting rows of the NCMItem
''' table, plus the statements that store and check its PAF-ECF checksums. Every function is Shared
''' and only returns a string; the caller executes it and binds the named parameters it contains.
''' The select builders share one pattern: each code equal to -1 is left out, the first code that is
''' kept opens the WHERE clause, and later ones are joined with And. The checksum statements come in
''' pairs: the update statements store a per-row value and a table row count, and the validation
''' statements later recompute them and subtract, so they give zero only after the matching update
''' has run.
''' </summary>
Friend Class NCMItemDALSQL

#Region "Select"

    ''' <summary>
    ''' SQL para consultar os itens NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para consultar os itens NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdNCMCapitulo As Int32 = -1, Optional ByVal CdNCMItem As Int32 = -1, Optional ByVal CdNCMPosicao As Int32 = -1, Optional ByVal CdNCMSubPosicao As Int32 = -1) As String

        Dim SQL As New System.Text.StringBuilder

        ' Returns the four key codes and Ic_Sincronizado, plus No_CheckSum, which is
        ' BINARY_CHECKSUM(*) computed by SQL Server over every column of the row, so a change in
        ' any column normally changes it (collisions are possible).
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMItem.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMItem.Cd_NCMItem,")
        SQL.AppendLine("       NCMItem.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMItem.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMItem.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMItem")

        ' ExecutouWhere starts False and records whether WHERE has been written, so exactly one
        ' WHERE precedes the first filter and every later filter gets And. Example: CdNCMCapitulo
        ' = 84 and CdNCMPosicao = 71, others -1, gives WHERE NCMItem.Cd_NCMCapitulo=@CdNCMCapitulo
        ' And NCMItem.Cd_NCMPosicao=@CdNCMPosicao; with all four at -1 no WHERE is written and
        ' every row is returned.
        Dim ExecutouWhere As Boolean

        ' -1 means no filter, so a stored code of -1 can never be searched for; only the
        ' placeholder is written, never the value, and the caller must bind a parameter for each
        ' filter that was emitted.
        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Select placeholders have no underscore (@CdNCMCapitulo), unlike the @Cd_NCMCapitulo
            ' names in the insert, update and delete statements, so the two groups need
            ' differently named parameters.
            SQL.AppendLine("NCMItem.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        ' Same pattern for the item code; it takes the And branch only when the chapter filter was
        ' already written.
        If CdNCMItem <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMItem=@CdNCMItem")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        ' The subposition filter is the last one, so with only this code set the text is just
        ' WHERE NCMItem.Cd_NCMSubPosicao=@CdNCMSubPosicao.
        If CdNCMSubPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para consultar os itens NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As String

        ' Produces the same text as _consultarSQLSelect, but all four codes are required
        ' arguments, so a caller must pass -1 explicitly to drop a filter; the ByRef arguments are
        ' only read here.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMItem.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMItem.Cd_NCMItem,")
        SQL.AppendLine("       NCMItem.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMItem.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMItem.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMItem")

        Dim ExecutouWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMItem <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMItem=@CdNCMItem")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        If CdNCMSubPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para verificar se o item NCM existe
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As String

        ' Uses the same filters as the other selects but omits the checksum column; a match shows
        ' as whether any row comes back.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMItem.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMItem.Cd_NCMItem,")
        SQL.AppendLine("       NCMItem.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMItem.Cd_NCMSubPosicao,")
        ' Last column of the list, so it has no trailing comma; a column added after it needs one
        ' here.
        SQL.AppendLine("       NCMItem.Ic_Sincronizado")
        SQL.AppendLine("FROM   NCMItem")

        Dim ExecutouWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMItem <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMItem=@CdNCMItem")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        If CdNCMSubPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para obter o CheckSum de um item NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As String

        ' Returns only the No_CheckSum column for the matching rows; with all four codes set it
        ' narrows to the same code combination that the update and delete statements use to
        ' address a row.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMItem")

        Dim ExecutouWhere As Boolean

        ' Filters are built exactly as in _consultarSQLSelect, with the same -1 sentinel and the
        ' same underscore-free parameter names.
        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMItem <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMItem=@CdNCMItem")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        If CdNCMSubPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")

        End If

        Return SQL.ToString

    End Function

#End Region

#Region "Create"

    ''' <summary>
    ''' SQL para incluir um item NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLInsert() As String

        ' Column list and VALUES list must stay in the same order; five parameters are bound, with
        ' underscore names. No_CheckSumPAF is not set here; _selectUpDateCheckSumDeRegistroPAFSQL
        ' writes it for the row addressed by the same four codes.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO NCMItem")
        SQL.AppendLine("           (Cd_NCMCapitulo")
        SQL.AppendLine("           ,Cd_NCMItem")
        SQL.AppendLine("           ,Cd_NCMPosicao")
        SQL.AppendLine("           ,Cd_NCMSubPosicao")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_NCMCapitulo")
        SQL.AppendLine("           ,@Cd_NCMItem")
        SQL.AppendLine("           ,@Cd_NCMPosicao")
        SQL.AppendLine("           ,@Cd_NCMSubPosicao")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para alterar um item NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Only Ic_Sincronizado changes; the four codes appear only in WHERE, so a row's codes
        ' cannot be altered through this statement and all four must be bound to target it.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update NCMItem")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return SQL.ToString

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' SQL para excluir um item NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLDelete() As String

        ' All four codes are required in WHERE, so only rows matching the full combination are
        ' removed. After an insert or delete the row count changes, and
        ' _selectValidarCheckSumDeTabelaPAFSQL reports the difference until
        ' _selectUpDateCheckSumDeTabelaPAFSQL runs again.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   NCMItem")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return SQL.ToString

    End Function

#End Region

#Region "SQL's para Update do CheckSum de registro e tabela para PAF-ECF"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of the fixed string literal and Ic_Sincronizado
    ''' for the row addressed by the four codes. No key column enters the checksum, so rows with
    ''' equal Ic_Sincronizado get equal values.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update NCMItem")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Writes the current NCMItem row count into CheckSumTabela.No_CheckSum on the row whose
    ''' Nm_Tabela is 'NCMItem'; if that row does not exist, the UPDATE affects nothing and no count
    ''' is stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMItem)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'NCMItem'")

        Return SQL.ToString

    End Function

#End Region

#Region "SQL's para Validar o CheckSum de registro e tabela para PAF-ECF"

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Returns one row whose Qt_DiferencaCheckSum is the current NCMItem count minus the stored
        ' count: 120 rows against a stored 118 gives 2, and 0 means they agree. If CheckSumTabela
        ' has no 'NCMItem' row, the subquery yields NULL and so does the difference.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMItem') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   NCMItem")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Recomputes the checksum written by _selectUpDateCheckSumDeRegistroPAFSQL and subtracts
        ' it from ABS of the stored No_ChecksumPAF, with a NULL stored value read as 0; the string
        ' literal must stay identical in both statements, or every row stops matching.
        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
        SQL.AppendLine("FROM   NCMItem")
        ' Addressed by the same four codes as the update, so codes that match no row return no
        ' result row rather than a difference.
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return SQL.ToString

    End Function

#End Region

End Class
