' Builds SQL Server command text for the NegociacaoDePrecoProduto table and returns it as strings;
' nothing is executed here and no state is kept between calls, since each function fills its own
' StringBuilder. The select builders share one filtering pattern: each key argument that is
' nonzero adds a condition, and a zero argument adds none. Conditions use parameter names without
' underscores (@CdProduto), while the insert, update and delete texts use underscored names
' (@Cd_Produto). The caller must bind exactly the names present in the returned text before
' running it.
Imports System.Text

Friend Class NegociacaoDePrecoProdutoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder()

        Return sql.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional CdNegociacaoDePreco As Integer = 0, Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdProduto As Integer = 0, Optional NoTipoNegociacao As Integer = 0) As String
        Dim sql As New StringBuilder()
        ' Starts False. It records whether WHERE has already been written, so the first active
        ' filter opens the clause and each later one is prefixed with And.
        Dim indFiltro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_NegociacaoDePreco,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_PessoaUsuaria,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_Produto,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Ic_Sincronizado,")
        sql.AppendLine("       NegociacaoDePrecoProduto.No_TipoNegociacao,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Vl_Negociacao,")
        sql.AppendLine("       PrecoProduto.Vl_Preco,")
        sql.AppendLine("       Produto.Nm_Produto,")
        ' Maps the codes 11, 12, 21, 22, 30 and 31 to labels. The CASE has no ELSE, so any other
        ' code yields NULL in Ds_TipoNegociacao.
        sql.AppendLine("       Case NegociacaoDePrecoProduto.No_TipoNegociacao When 11 Then 'DESCONTO PERCENTUAL' When 12 Then 'DESCONTO VALOR' When 21 Then 'ACRESCIMO PERCENTUAL' When 22 Then 'ACRESCIMO VALOR' When 30 Then 'PREÇO FIXO' When 31 Then 'ULTIMO CUSTO' End Ds_TipoNegociacao,")
        sql.AppendLine("       Produto.Nm_Produto,")
        ' Derives the sale price from the negotiation type, rounding to 3 decimals for types 11 to
        ' 22. With Vl_Preco 50 and Vl_Negociacao 10, type 11 gives 45, 12 gives 40, 21 gives 55
        ' and 22 gives 60. Type 30 returns Vl_Negociacao unchanged and 31 returns
        ' Produto.Vl_CustoMedio. Any other code yields NULL.
        sql.AppendLine("       Case NegociacaoDePrecoProduto.No_TipoNegociacao When 11 Then ROUND(PrecoProduto.Vl_Preco - (PrecoProduto.Vl_Preco * (NegociacaoDePrecoProduto.Vl_Negociacao / 100)),3)")
        sql.AppendLine("                                                       When 12 Then ROUND((PrecoProduto.Vl_Preco - NegociacaoDePrecoProduto.Vl_Negociacao),3)")
        sql.AppendLine("                                                       When 21 Then  ROUND(PrecoProduto.Vl_Preco + (PrecoProduto.Vl_Preco * (NegociacaoDePrecoProduto.Vl_Negociacao / 100)),3)")
        sql.AppendLine("                                                       When 22 Then  ROUND(PrecoProduto.Vl_Preco + NegociacaoDePrecoProduto.Vl_Negociacao,3)")
        sql.AppendLine("                                                       When 30 Then  NegociacaoDePrecoProduto.Vl_Negociacao")
        sql.AppendLine("                                                       When 31 Then  Produto.Vl_CustoMedio")
        sql.AppendLine("       End As Vl_PrecoVenda,")
        ' SQL Server's BINARY_CHECKSUM(*) computes a checksum over the columns of the tables in
        ' FROM, and it is returned alongside the data as No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NegociacaoDePrecoProduto")
        ' The INNER JOIN drops negotiation rows that have no Produto row with the same
        ' Cd_PessoaUsuaria and Cd_Produto.
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria And Produto.Cd_Produto = NegociacaoDePrecoProduto.Cd_Produto")
        ' The LEFT JOIN keeps rows with no price, leaving Vl_Preco NULL; types 11 to 22 then
        ' compute a NULL Vl_PrecoVenda, while types 30 and 31 still get a value. Each matching
        ' PrecoProduto row produces its own output row.
        sql.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                             And PrecoProduto.Cd_Produto = Produto.Cd_Produto")

        ' Each of the four blocks repeats the same step: open WHERE or append And, then add one
        ' equality on a placeholder. Adding a new filter means copying this shape so the indFiltro
        ' bookkeeping stays consistent.
        If CdNegociacaoDePreco <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_Produto=@CdProduto")
        End If
        If NoTipoNegociacao <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.No_TipoNegociacao=@NoTipoNegociacao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same column list and joins as _consultarSQLSelect, but filters on three keys
    ''' only, with no type filter. Zero again means "no filter". The ByRef arguments are only read,
    ''' so the caller's variables are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdProduto As Integer) As String
        Dim sql As New StringBuilder()
        Dim indFiltro As Boolean

        sql.AppendLine("Select ")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_NegociacaoDePreco,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_PessoaUsuaria,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_Produto,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Ic_Sincronizado,")
        sql.AppendLine("       NegociacaoDePrecoProduto.No_TipoNegociacao,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Vl_Negociacao,")
        sql.AppendLine("       PrecoProduto.Vl_Preco,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Case NegociacaoDePrecoProduto.No_TipoNegociacao When 11 Then 'DESCONTO PERCENTUAL' When 12 Then 'DESCONTO VALOR' When 21 Then 'ACRESCIMO PERCENTUAL' When 22 Then 'ACRESCIMO VALOR' When 30 Then 'PREÇO FIXO' When 31 Then 'ULTIMO CUSTO' End Ds_TipoNegociacao,")
        ' Unlike _consultarSQLSelect, these expressions are not rounded. With Vl_Preco 19.99, type
        ' 11 and Vl_Negociacao 15, this returns 16.9915, while the rounded query returns 16.992.
        sql.AppendLine("       Case NegociacaoDePrecoProduto.No_TipoNegociacao When 11 Then PrecoProduto.Vl_Preco - (PrecoProduto.Vl_Preco * (NegociacaoDePrecoProduto.Vl_Negociacao / 100))")
        sql.AppendLine("                                                       When 12 Then (PrecoProduto.Vl_Preco - NegociacaoDePrecoProduto.Vl_Negociacao)")
        sql.AppendLine("                                                       When 21 Then  PrecoProduto.Vl_Preco + (PrecoProduto.Vl_Preco * (NegociacaoDePrecoProduto.Vl_Negociacao / 100))")
        sql.AppendLine("                                                       When 22 Then  PrecoProduto.Vl_Preco + NegociacaoDePrecoProduto.Vl_Negociacao")
        sql.AppendLine("                                                       When 30 Then  NegociacaoDePrecoProduto.Vl_Negociacao")
        sql.AppendLine("                                                       When 31 Then  Produto.Vl_CustoMedio")
        sql.AppendLine("       End As Vl_PrecoVenda,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria And Produto.Cd_Produto = NegociacaoDePrecoProduto.Cd_Produto")
        sql.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                             And PrecoProduto.Cd_Produto = Produto.Cd_Produto")

        If CdNegociacaoDePreco <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Reads NegociacaoDePrecoProduto alone, without joins, so a row is found even when no matching
    ''' Produto or PrecoProduto exists. The same zero-means-no-filter rule applies.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdProduto As Integer) As String
        Dim sql As New StringBuilder()
        Dim indFiltro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_PessoaUsuaria,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_NegociacaoDePreco,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Cd_Produto,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Ic_Sincronizado,")
        sql.AppendLine("       NegociacaoDePrecoProduto.No_TipoNegociacao,")
        sql.AppendLine("       NegociacaoDePrecoProduto.Vl_Negociacao,")
        ' This is the Vl_Preco stored in the negotiation table itself, the column written by the
        ' insert and update texts. It is not PrecoProduto.Vl_Preco, which the other selects read.
        sql.AppendLine("       NegociacaoDePrecoProduto.Vl_Preco")
        sql.AppendLine("FROM   NegociacaoDePrecoProduto")

        If CdNegociacaoDePreco <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns only the checksum column for the filtered rows. FROM joins Produto but not
    ''' PrecoProduto, so the checksum covers a different set of tables than the No_CheckSum produced
    ''' by the two full selects.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdProduto As Integer) As String
        Dim sql As New StringBuilder()
        Dim indFiltro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NegociacaoDePrecoProduto")
        ' The INNER JOIN means a negotiation without a matching product returns no row here.
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria And Produto.Cd_Produto = NegociacaoDePrecoProduto.Cd_Produto")

        If CdNegociacaoDePreco <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NegociacaoDePrecoProduto.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Writes all seven columns, so every underscored parameter must be supplied, including
    ''' Vl_Preco. The three key columns are taken from parameters, so the caller supplies
    ''' Cd_NegociacaoDePreco.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("INSERT INTO NegociacaoDePrecoProduto")
        sql.AppendLine("           (Cd_NegociacaoDePreco")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_TipoNegociacao")
        sql.AppendLine("           ,Vl_Negociacao")
        sql.AppendLine("           ,Vl_Preco)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_NegociacaoDePreco")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_TipoNegociacao")
        sql.AppendLine("           ,@Vl_Negociacao")
        sql.AppendLine("           ,@Vl_Preco)")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Changes only the four non-key columns. The row is located by the full three-part key, and if
    ''' no row matches, nothing is updated and no error is raised by the statement itself.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("Update NegociacaoDePrecoProduto")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_TipoNegociacao = @No_TipoNegociacao")
        sql.AppendLine("      ,Vl_Negociacao = @Vl_Negociacao")
        sql.AppendLine("      ,Vl_Preco = @Vl_Preco")
        sql.AppendLine("WHERE  Cd_NegociacaoDePreco = @Cd_NegociacaoDePreco")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Unlike the select builders, the key conditions are fixed rather than optional: all three key
    ''' parameters are always required, and only the row matching all three is removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("WHERE  Cd_NegociacaoDePreco = @Cd_NegociacaoDePreco")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function

End Class
