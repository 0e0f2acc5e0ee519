''' <summary>
''' Builds the SQL Server text for the NCMPosicaoCEST table, whose rows pair a CEST code with NCM
''' chapter and position codes: filtered selects, insert, update, delete and PAF-ECF checksum
''' statements. All functions are Shared and return strings that a caller executes with named
''' parameters. The selects share one filter pattern: a blank CEST or a code of -1 means no filter,
''' the first kept filter opens WHERE, and later ones are joined with And. The table checksum update
''' stores the row count that the table validation later subtracts from a fresh count.
''' </summary>
Friend Class NCMPosicaoCESTDALSQL

#Region "Select"

    ''' <summary>
    ''' SQL para consultar as posições de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para consultar as posições de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Int32 = -1, Optional ByVal CdNCMPosicao As Int32 = -1) As String

        Dim SQL As New System.Text.StringBuilder

        ' No_CheckSum is BINARY_CHECKSUM(*) over every column of the row, returned with the three
        ' key codes and Ic_Sincronizado.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_CEST,")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMPosicaoCEST.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMPosicaoCEST")

        ' ExecutouWhere starts False so the first kept filter gets WHERE and later ones get And.
        ' Example: CdCEST = "01%" and CdNCMPosicao = 2 with the chapter at -1 gives WHERE
        ' Upper(NCMPosicaoCEST.Cd_CEST) Like @CdCEST And
        ' NCMPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao; with no filter every row is returned.
        Dim ExecutouWhere As Boolean

        ' A CdCEST that is empty or only spaces adds no filter; a Nothing value throws on .Trim.
        ' Only the column is upper-cased, and the comparison uses Like, so @CdCEST acts as a
        ' pattern where % and _ are wildcards, and it matches letters only if the caller passes
        ' them in upper case.
        If CdCEST.Trim <> "" Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMPosicaoCEST.Cd_CEST) Like @CdCEST")

        End If

        ' Select placeholders (@CdCEST, @CdNCMCapitulo, @CdNCMPosicao) have no underscore, unlike
        ' the @Cd_... names used by insert, update and delete, and a parameter is needed only for
        ' each filter emitted.
        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        ' Last filter; with only this code set the text is just WHERE
        ' NCMPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao.
        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para consultar as posições de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As String

        ' Produces the same text as _consultarSQLSelect, but every argument is required, so a
        ' caller drops a filter by passing "" or -1 explicitly; the ByRef arguments are only read.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_CEST,")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMPosicaoCEST.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMPosicaoCEST")

        Dim ExecutouWhere As Boolean

        If CdCEST.Trim <> "" Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMPosicaoCEST.Cd_CEST) Like @CdCEST")

        End If

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para verificar se a posição de NCM do CEST existe
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As String

        ' Same filters without the checksum column; a match shows as whether any row comes back.
        ' Because the CEST test uses Like, a pattern can make several rows count as a match.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_CEST,")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMPosicaoCEST.Cd_NCMPosicao,")
        ' Last column of the list, so no trailing comma.
        SQL.AppendLine("       NCMPosicaoCEST.Ic_Sincronizado")
        SQL.AppendLine("FROM   NCMPosicaoCEST")

        Dim ExecutouWhere As Boolean

        If CdCEST.Trim <> "" Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMPosicaoCEST.Cd_CEST) Like @CdCEST")

        End If

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para obter o CheckSum de uma posição de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As String

        ' Returns only No_CheckSum; a CEST pattern with wildcards can match several rows, each
        ' giving its own checksum.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMPosicaoCEST")

        Dim ExecutouWhere As Boolean

        ' Built exactly as in _consultarSQLSelect, with the same blank and -1 rules and the same
        ' parameter names.
        If CdCEST.Trim <> "" Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMPosicaoCEST.Cd_CEST) Like @CdCEST")

        End If

        If CdNCMCapitulo <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")

        End If

        If CdNCMPosicao <> -1 Then
            If Not ExecutouWhere Then
                SQL.AppendLine("WHERE    ")
                ExecutouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")

        End If

        Return SQL.ToString

    End Function

#End Region

#Region "Create"

    ''' <summary>
    ''' SQL para incluir uma posição de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLInsert() As String

        ' Column list and VALUES list must stay in the same order; four parameters with underscore
        ' names are bound, and No_CheckSumPAF is not set by this statement.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO NCMPosicaoCEST")
        SQL.AppendLine("           (Cd_CEST")
        SQL.AppendLine("           ,Cd_NCMCapitulo")
        SQL.AppendLine("           ,Cd_NCMPosicao")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_CEST")
        SQL.AppendLine("           ,@Cd_NCMCapitulo")
        SQL.AppendLine("           ,@Cd_NCMPosicao")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' SQL para alterar uma posição de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Only Ic_Sincronizado changes. Here Cd_CEST is compared with =, so the exact stored code
        ' is needed, unlike the Like pattern in the selects.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update NCMPosicaoCEST")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' SQL para excluir uma posição de NCM do CEST
    ''' </summary>
    ''' <returns>SQL</returns>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes rows matching all three codes exactly; the resulting count change shows in
        ' _selectValidarCheckSumDeTabelaPAFSQL until _selectUpDateCheckSumDeTabelaPAFSQL runs
        ' again.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   NCMPosicaoCEST")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

#End Region

#Region "SQL's para Update do CheckSum de registro e tabela para PAF-ECF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update NCMPosicaoCEST")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Writes the current NCMPosicaoCEST row count into CheckSumTabela for the row named
    ''' 'NCMPosicaoCEST'; without that row nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMPosicaoCEST)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'NCMPosicaoCEST'")

        Return SQL.ToString

    End Function

#End Region

#Region "SQL's para Validar o CheckSum de registro e tabela para PAF-ECF"

    ''' <summary>
    ''' Returns current count minus stored count as Qt_DiferencaCheckSum: 40 rows against a stored
    ''' 40 gives 0, and 41 gives 1; a missing CheckSumTabela row makes the result NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMPosicaoCEST') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   NCMPosicaoCEST")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")

        Return SQL.ToString

    End Function

#End Region

End Class
