''' <summary>
''' Builds the SQL text for the ContaContabil table: a filtered list that labels No_Natureza and
''' adds a whole-row checksum, a keyed read, an existence read, a checksum read, and insert, update
''' and delete statements keyed on Cd_PessoaUsuaria plus Ds_IdentificacaoContaContabil. Every method
''' returns only text, so the caller binds the named parameters. Filter reads use names without
''' underscores, while write statements use underscored names. Filters are added one per supplied
''' argument with the same WHERE/And toggle. Text filters compare Upper(column) with LIKE, so the
''' caller supplies the pattern and any wildcards, while update and delete match the identifier with
''' plain equality.
''' </summary>
Friend Class ContaContabilDALSQL

    ''' <summary>
    ''' Nothing is appended before ToString, so the returned text is empty.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim vSQL As New System.Text.StringBuilder

        Return vSQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                               Optional ByVal DsContaReferenciadoRFB As String = "", _
                                               Optional ByVal DsIdentificacaoContaContabil As String = "", _
                                               Optional ByVal DsIdentificacaoContaContabil2 As String = "", _
                                               Optional ByVal DsIndicadorConta As String = "", _
                                               Optional ByVal DtInclusaoOuAlteracao As Date = Nothing, _
                                               Optional ByVal NmContaContabil As String = "", _
                                               Optional ByVal NoNatureza As Int32 = 0, _
                                               Optional ByVal NoNivelConta As Int32 = 0 _
                                               ) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ContaContabil.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ContaContabil.Ds_ContaReferenciadoRFB,")
        vSQL.AppendLine("       ContaContabil.Ds_IdentificacaoContaContabil,")
        vSQL.AppendLine("       ContaContabil.Ds_IdentificacaoContaContabil2,")
        vSQL.AppendLine("       ContaContabil.Ds_IndicadorConta,")
        vSQL.AppendLine("       ContaContabil.Dt_InclusaoOuAlteracao,")
        vSQL.AppendLine("       ContaContabil.Ic_Sincronizado,")
        vSQL.AppendLine("       ContaContabil.Nm_ContaContabil,")
        vSQL.AppendLine("       ContaContabil.No_Natureza,")
        vSQL.AppendLine("       ContaContabil.No_NivelConta,")
        ' No_Natureza codes 1 to 5 and 9 get a label. Any other code, such as 6, leaves
        ' Ds_Natureza NULL.
        vSQL.AppendLine("       Case ContaContabil.No_Natureza When 1 Then 'CONTAS DE ATIVO'  When 2 Then 'CONTAS DE PASSIVO' When 3 Then 'PATRIMONIO LIQUIDO' When 4 Then 'CONTAS DE RESULTADO' When 5 Then 'CONTAS DE COMPENSACAO' When 9 Then 'OUTRAS' End As Ds_Natureza,")
        ' There are no joins in this file, so the checksum covers only ContaContabil's own
        ' columns.
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ContaContabil")

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Because of Trim, a value of only spaces is treated as absent and adds no predicate.
        If DsContaReferenciadoRFB.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so for case-insensitive matching the bound parameter
            ' must already be upper case. A value without % or _ matches only the whole text.
            vSQL.AppendLine("Upper(ContaContabil.Ds_ContaReferenciadoRFB) Like @DsContaReferenciadoRFB")
        End If

        If DsIdentificacaoContaContabil.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Ds_IdentificacaoContaContabil) Like @DsIdentificacaoContaContabil")
        End If

        If DsIdentificacaoContaContabil2.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Ds_IdentificacaoContaContabil2) Like @DsIdentificacaoContaContabil2")
        End If

        If DsIndicadorConta.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Ds_IndicadorConta) Like @DsIndicadorConta")
        End If

        ' The Date comparison uses equality, so the parameter must equal the stored value exactly,
        ' time of day included.
        If DtInclusaoOuAlteracao<>Nothing Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.Dt_InclusaoOuAlteracao=@DtInclusaoOuAlteracao")
        End If

        If NmContaContabil.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Nm_ContaContabil) Like @NmContaContabil")
        End If

        ' Zero is the "no filter" value here, so a caller cannot filter on a nature code of 0
        ' through this method.
        If NoNatureza <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.No_Natureza=@NoNatureza")
        End If

        ' As with No_Natureza, a level of 0 cannot be used as a filter value.
        If NoNivelConta <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.No_NivelConta=@NoNivelConta")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Reads the same columns as _consultarSQLSelect, filtered on the two key columns. The
    ''' identifier is matched with Upper and LIKE rather than =, so a % or _ in the bound value can
    ''' match more than one account. The ByRef arguments are not modified.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificacaoContaContabil As String) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ContaContabil.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ContaContabil.Ds_ContaReferenciadoRFB,")
        vSQL.AppendLine("       ContaContabil.Ds_IdentificacaoContaContabil,")
        vSQL.AppendLine("       ContaContabil.Ds_IdentificacaoContaContabil2,")
        vSQL.AppendLine("       ContaContabil.Ds_IndicadorConta,")
        vSQL.AppendLine("       ContaContabil.Dt_InclusaoOuAlteracao,")
        vSQL.AppendLine("       ContaContabil.Ic_Sincronizado,")
        vSQL.AppendLine("       ContaContabil.Nm_ContaContabil,")
        vSQL.AppendLine("       ContaContabil.No_Natureza,")
        vSQL.AppendLine("       ContaContabil.No_NivelConta,")
        vSQL.AppendLine("       Case ContaContabil.No_Natureza When 1 Then 'CONTAS DE ATIVO'  When 2 Then 'CONTAS DE PASSIVO' When 3 Then 'PATRIMONIO LIQUIDO' When 4 Then 'CONTAS DE RESULTADO' When 5 Then 'CONTAS DE COMPENSACAO' When 9 Then 'OUTRAS' End As Ds_Natureza,")
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ContaContabil")

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificacaoContaContabil.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Ds_IdentificacaoContaContabil) Like @DsIdentificacaoContaContabil")
        End If


        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns as the keyed read but without Ds_Natureza or the checksum. The key
    ''' is matched the same way, with equality on the user code and Upper/LIKE on the identifier.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificacaoContaContabil As String) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ContaContabil.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ContaContabil.Ds_ContaReferenciadoRFB,")
        vSQL.AppendLine("       ContaContabil.Ds_IdentificacaoContaContabil,")
        vSQL.AppendLine("       ContaContabil.Ds_IdentificacaoContaContabil2,")
        vSQL.AppendLine("       ContaContabil.Ds_IndicadorConta,")
        vSQL.AppendLine("       ContaContabil.Dt_InclusaoOuAlteracao,")
        vSQL.AppendLine("       ContaContabil.Ic_Sincronizado,")
        vSQL.AppendLine("       ContaContabil.Nm_ContaContabil,")
        vSQL.AppendLine("       ContaContabil.No_Natureza,")
        vSQL.AppendLine("       ContaContabil.No_NivelConta")
        vSQL.AppendLine("FROM   ContaContabil")

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificacaoContaContabil.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Ds_IdentificacaoContaContabil) Like @DsIdentificacaoContaContabil")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same table, the same BINARY_CHECKSUM(*) and the same filter as the keyed read. For
    ''' an unchanged row it therefore returns the same No_CheckSum value that read produced, and a
    ''' different value means some column of the row has changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificacaoContaContabil As String) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ContaContabil")

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaContabil.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificacaoContaContabil.Trim <> "" Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("Upper(ContaContabil.Ds_IdentificacaoContaContabil) Like @DsIdentificacaoContaContabil")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Supplies all ten columns from underscored parameters, so the caller must bind every one of
    ''' them, including Dt_InclusaoOuAlteracao and Ic_Sincronizado.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("INSERT INTO ContaContabil")
        vSQL.AppendLine("           (Cd_PessoaUsuaria")
        vSQL.AppendLine("           ,Ds_ContaReferenciadoRFB")
        vSQL.AppendLine("           ,Ds_IdentificacaoContaContabil")
        vSQL.AppendLine("           ,Ds_IdentificacaoContaContabil2")
        vSQL.AppendLine("           ,Ds_IndicadorConta")
        vSQL.AppendLine("           ,Dt_InclusaoOuAlteracao")
        vSQL.AppendLine("           ,Ic_Sincronizado")
        vSQL.AppendLine("           ,Nm_ContaContabil")
        vSQL.AppendLine("           ,No_Natureza")
        vSQL.AppendLine("           ,No_NivelConta)")
        vSQL.AppendLine("VALUES")
        vSQL.AppendLine("           (@Cd_PessoaUsuaria")
        vSQL.AppendLine("           ,@Ds_ContaReferenciadoRFB")
        vSQL.AppendLine("           ,@Ds_IdentificacaoContaContabil")
        vSQL.AppendLine("           ,@Ds_IdentificacaoContaContabil2")
        vSQL.AppendLine("           ,@Ds_IndicadorConta")
        vSQL.AppendLine("           ,@Dt_InclusaoOuAlteracao")
        vSQL.AppendLine("           ,@Ic_Sincronizado")
        vSQL.AppendLine("           ,@Nm_ContaContabil")
        vSQL.AppendLine("           ,@No_Natureza")
        vSQL.AppendLine("           ,@No_NivelConta)")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Every non-key column is overwritten, so the caller must bind current values even for fields
    ''' it does not mean to change. Cd_PessoaUsuaria and Ds_IdentificacaoContaContabil appear only
    ''' in the WHERE clause, so changing an account's identifier requires a delete and a new insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("Update ContaContabil")
        vSQL.AppendLine("SET    Ds_ContaReferenciadoRFB = @Ds_ContaReferenciadoRFB")
        vSQL.AppendLine("      ,Ds_IdentificacaoContaContabil2 = @Ds_IdentificacaoContaContabil2")
        vSQL.AppendLine("      ,Ds_IndicadorConta = @Ds_IndicadorConta")
        vSQL.AppendLine("      ,Dt_InclusaoOuAlteracao = @Dt_InclusaoOuAlteracao")
        vSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        vSQL.AppendLine("      ,Nm_ContaContabil = @Nm_ContaContabil")
        vSQL.AppendLine("      ,No_Natureza = @No_Natureza")
        vSQL.AppendLine("      ,No_NivelConta = @No_NivelConta")
        vSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQL.AppendLine("       And Ds_IdentificacaoContaContabil = @Ds_IdentificacaoContaContabil")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' The delete matches both key columns with equality, not LIKE, so the identifier must be bound
    ''' exactly as stored.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("DELETE ")
        vSQL.AppendLine("FROM   ContaContabil")
        vSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQL.AppendLine("       And Ds_IdentificacaoContaContabil = @Ds_IdentificacaoContaContabil")

        Return vSQL.ToString

    End Function

End Class
