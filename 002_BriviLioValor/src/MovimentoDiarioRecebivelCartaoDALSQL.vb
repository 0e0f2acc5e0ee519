Friend Class MovimentoDiarioRecebivelCartaoDALSQL

    ''' <summary>
    ''' SQL para selecionar o Identificador (Primary Key)
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim e_SQL As New Text.StringBuilder

        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL de consulta dinâmico dos dados
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAdministradoraCartao As Integer = 0, Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtMovimento As Date = Nothing) As String

        ' Returns the 18 table columns plus a row checksum, narrowed by up to four equality
        ' filters; with every argument left at its default no WHERE clause is written and the
        ' statement returns every row of the table.
        Dim e_SQL As New Text.StringBuilder
        ' Starts False, so the first filter that applies writes WHERE and sets it, and each later
        ' filter writes And instead; for example with only CdBandeiraCartao and DtMovimento
        ' non-default the tail reads WHERE ...Cd_BandeiraCartao=@CdBandeiraCartao, then And, then
        ' ...Dt_Movimento=@DtMovimento.
        Dim WHEREFoiGerado As Boolean

        e_SQL.AppendLine("SELECT ")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Dt_Movimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Ic_Atualizar,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Ic_Sincronizado,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_AjusteRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_AjusteVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_DescontoRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_DescontoVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_RecebidoSemVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_SaldoFinal,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_SaldoInicial,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoAntecipado,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoNaData,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_Venda,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over all columns of the row and returned as
        ' No_CheckSum; it changes when column values change, although two different rows can still
        ' produce the same value.
        e_SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        e_SQL.AppendLine("FROM   MovimentoDiarioRecebivelCartao")


        ' For an Integer, Nothing is 0, so this test reads "argument is not 0": a code of 0 cannot
        ' be told apart from an omitted one and never produces a condition.
        If CdAdministradoraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        If CdBandeiraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' For a Date, Nothing is Date.MinValue including its time part, so only that exact value
        ' skips the filter; any other value, time of day included, is compared for equality
        ' against Dt_Movimento.
        If DtMovimento <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Dt_Movimento=@DtMovimento")
        End If

        ' The text holds @ placeholders only for the filters that were written, so the caller
        ' binds exactly those names; a filter skipped for a default argument has no placeholder to
        ' bind.
        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL de obtenção da entidade
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As String

        ' Produces the same text as _consultarSQLSelect for the same four values; the ByRef
        ' arguments are only read, so the caller's variables stay unchanged. With all four parts
        ' non-default the conditions cover the four columns the update and delete statements use
        ' to address a row, while any part at its default drops out and the result can then span
        ' several rows.
        Dim e_SQL As New Text.StringBuilder
        Dim WHEREFoiGerado As Boolean

        e_SQL.AppendLine("SELECT ")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Dt_Movimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Ic_Atualizar,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Ic_Sincronizado,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_AjusteRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_AjusteVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_DescontoRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_DescontoVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_RecebidoSemVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_SaldoFinal,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_SaldoInicial,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoAntecipado,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoNaData,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_Venda,")
        e_SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        e_SQL.AppendLine("FROM   MovimentoDiarioRecebivelCartao")


        ' Conditions are appended in a fixed order (administradora, bandeira, pessoa, date), which
        ' sets the order of the text but not which rows match.
        If CdAdministradoraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        If CdBandeiraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtMovimento <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Dt_Movimento=@DtMovimento")
        End If

        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL de existência da entidade
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As String

        ' Applies the same filter rules as the other select builders, but the column list ends at
        ' Vl_Venda with no checksum, so the result carries only table columns.
        Dim e_SQL As New Text.StringBuilder
        Dim WHEREFoiGerado As Boolean

        e_SQL.AppendLine("SELECT ")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Dt_Movimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Ic_Atualizar,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Ic_Sincronizado,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_AjusteRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_AjusteVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_DescontoRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_DescontoVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoRecebimento,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_RecebidoSemVenda,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_SaldoFinal,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_SaldoInicial,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoAntecipado,")
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoNaData,")
        ' No trailing comma here because, unlike the other full select, no checksum column
        ' follows.
        e_SQL.AppendLine("       MovimentoDiarioRecebivelCartao.Vl_Venda")
        e_SQL.AppendLine("FROM   MovimentoDiarioRecebivelCartao")


        ' With every argument at its default no WHERE is written, so any non-empty table yields
        ' rows from this query.
        If CdAdministradoraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        If CdBandeiraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtMovimento <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Dt_Movimento=@DtMovimento")
        End If

        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL de obtenção do No_CheckSum do registro
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As String

        ' Selects only the checksum of the matching rows, using the same BINARY_CHECKSUM(*)
        ' expression as the full selects, so an unchanged row yields the same No_CheckSum that
        ' _consultarSQLSelect and _obterSQLSelect return for it.
        Dim e_SQL As New Text.StringBuilder
        Dim WHEREFoiGerado As Boolean

        e_SQL.AppendLine("SELECT ")
        e_SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        e_SQL.AppendLine("FROM   MovimentoDiarioRecebivelCartao")

        ' A key part left at 0 or Date.MinValue drops out here too, so the query then returns one
        ' checksum per matching row instead of a single value.
        If CdAdministradoraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        If CdBandeiraCartao <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtMovimento <> Nothing Then

            If Not WHEREFoiGerado Then
                e_SQL.AppendLine("WHERE    ")
                WHEREFoiGerado = True
            Else
                e_SQL.AppendLine("         And ")
            End If
            e_SQL.AppendLine("MovimentoDiarioRecebivelCartao.Dt_Movimento=@DtMovimento")
        End If

        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL para Inserir o registro no banco de dados
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' Takes no arguments: every value comes from parameters the caller binds, one per column,
        ' all with underscore names such as @Cd_AdministradoraCartao.
        Dim e_SQL As New Text.StringBuilder

        ' The 18 column names and the 18 VALUES placeholders are listed in the same order and pair
        ' up by position, so adding or removing a column means editing both lists as well as the
        ' select column lists.
        e_SQL.AppendLine("INSERT INTO MovimentoDiarioRecebivelCartao")
        e_SQL.AppendLine("           (Cd_AdministradoraCartao")
        e_SQL.AppendLine("           ,Cd_BandeiraCartao")
        e_SQL.AppendLine("           ,Cd_PessoaUsuaria")
        e_SQL.AppendLine("           ,Dt_Movimento")
        e_SQL.AppendLine("           ,Ic_Atualizar")
        e_SQL.AppendLine("           ,Ic_Sincronizado")
        e_SQL.AppendLine("           ,Vl_AjusteRecebimento")
        e_SQL.AppendLine("           ,Vl_AjusteVenda")
        e_SQL.AppendLine("           ,Vl_DescontoRecebimento")
        e_SQL.AppendLine("           ,Vl_DescontoVenda")
        e_SQL.AppendLine("           ,Vl_JurosAntecipacaoRecebimento")
        e_SQL.AppendLine("           ,Vl_JurosAntecipacaoVenda")
        e_SQL.AppendLine("           ,Vl_RecebidoSemVenda")
        e_SQL.AppendLine("           ,Vl_SaldoFinal")
        e_SQL.AppendLine("           ,Vl_SaldoInicial")
        e_SQL.AppendLine("           ,Vl_TotalRecebidoAntecipado")
        e_SQL.AppendLine("           ,Vl_TotalRecebidoNaData")
        e_SQL.AppendLine("           ,Vl_Venda)")
        e_SQL.AppendLine("VALUES")
        e_SQL.AppendLine("           (@Cd_AdministradoraCartao")
        e_SQL.AppendLine("           ,@Cd_BandeiraCartao")
        e_SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        e_SQL.AppendLine("           ,@Dt_Movimento")
        e_SQL.AppendLine("           ,@Ic_Atualizar")
        e_SQL.AppendLine("           ,@Ic_Sincronizado")
        e_SQL.AppendLine("           ,@Vl_AjusteRecebimento")
        e_SQL.AppendLine("           ,@Vl_AjusteVenda")
        e_SQL.AppendLine("           ,@Vl_DescontoRecebimento")
        e_SQL.AppendLine("           ,@Vl_DescontoVenda")
        e_SQL.AppendLine("           ,@Vl_JurosAntecipacaoRecebimento")
        e_SQL.AppendLine("           ,@Vl_JurosAntecipacaoVenda")
        e_SQL.AppendLine("           ,@Vl_RecebidoSemVenda")
        e_SQL.AppendLine("           ,@Vl_SaldoFinal")
        e_SQL.AppendLine("           ,@Vl_SaldoInicial")
        e_SQL.AppendLine("           ,@Vl_TotalRecebidoAntecipado")
        e_SQL.AppendLine("           ,@Vl_TotalRecebidoNaData")
        e_SQL.AppendLine("           ,@Vl_Venda)")

        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL para Alterar o registro no banco de dados
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Overwrites the 14 non-key columns of the addressed row; the four key columns appear only
        ' in the WHERE clause, so this statement never changes them, and when no row matches it
        ' changes nothing rather than raising an error.
        Dim e_SQL As New Text.StringBuilder

        e_SQL.AppendLine("Update MovimentoDiarioRecebivelCartao")
        e_SQL.AppendLine("SET    Ic_Atualizar = @Ic_Atualizar")
        e_SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        e_SQL.AppendLine("      ,Vl_AjusteRecebimento = @Vl_AjusteRecebimento")
        e_SQL.AppendLine("      ,Vl_AjusteVenda = @Vl_AjusteVenda")
        e_SQL.AppendLine("      ,Vl_DescontoRecebimento = @Vl_DescontoRecebimento")
        e_SQL.AppendLine("      ,Vl_DescontoVenda = @Vl_DescontoVenda")
        e_SQL.AppendLine("      ,Vl_JurosAntecipacaoRecebimento = @Vl_JurosAntecipacaoRecebimento")
        e_SQL.AppendLine("      ,Vl_JurosAntecipacaoVenda = @Vl_JurosAntecipacaoVenda")
        e_SQL.AppendLine("      ,Vl_RecebidoSemVenda = @Vl_RecebidoSemVenda")
        e_SQL.AppendLine("      ,Vl_SaldoFinal = @Vl_SaldoFinal")
        e_SQL.AppendLine("      ,Vl_SaldoInicial = @Vl_SaldoInicial")
        e_SQL.AppendLine("      ,Vl_TotalRecebidoAntecipado = @Vl_TotalRecebidoAntecipado")
        e_SQL.AppendLine("      ,Vl_TotalRecebidoNaData = @Vl_TotalRecebidoNaData")
        e_SQL.AppendLine("      ,Vl_Venda = @Vl_Venda")
        ' All four conditions are always written, unlike in the select builders, so a parameter
        ' must be bound for each of them even when its value is 0 or Date.MinValue.
        e_SQL.AppendLine("WHERE  Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
        e_SQL.AppendLine("       And Cd_BandeiraCartao = @Cd_BandeiraCartao")
        e_SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        e_SQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")

        Return e_SQL.ToString

    End Function

    ''' <summary>
    ''' Função que gera o SQL para Apagar o registro no banco de dados
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes the rows whose four key columns equal the bound parameters, using the same WHERE
        ' clause as the update; when no row fits it deletes nothing rather than raising an error.
        Dim e_SQL As New Text.StringBuilder

        e_SQL.AppendLine("DELETE ")
        e_SQL.AppendLine("FROM   MovimentoDiarioRecebivelCartao")
        e_SQL.AppendLine("WHERE  Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
        e_SQL.AppendLine("       And Cd_BandeiraCartao = @Cd_BandeiraCartao")
        e_SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        e_SQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")

        Return e_SQL.ToString

    End Function

End Class
