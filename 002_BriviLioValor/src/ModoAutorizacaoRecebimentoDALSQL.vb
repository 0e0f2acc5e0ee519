' Builds SQL text, as plain strings, for reading and writing the ModoAutorizacaoRecebimento table;
' nothing here opens a connection or binds values, so the caller must supply every @ name the
' returned text uses. The select builders share one filter step: a nonzero code appends a WHERE on
' Cd_ModoAutorizacaoRecebimento, and zero leaves the whole table. Three of them return
' BINARY_CHECKSUM(*) as No_CheckSum, and _obterNoCheckSumSQLSelect returns that value alone for
' the same rows. The selects filter on @CdModoAutorizacaoRecebimento, while insert, update and
' delete use @Cd_ModoAutorizacaoRecebimento, so the two groups need differently named key
' parameters.
Imports BriviLio.Valor.Comum

Friend Class ModoAutorizacaoRecebimentoDALSQL


#Region "Estrutura SQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' With the default 0 no WHERE is added and every mode is returned, so a mode with code 0
    ''' cannot be selected by itself.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect( _
                Optional ByVal CdModoAutorizacaoRecebimento As Integer = 0) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_CaminhoRequisicao,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_CaminhoResposta,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_ModoAutorizacaoRecebimento,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ic_Sincronizado,")
        ' Covers every column of ModoAutorizacaoRecebimento, not only the listed ones. A change to
        ' either path therefore changes this value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModoAutorizacaoRecebimento")

        ' The flag is a fresh local that starts False on each call, so a nonzero code always opens
        ' the clause with WHERE; the flag only records that a condition has been written.
        Dim _cdModoAutorizacaoRecebimento As Boolean
        If CdModoAutorizacaoRecebimento <> 0 Then
            If Not _cdModoAutorizacaoRecebimento Then
                sql.AppendLine("WHERE    ")
                _cdModoAutorizacaoRecebimento = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Traced with code 7: the text ends with the FROM line, then "WHERE    ", then this
            ' condition, each on its own line. The 7 is never written into the SQL and must be
            ' bound as @CdModoAutorizacaoRecebimento.
            sql.AppendLine("ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento=@CdModoAutorizacaoRecebimento")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but the code has no default; passing 0 still
    ''' yields the unfiltered select of every row. The code is passed ByRef yet only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdModoAutorizacaoRecebimento As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_CaminhoRequisicao,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_CaminhoResposta,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_ModoAutorizacaoRecebimento,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModoAutorizacaoRecebimento")

        Dim _cdModoAutorizacaoRecebimento As Boolean
        If CdModoAutorizacaoRecebimento <> 0 Then
            If Not _cdModoAutorizacaoRecebimento Then
                sql.AppendLine("WHERE    ")
                _cdModoAutorizacaoRecebimento = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento=@CdModoAutorizacaoRecebimento")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Carries no checksum, so it only shows whether a mode with this code exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdModoAutorizacaoRecebimento As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_CaminhoRequisicao,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_CaminhoResposta,")
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ds_ModoAutorizacaoRecebimento,")
        ' No comma follows Ic_Sincronizado here because no checksum column comes after it, unlike
        ' the two selects above.
        sql.AppendLine("       ModoAutorizacaoRecebimento.Ic_Sincronizado")
        sql.AppendLine("FROM   ModoAutorizacaoRecebimento")

        Dim _cdModoAutorizacaoRecebimento As Boolean
        ' With code 0 the text selects every row, so any table holding at least one row would read
        ' as a match.
        If CdModoAutorizacaoRecebimento <> 0 Then
            If Not _cdModoAutorizacaoRecebimento Then
                sql.AppendLine("WHERE    ")
                _cdModoAutorizacaoRecebimento = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento=@CdModoAutorizacaoRecebimento")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Its No_CheckSum agrees with the selects above only while they share the same FROM.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdModoAutorizacaoRecebimento As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        ' Only the checksum column is selected, so a No_CheckSum read earlier through one of the
        ' full selects can be compared with this value without fetching the row's data again.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModoAutorizacaoRecebimento")

        Dim _cdModoAutorizacaoRecebimento As Boolean
        ' With code 0 this returns one checksum per row of the table rather than a single value.
        If CdModoAutorizacaoRecebimento <> 0 Then
            If Not _cdModoAutorizacaoRecebimento Then
                sql.AppendLine("WHERE    ")
                _cdModoAutorizacaoRecebimento = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModoAutorizacaoRecebimento.Cd_ModoAutorizacaoRecebimento=@CdModoAutorizacaoRecebimento")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "Insert - MSSQL"

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder


        ' The column list and the VALUES list must stay in the same order, since values are
        ' matched to columns by position, not by name.
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento")
        ' The caller chooses the key; this statement does not generate it.
        sql.AppendLine("           (Cd_ModoAutorizacaoRecebimento")
        sql.AppendLine("           ,Ds_CaminhoRequisicao")
        sql.AppendLine("           ,Ds_CaminhoResposta")
        sql.AppendLine("           ,Ds_ModoAutorizacaoRecebimento")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        ' The key parameter uses the underscore form, matching the update and delete but not the
        ' selects' @CdModoAutorizacaoRecebimento.
        sql.AppendLine("           (@Cd_ModoAutorizacaoRecebimento")
        sql.AppendLine("           ,@Ds_CaminhoRequisicao")
        sql.AppendLine("           ,@Ds_CaminhoResposta")
        sql.AppendLine("           ,@Ds_ModoAutorizacaoRecebimento")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

#End Region

#Region "Update - MSSQL"

    ''' <summary>
    ''' All four data columns are rewritten on every call, so callers must pass the current values
    ''' for fields they do not mean to change. The key is only matched and is never written.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update ModoAutorizacaoRecebimento")
        sql.AppendLine("SET    Ds_CaminhoRequisicao = @Ds_CaminhoRequisicao")
        sql.AppendLine("      ,Ds_CaminhoResposta = @Ds_CaminhoResposta")
        sql.AppendLine("      ,Ds_ModoAutorizacaoRecebimento = @Ds_ModoAutorizacaoRecebimento")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' Matching only on the key means a code with no row updates nothing and raises no error
        ' from this statement itself.
        sql.AppendLine("WHERE  Cd_ModoAutorizacaoRecebimento = @Cd_ModoAutorizacaoRecebimento")

        Return sql.ToString

    End Function

#End Region

#Region "Delete - MSSQL"

    ''' <summary>
    ''' Removes the rows with the given code. If none match, nothing is deleted.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ModoAutorizacaoRecebimento")
        ' Uses the same @Cd_ModoAutorizacaoRecebimento name as the insert and update, so a key
        ' parameter built for those fits here too.
        sql.AppendLine("WHERE  Cd_ModoAutorizacaoRecebimento = @Cd_ModoAutorizacaoRecebimento")

        Return sql.ToString

    End Function

#End Region

End Class
