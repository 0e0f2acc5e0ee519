''' <summary>
''' Builds the SQL Server text for the NCMPosicao table, keyed by chapter and position codes:
''' filtered selects, insert, update, delete and PAF-ECF checksum statements. Each function is
''' Shared and returns a string for a caller to execute with named parameters. In the selects a code
''' of -1 drops its filter, the first kept filter opens WHERE and a second is joined with And. The
''' table checksum update stores the row count that the table validation later subtracts from a
''' fresh count.
''' </summary>
Friend Class NCMPosicaoDALSQL

#Region "Select"

    ''' <summary>
    ''' SQL para consultar as posições NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para consultar as posições NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdNCMCapitulo As Int32 = -1, Optional ByVal CdNCMPosicao As Int32 = -1) As String

        Dim SQL As New System.Text.StringBuilder

        ' Returns both codes, Ic_Sincronizado and No_CheckSum, which is BINARY_CHECKSUM(*) over
        ' every column of the row.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMPosicao.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMPosicao.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMPosicao.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMPosicao")

        ' ExecutouWhere starts False. With CdNCMCapitulo = 84 and CdNCMPosicao = 71 the text ends
        ' WHERE NCMPosicao.Cd_NCMCapitulo=@CdNCMCapitulo And
        ' NCMPosicao.Cd_NCMPosicao=@CdNCMPosicao; with only the position set it is WHERE
        ' NCMPosicao.Cd_NCMPosicao=@CdNCMPosicao; with both at -1 every row is returned.
        Dim ExecutouWhere As Boolean

        ' -1 means no filter, so a stored code of -1 cannot be searched for; only the placeholder
        ' is written, never the value.
        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Select placeholders have no underscore (@CdNCMCapitulo), unlike the @Cd_NCMCapitulo
            ' names in insert, update and delete.
            SQL.AppendLine("NCMPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para consultar as posições NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As String

        ' Same text as _consultarSQLSelect, but both codes are required, so -1 must be passed
        ' explicitly to drop a filter; the ByRef arguments are only read.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMPosicao.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMPosicao.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMPosicao.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMPosicao")

        Dim ExecutouWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para verificar se a posição NCM existe
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As String

        ' Same filters without the checksum column; a match shows as whether any row comes back.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMPosicao.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMPosicao.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMPosicao.Ic_Sincronizado")
        SQL.AppendLine("FROM   NCMPosicao")

        Dim ExecutouWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para obter o CheckSum de uma posição NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As String

        ' Returns only No_CheckSum; with both codes set it narrows to the pair that the update and
        ' delete statements use to address a row.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMPosicao")

        Dim ExecutouWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicao.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

#End Region

#Region "Create"

    ''' <summary>
    ''' SQL para incluir uma posição NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLInsert() As String

        ' Column and VALUES lists must stay in the same order; three underscore-named parameters
        ' are bound, and No_CheckSumPAF is not set here.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO NCMPosicao")
        SQL.AppendLine("           (Cd_NCMCapitulo")
        SQL.AppendLine("           ,Cd_NCMPosicao")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_NCMCapitulo")
        SQL.AppendLine("           ,@Cd_NCMPosicao")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para alterar uma posição NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Only Ic_Sincronizado changes; both codes appear only in WHERE, so they cannot be altered
        ' here and both must be bound.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update NCMPosicao")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' SQL para excluir uma posição NCM
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes rows matching both codes; the count change shows in
        ' _selectValidarCheckSumDeTabelaPAFSQL until _selectUpDateCheckSumDeTabelaPAFSQL runs
        ' again.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   NCMPosicao")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

#End Region

#Region "SQL's para Update do CheckSum de registro e tabela para PAF-ECF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update NCMPosicao")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Writes the current NCMPosicao row count into CheckSumTabela for the row named 'NCMPosicao';
    ''' without that row nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMPosicao)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'NCMPosicao'")

        Return SQL.ToString

    End Function

#End Region

#Region "SQL's para Validar o CheckSum de registro e tabela para PAF-ECF"

    ''' <summary>
    ''' Returns current count minus stored count as Qt_DiferencaCheckSum, e.g. 300 rows against a
    ''' stored 297 gives 3; 0 means they agree and a missing CheckSumTabela row gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMPosicao') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   NCMPosicao")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

#End Region

End Class
