' Builds the SQL text for reading, inserting, updating and deleting rows of the LoteArquivoCNAB240
' table, and for drawing the next sequential code for it. Nothing here opens a connection or runs
' a command; each Shared function returns a new parameterized string whose @ placeholders the
' caller must bind by name. The select builders share one filter pattern: each nonzero key
' argument adds one condition, and a zero argument leaves that column unfiltered. Select filters
' use placeholders such as @CdArquivoCNAB240, while insert, update and delete use
' @Cd_ArquivoCNAB240, so the two groups need differently named parameters.
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields, and every member is Shared, so the builders are called on the class itself
''' without an instance.
''' </summary>
Friend Class LoteArquivoCNAB240DALSQL

#Region "Construtor"

#End Region

#Region "Consultar"

    ''' <summary>
    ''' Reads the counter row for this table and increments it inside one transaction. UPDLOCK with
    ''' HOLDLOCK keeps the row locked from the read until the commit, so two concurrent callers
    ''' cannot read the same number. The result set holds the value before the increment: with a
    ''' stored 41, the caller receives 41 and the row is left at 42. If no row with that Nm_Atributo
    ''' exists, the SELECT returns no rows and the UPDATE changes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sSQL As New System.Text.StringBuilder
        sSQL.AppendLine("BEGIN TRANSACTION")
        sSQL.AppendLine("Select SequenciadorGeral.No_Sequencial")
        sSQL.AppendLine("FROM   SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        sSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_LoteArquivoCNAB240'")
        sSQL.AppendLine("UPDATE SequenciadorGeral ")
        sSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_LoteArquivoCNAB240'")
        sSQL.AppendLine("COMMIT TRANSACTION")
        Return sSQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdArquivoCNAB240 As Int32 = 0,
                                               Optional ByVal CdLoteArquivoCNAB240 As Int32 = 0,
                                               Optional ByVal CdPessoaUsuaria As Int32 = 0) As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_ArquivoCNAB240,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_LoteArquivoCNAB240,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Ic_Sincronizado,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_BDFezAtualizacao,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_FormaLancamento,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_IndicativoFormaDebito,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_TipoServico,")
        ' Uses the same BINARY_CHECKSUM(*) expression as _obterNoCheckSumSQLSelect, so for the
        ' same row the value returned here can be compared with a later value from that query.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   LoteArquivoCNAB240")

        ' comWhere starts False, so the first nonzero key writes WHERE and each later one writes
        ' And. The keyword and its condition go on separate lines, which the SQL parser accepts.
        Dim comWhere As Boolean
        If CdArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            ' A placeholder is appended only when its argument is nonzero. Only the parameters for
            ' the nonzero keys appear in the text.
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If

        If CdLoteArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys are required. Although
    ''' they are declared ByRef, none is assigned here, so the caller's variables come back
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdArquivoCNAB240 As Int32,
                                           ByRef CdLoteArquivoCNAB240 As Int32,
                                           ByRef CdPessoaUsuaria As Int32) As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_ArquivoCNAB240,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_LoteArquivoCNAB240,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Ic_Sincronizado,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_BDFezAtualizacao,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_FormaLancamento,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_IndicativoFormaDebito,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_TipoServico,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   LoteArquivoCNAB240")

        Dim comWhere As Boolean
        ' The zero-means-unfiltered rule still applies. Passing all three keys as zero yields an
        ' unfiltered select of every row.
        If CdArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If

        If CdLoteArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same columns and filters as _obterSQLSelect, but without the checksum column, so
    ''' the result rows carry only stored data.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdArquivoCNAB240 As Int32,
                                            ByRef CdLoteArquivoCNAB240 As Int32,
                                            ByRef CdPessoaUsuaria As Int32) As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_ArquivoCNAB240,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_LoteArquivoCNAB240,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       LoteArquivoCNAB240.Ic_Sincronizado,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_BDFezAtualizacao,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_FormaLancamento,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_IndicativoFormaDebito,")
        sSQL.AppendLine("       LoteArquivoCNAB240.No_TipoServico")
        sSQL.AppendLine("FROM   LoteArquivoCNAB240")

        Dim comWhere As Boolean
        If CdArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If

        If CdLoteArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum column, filtered by the same nonzero-key rule. The result has one
    ''' value per matching row, or none when nothing matches.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdArquivoCNAB240 As Int32,
                                                     ByRef CdLoteArquivoCNAB240 As Int32,
                                                     ByRef CdPessoaUsuaria As Int32) As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   LoteArquivoCNAB240")

        ' The same WHERE and And chaining as the other selects. This keeps the filter text
        ' identical, so a checksum read here matches the row read by _consultarSQLSelect or
        ' _obterSQLSelect.
        Dim comWhere As Boolean
        If CdArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If

        If CdLoteArquivoCNAB240 <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not comWhere Then
                sSQL.AppendLine("WHERE    ")
                comWhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("LoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sSQL.ToString
    End Function
#End Region

#Region "Inserir"

    ''' <summary>
    ''' Writes all eight columns, including the three key columns, so the caller must supply every
    ''' key value. There is no default and no zero-skipping here; a zero is inserted as zero.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("INSERT INTO LoteArquivoCNAB240")
        sSQL.AppendLine("           (Cd_ArquivoCNAB240")
        sSQL.AppendLine("           ,Cd_LoteArquivoCNAB240")
        sSQL.AppendLine("           ,Cd_PessoaUsuaria")
        sSQL.AppendLine("           ,Ic_Sincronizado")
        sSQL.AppendLine("           ,No_BDFezAtualizacao")
        sSQL.AppendLine("           ,No_FormaLancamento")
        sSQL.AppendLine("           ,No_IndicativoFormaDebito")
        sSQL.AppendLine("           ,No_TipoServico)")
        sSQL.AppendLine("VALUES")
        ' Placeholders here use the underscored column names, such as @Cd_ArquivoCNAB240, not the
        ' CdArquivoCNAB240 form used by the select filters.
        sSQL.AppendLine("           (@Cd_ArquivoCNAB240")
        sSQL.AppendLine("           ,@Cd_LoteArquivoCNAB240")
        sSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        sSQL.AppendLine("           ,@Ic_Sincronizado")
        sSQL.AppendLine("           ,@No_BDFezAtualizacao")
        sSQL.AppendLine("           ,@No_FormaLancamento")
        sSQL.AppendLine("           ,@No_IndicativoFormaDebito")
        sSQL.AppendLine("           ,@No_TipoServico)")

        Return sSQL.ToString
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Changes only the five non-key columns. All three keys take part in the WHERE clause, so a
    ''' row's key values cannot be changed through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("Update LoteArquivoCNAB240")
        sSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sSQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sSQL.AppendLine("      ,No_FormaLancamento = @No_FormaLancamento")
        sSQL.AppendLine("      ,No_IndicativoFormaDebito = @No_IndicativoFormaDebito")
        sSQL.AppendLine("      ,No_TipoServico = @No_TipoServico")
        ' Every key condition is always present, unlike the selects. A key bound as zero therefore
        ' matches only rows whose stored key is zero; it does not widen the update.
        sSQL.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        sSQL.AppendLine("       And Cd_LoteArquivoCNAB240 = @Cd_LoteArquivoCNAB240")
        sSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sSQL.ToString
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes by the full three-part key, with all conditions always present. A zero key matches
    ''' only rows stored with zero, not every row.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   LoteArquivoCNAB240")
        ' Uses the same underscored placeholder names as the update, so one set of parameter
        ' bindings can serve the key part of both statements.
        sSQL.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        sSQL.AppendLine("       And Cd_LoteArquivoCNAB240 = @Cd_LoteArquivoCNAB240")
        sSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sSQL.ToString
    End Function

#End Region

End Class
