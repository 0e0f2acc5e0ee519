''' <summary>
''' Builds, as plain strings, the SQL Server statements that read and maintain report rows in
''' Relatorio, joined to their display place, filter and per-user favorite rows, plus integrity
''' checks on those rows. Each shared method returns text with named @ placeholders, so the caller
''' must create the command and add parameters whose names match exactly the placeholders emitted.
''' The query builders emit some placeholders only when the matching argument is not at its default.
''' Read queries return a BINARY_CHECKSUM that can later be compared with the one from
''' _obterNoCheckSumSQLSelect to see whether a row changed. The PAF statements work in pairs: an
''' update stores a checksum or row count, and a later validate query returns the difference, where
''' zero means unchanged.
''' </summary>
Friend Class RelatorioDALSQL

#Region "Métodos Sql"

    ''' <summary>
    ''' Returns a two-statement batch that must run as one command. The SELECT reads the current
    ''' sequence first, then the UPDATE advances it, so the value returned is the one before the
    ''' increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder()
        ' The new code is made by joining digits as text, not by adding. With No_Sequencial 41 and
        ' Parametro.No_BD 3 the text is "413", converted back to the integer 413. The FROM has no
        ' join condition, so this yields one row only if Parametro holds a single row.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Relatorio'")
        ' Bumps the counter so the next call gets a different number. With the example above, the
        ' next call reads 42 and returns 423.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Relatorio'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the report list query. Zero, -1 (IcAtivo), False and blank or whitespace-only strings
    ''' mean "no filter", so a filter for code 0, for IcAtivo -1 or for a False system flag cannot
    ''' be expressed. String arguments are trimmed before testing, so passing Nothing instead of a
    ''' string raises an exception at .Trim.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdRelatorio As Int32 = 0, Optional CdUsuario As Int32 = 0, Optional ByVal DsAgrupamento As String = "", Optional ByVal DsAplicacao As String = "", Optional ByVal DsRelatorio As String = "", Optional ByVal IcAtivo As Int32 = -1, Optional ByVal NmArquivoRelatorio As String = "", Optional ByVal DsLocalRelatorio As String = "", Optional ByVal IcUtilizadoSistema01 As Boolean = False, Optional ByVal IcUtilizadoSistema05 As Boolean = False) As String
        Dim IcExistemCondicoes As Boolean
        Dim sql As New System.Text.StringBuilder()

        'Caso a consulta seja feita apenas para os favoritos, realizar o join com a tabela RelatorioFavorito e o filtro correto.
        If DsLocalRelatorio = "Favorito" Then
            ' Favorites branch: the only criteria are the fixed ones below, and every other filter
            ' argument is ignored. The caller must always supply @CdPessoaUsuaria and @IcAtivo
            ' here, even when their arguments are left at the defaults.
            sql.AppendLine("SELECT ")
            sql.AppendLine("       Relatorio.Cd_FiltroRelatorio,")
            sql.AppendLine("       Relatorio.Cd_PessoaUsuaria,")
            sql.AppendLine("       Relatorio.Cd_Relatorio,")
            sql.AppendLine("       Relatorio.Ds_Agrupamento,")
            sql.AppendLine("       Relatorio.Ds_Aplicacao,")
            sql.AppendLine("       Relatorio.Ic_Ativo,")
            sql.AppendLine("       Relatorio.Ic_Sincronizado,")
            sql.AppendLine("       Relatorio.Nm_ArquivoRelatorio,")
            sql.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
            sql.AppendLine("       Relatorio.No_ExecutarAntesChamadaRelatorio,")
            sql.AppendLine("       Relatorio.Ic_AlertarSobreFechamentoDiarioAtrasado,")
            sql.AppendLine("       Relatorio.Ds_CamposFiltrosDesabilitar,")
            sql.AppendLine("       Relatorio.Ds_CamposFiltrosObrigatorio,")
            sql.AppendLine("       Relatorio.Ds_CampoFiltroNaoAtribuirParametro,")
            sql.AppendLine("       LocalRelatorioMostrado.Ds_Relatorio,")
            sql.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
            sql.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema01,")
            sql.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema05,")
            sql.AppendLine("       Relatorio.Ic_ExigirSincronizacao,")
            sql.AppendLine("       FiltroRelatorio.Ds_FiltroRelatorio,")
            ' Every row here came through the inner join with RelatorioFavorito, so the favorite
            ' flag is the constant 1.
            sql.AppendLine("       1 As Ic_IncluirOuExcluirRelatorioDoFavorito,")
            ' BINARY_CHECKSUM(*) is taken over the columns of all tables in the FROM, so a change
            ' in the joined rows also changes this value.
            sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
            sql.AppendLine("FROM   Relatorio")
            sql.AppendLine("       INNER JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
            sql.AppendLine("                                        And LocalRelatorioMostrado.Cd_Relatorio = Relatorio.Cd_Relatorio")
            sql.AppendLine("       INNER JOIN FiltroRelatorio On FiltroRelatorio.Cd_FiltroRelatorio = Relatorio.Cd_FiltroRelatorio")
            ' The INNER JOIN keeps only reports that this user has marked as favorite, for this
            ' person.
            sql.AppendLine("       INNER JOIN RelatorioFavorito On RelatorioFavorito.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
            sql.AppendLine("                                   And RelatorioFavorito.Cd_Relatorio = Relatorio.Cd_Relatorio")
            ' CdUsuario is an Int32 appended as a literal rather than a parameter. It lands after
            ' the line break that AppendLine adds, which SQL treats as ordinary whitespace.
            sql.AppendLine("                                   And RelatorioFavorito.Cd_Usuario = ").Append(CdUsuario)
            ' The same placeholder names are used as in the general branch, so one parameter setup
            ' serves both branches for these two fields.
            sql.AppendLine("Where  Relatorio.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            sql.AppendLine("       And Relatorio.Ic_Ativo=@IcAtivo")

        Else
            ' General branch: it lists all reports and marks which ones are favorites of
            ' CdUsuario. Filters are added one by one after the FROM.
            sql.AppendLine("SELECT ")
            sql.AppendLine("       Relatorio.Cd_FiltroRelatorio,")
            sql.AppendLine("       Relatorio.Cd_PessoaUsuaria,")
            sql.AppendLine("       Relatorio.Cd_Relatorio,")
            sql.AppendLine("       Relatorio.Ds_Agrupamento,")
            sql.AppendLine("       Relatorio.Ds_Aplicacao,")
            sql.AppendLine("       Relatorio.Ic_Ativo,")
            sql.AppendLine("       Relatorio.Ic_Sincronizado,")
            sql.AppendLine("       Relatorio.Nm_ArquivoRelatorio,")
            sql.AppendLine("       Relatorio.No_ExecutarAntesChamadaRelatorio,")
            sql.AppendLine("       Relatorio.Ic_AlertarSobreFechamentoDiarioAtrasado,")
            sql.AppendLine("       Relatorio.Ds_CamposFiltrosDesabilitar,")
            sql.AppendLine("       Relatorio.Ic_ExigirSincronizacao,")
            sql.AppendLine("       Relatorio.Ds_CamposFiltrosObrigatorio,")
            sql.AppendLine("       Relatorio.Ds_CampoFiltroNaoAtribuirParametro,")
            sql.AppendLine("       FiltroRelatorio.Ds_FiltroRelatorio,")
            sql.AppendLine("       LocalRelatorioMostrado.Ds_Relatorio,")
            sql.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
            sql.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema01,")
            sql.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema05,")
            ' The LEFT JOIN leaves RelatorioFavorito columns NULL when no favorite row matches,
            ' which turns into 0 here. For example, an unmarked report yields 0 and a marked one
            ' yields 1.
            sql.AppendLine("       Case When RelatorioFavorito.Cd_Relatorio Is NULL Then 0")
            sql.AppendLine("            When Not RelatorioFavorito.Cd_Relatorio Is NULL Then 1")
            sql.AppendLine("       End As Ic_IncluirOuExcluirRelatorioDoFavorito,")
            sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

            sql.AppendLine("FROM   Relatorio")
            sql.AppendLine("       INNER JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
            sql.AppendLine("                                        And LocalRelatorioMostrado.Cd_Relatorio = Relatorio.Cd_Relatorio")
            sql.AppendLine("       INNER JOIN FiltroRelatorio On FiltroRelatorio.Cd_FiltroRelatorio = Relatorio.Cd_FiltroRelatorio")
            ' This is a LEFT JOIN rather than INNER, so reports that are not favorites still
            ' appear.
            sql.AppendLine("       LEFT JOIN RelatorioFavorito On RelatorioFavorito.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
            sql.AppendLine("                                  And RelatorioFavorito.Cd_Relatorio = Relatorio.Cd_Relatorio")
            ' Favorite rows are matched for this user only. A row marked by another user does not
            ' set the flag.
            sql.AppendLine("                                  And RelatorioFavorito.Cd_Usuario = ").Append(CdUsuario)

            ' Each filter uses the same pattern: the first one emitted writes WHERE and sets
            ' IcExistemCondicoes, and every later one writes And. For example, CdPessoaUsuaria 5
            ' with DsAplicacao "X" produces "WHERE Relatorio.Cd_PessoaUsuaria=@CdPessoaUsuaria And
            ' Upper(Relatorio.Ds_Aplicacao) Like @DsAplicacao". With no filters there is no WHERE
            ' at all, and every report is returned.
            If CdPessoaUsuaria <> 0 Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Relatorio.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

            If CdRelatorio <> 0 Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Relatorio.Cd_Relatorio=@CdRelatorio")
            End If

            ' The column is upper-cased before LIKE, so an upper-case parameter value matches
            ' whatever the stored case. Any wildcards must be in the parameter value itself.
            If DsAgrupamento.Trim <> "" Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Upper(Relatorio.Ds_Agrupamento) Like @DsAgrupamento")
            End If

            If DsAplicacao.Trim <> "" Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Upper(Relatorio.Ds_Aplicacao) Like @DsAplicacao")
            End If

            If DsRelatorio.Trim <> "" Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Upper(LocalRelatorioMostrado.Ds_Relatorio) Like @DsRelatorio")
            End If

            ' IcAtivo uses -1, not 0, as "no filter", so 0 can select inactive reports.
            If IcAtivo <> -1 Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Relatorio.Ic_Ativo=@IcAtivo")
            End If

            If NmArquivoRelatorio.Trim <> "" Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("Upper(Relatorio.Nm_ArquivoRelatorio) Like @NmArquivoRelatorio")
            End If

            If DsLocalRelatorio.Trim <> "" Then
                ' This inner check can never be False here, because "Favorito" is handled by the
                ' other branch. It only matters if the outer branching changes.
                If DsLocalRelatorio <> "Favorito" Then
                    If Not IcExistemCondicoes Then
                        sql.AppendLine("WHERE    ")
                        IcExistemCondicoes = True
                    Else
                        sql.AppendLine("         And ")
                    End If
                    sql.AppendLine("Upper(LocalRelatorioMostrado.Ds_LocalRelatorio) Like @DsLocalRelatorio")
                End If
            End If

            ' Only True adds the filter, and the caller then binds @IcUtilizadoSistema01 to True,
            ' so this can restrict to rows used by that system but never to rows not used by it.
            If IcUtilizadoSistema01 = True Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("LocalRelatorioMostrado.Ic_UtilizadoSistema01=@IcUtilizadoSistema01")
            End If

            If IcUtilizadoSistema05 = True Then
                If Not IcExistemCondicoes Then
                    sql.AppendLine("WHERE    ")
                    IcExistemCondicoes = True
                Else
                    sql.AppendLine("         And ")
                End If
                sql.AppendLine("LocalRelatorioMostrado.Ic_UtilizadoSistema05=@IcUtilizadoSistema05")
            End If
        End If

        ' The ordering is shared by both branches. It sorts by the displayed report name from
        ' LocalRelatorioMostrado.
        sql.AppendLine("Order By LocalRelatorioMostrado.Ds_Relatorio")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns one report's full row, with the same columns, checksum and joins as the general
    ''' list. The ByRef parameters are only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdRelatorio As Int32) As String
        Dim IcExistemCondicoes As Boolean
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Relatorio.Cd_FiltroRelatorio,")
        sql.AppendLine("       Relatorio.Cd_PessoaUsuaria,")
        sql.AppendLine("       Relatorio.Cd_Relatorio,")
        sql.AppendLine("       Relatorio.Ds_Agrupamento,")
        sql.AppendLine("       Relatorio.Ds_Aplicacao,")
        sql.AppendLine("       Relatorio.Ic_Ativo,")
        sql.AppendLine("       Relatorio.Ic_Sincronizado,")
        sql.AppendLine("       Relatorio.Nm_ArquivoRelatorio,")
        sql.AppendLine("       Relatorio.No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("       Relatorio.Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("       Relatorio.Ds_CamposFiltrosDesabilitar,")
        sql.AppendLine("       Relatorio.Ic_ExigirSincronizacao,")
        sql.AppendLine("       Relatorio.Ds_CamposFiltrosObrigatorio,")
        sql.AppendLine("       Relatorio.Ds_CampoFiltroNaoAtribuirParametro,")
        sql.AppendLine("       FiltroRelatorio.Ds_FiltroRelatorio,")
        sql.AppendLine("       LocalRelatorioMostrado.Ds_Relatorio,")
        sql.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
        sql.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema01,")
        sql.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema05,")
        ' Here the favorite join has no Cd_Usuario condition, so the flag is 1 when any user has
        ' this report as a favorite. More than one favorite row can also repeat the report row.
        sql.AppendLine("       Case When RelatorioFavorito.Cd_Relatorio Is NULL Then 0")
        sql.AppendLine("            When Not RelatorioFavorito.Cd_Relatorio Is NULL Then 1")
        sql.AppendLine("       End As Ic_IncluirOuExcluirRelatorioDoFavorito,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Relatorio")
        sql.AppendLine("       INNER JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
        sql.AppendLine("                                        And LocalRelatorioMostrado.Cd_Relatorio = Relatorio.Cd_Relatorio")
        sql.AppendLine("       INNER JOIN FiltroRelatorio On FiltroRelatorio.Cd_FiltroRelatorio = Relatorio.Cd_FiltroRelatorio")
        sql.AppendLine("       LEFT JOIN RelatorioFavorito On RelatorioFavorito.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
        sql.AppendLine("                                    And RelatorioFavorito.Cd_Relatorio = Relatorio.Cd_Relatorio")
        ' When both keys are 0 there is no WHERE, and the query returns every report.
        If CdPessoaUsuaria <> 0 Then
            If Not IcExistemCondicoes Then
                sql.AppendLine("WHERE    ")
                IcExistemCondicoes = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Relatorio.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If Not IcExistemCondicoes Then
                sql.AppendLine("WHERE    ")
                IcExistemCondicoes = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Relatorio.Cd_Relatorio=@CdRelatorio")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads Relatorio alone, with no joins, so a report is found even without a
    ''' LocalRelatorioMostrado or FiltroRelatorio row. An empty result means the key pair does not
    ''' exist.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdRelatorio As Int32) As String
        Dim IcExistemCondicoes As Boolean
        Dim sql As New System.Text.StringBuilder()
        ' There is no checksum column in this query, unlike the other reads.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Relatorio.Cd_PessoaUsuaria,")
        sql.AppendLine("       Relatorio.Cd_FiltroRelatorio,")
        sql.AppendLine("       Relatorio.Cd_Relatorio,")
        sql.AppendLine("       Relatorio.Ds_Agrupamento,")
        sql.AppendLine("       Relatorio.Ds_Aplicacao,")
        sql.AppendLine("       Relatorio.Ic_Ativo,")
        sql.AppendLine("       Relatorio.Ic_Sincronizado,")
        sql.AppendLine("       Relatorio.Nm_ArquivoRelatorio,")
        sql.AppendLine("       Relatorio.No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("       Relatorio.Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("       Relatorio.Ds_CamposFiltrosDesabilitar,")
        sql.AppendLine("       Relatorio.Ic_ExigirSincronizacao,")
        sql.AppendLine("       Relatorio.Ds_CamposFiltrosObrigatorio,")
        sql.AppendLine("       Relatorio.Ds_CampoFiltroNaoAtribuirParametro")
        sql.AppendLine("FROM   Relatorio")
        ' The same WHERE/And pattern as above. Passing 0 for a key drops that condition, so 5 and
        ' 0 matches every report of person 5.
        If CdPessoaUsuaria <> 0 Then
            If Not IcExistemCondicoes Then
                sql.AppendLine("WHERE    ")
                IcExistemCondicoes = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Relatorio.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If Not IcExistemCondicoes Then
                sql.AppendLine("WHERE    ")
                IcExistemCondicoes = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Relatorio.Cd_Relatorio=@CdRelatorio")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, over the same FROM and joins as _obterSQLSelect, so it can be
    ''' compared with a No_CheckSum read earlier to detect a change in the meantime.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdRelatorio As Int32) As String
        Dim IcExistemCondicoes As Boolean
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("SELECT ")
        ' The value covers all joined tables, so editing the display place, filter or favorite
        ' rows also changes it.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Relatorio")
        sql.AppendLine("       INNER JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
        sql.AppendLine("                                        And LocalRelatorioMostrado.Cd_Relatorio = Relatorio.Cd_Relatorio")
        sql.AppendLine("       INNER JOIN FiltroRelatorio On FiltroRelatorio.Cd_FiltroRelatorio = Relatorio.Cd_FiltroRelatorio")
        sql.AppendLine("       LEFT JOIN RelatorioFavorito On RelatorioFavorito.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
        sql.AppendLine("                                    And RelatorioFavorito.Cd_Relatorio = Relatorio.Cd_Relatorio")

        If CdPessoaUsuaria <> 0 Then
            If Not IcExistemCondicoes Then
                sql.AppendLine("WHERE    ")
                IcExistemCondicoes = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Relatorio.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If Not IcExistemCondicoes Then
                sql.AppendLine("WHERE    ")
                IcExistemCondicoes = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Relatorio.Cd_Relatorio=@CdRelatorio")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_FiltroRelatorio")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' The values list must stay in the same order as the column list above, since values are
        ' matched by position.
        sql.AppendLine("           (@Cd_FiltroRelatorio")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Relatorio")
        sql.AppendLine("           ,@Ds_Agrupamento")
        sql.AppendLine("           ,@Ds_Aplicacao")
        sql.AppendLine("           ,@Ic_Ativo")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_ArquivoRelatorio")
        sql.AppendLine("           ,@No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,@Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,@Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,@Ic_ExigirSincronizacao")
        sql.AppendLine("           ,@Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("           ,@Ds_CampoFiltroNaoAtribuirParametro)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Updates every editable column of one report. Cd_PessoaUsuaria and Cd_Relatorio form the key
    ''' and are only used in the WHERE, so they cannot be changed here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("Update Relatorio")
        sql.AppendLine("SET    Cd_FiltroRelatorio = @Cd_FiltroRelatorio")
        sql.AppendLine("      ,Ds_Agrupamento = @Ds_Agrupamento")
        sql.AppendLine("      ,Ds_Aplicacao = @Ds_Aplicacao")
        sql.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_ArquivoRelatorio = @Nm_ArquivoRelatorio")
        sql.AppendLine("      ,No_ExecutarAntesChamadaRelatorio = @No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("      ,Ic_AlertarSobreFechamentoDiarioAtrasado = @Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("      ,Ds_CamposFiltrosDesabilitar = @Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("      ,Ic_ExigirSincronizacao =@Ic_ExigirSincronizacao")
        sql.AppendLine("      ,Ds_CamposFiltrosObrigatorio =@Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("      ,Ds_CampoFiltroNaoAtribuirParametro =@Ds_CampoFiltroNaoAtribuirParametro")
        ' Both key parts are required. The same report code under another person is a different
        ' row and is not touched.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes one report by the same two-part key. Only Relatorio is affected by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Relatorio")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores a per-row checksum in No_CheckSumPAF. _selectValidarCheckSumDeRegistroPAFSQL later
    ''' recomputes it, so the list of arguments here and there must stay identical and in the same
    ''' order, or every row will report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("Update Relatorio")
        ' A fixed leading string is mixed into the checksum together with seven columns. Columns
        ' left out, such as No_ExecutarAntesChamadaRelatorio or Ds_CamposFiltrosObrigatorio, can
        ' change without affecting the stored value.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_FiltroRelatorio")
        sql.AppendLine("      ,Ds_Agrupamento")
        sql.AppendLine("      ,Ds_Aplicacao")
        sql.AppendLine("      ,Ic_Ativo")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_ArquivoRelatorio")
        sql.AppendLine("      ,Ic_AlertarSobreFechamentoDiarioAtrasado)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Records the current row count of Relatorio in CheckSumTabela, for
    ''' _selectValidarCheckSumDeTabelaPAFSQL to compare against later. If no CheckSumTabela row has
    ''' Nm_Tabela 'Relatorio', nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder()
        sql.AppendLine("UPDATE CheckSumTabela")
        ' The stored "checksum" for the table is simply the number of rows, so the check detects
        ' added or removed rows but not edits.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Relatorio)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Relatorio'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored one. For example, 12 stored and 13 now gives
    ''' 1, and 11 now gives -1. Zero means the count is unchanged.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder()
        ' If CheckSumTabela has no 'Relatorio' row, the subquery is NULL and so is the whole
        ' difference.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'Relatorio') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Relatorio")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the stored row checksum minus a freshly computed one for a single report. Zero means
    ''' the seven covered columns still match what was stored, and no rows means the key does not
    ''' exist.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder()
        ' A NULL No_CheckSumPAF, meaning never stored, is read as 0, so the result then equals the
        ' negated current checksum and is nonzero unless that checksum happens to be 0.
        sql.AppendLine("SELECT IsNULL(No_ChecksumPAF,0) - BINARY_CHECKSUM('na67ca',Cd_FiltroRelatorio")
        sql.AppendLine("      ,Ds_Agrupamento")
        sql.AppendLine("      ,Ds_Aplicacao")
        sql.AppendLine("      ,Ic_Ativo")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_ArquivoRelatorio")
        sql.AppendLine("      ,Ic_AlertarSobreFechamentoDiarioAtrasado)")
        sql.AppendLine("FROM   Relatorio")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        Return sql.ToString
    End Function

#End Region

End Class
