Class RegraProgramaFidelidadeProdutoDALSQL

    ''' <summary>
    ''' Builds a query that returns one row with the next No_Regra for a user and loyalty program.
    ''' For example, if that pair already has rules numbered 1, 2 and 5, Max gives 5 and the query
    ''' returns 6. Both parameters are always present in the WHERE clause, so the caller must bind
    ''' both.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador(CdPessoaUsuaria As Int32, CdRegraProgramaFidelidade As Int32) As String
        Dim SQL As New Text.StringBuilder

        ' When the pair has no rows, Max returns NULL, IsNull turns it into 0, and the result is
        ' 1. Without IsNull, NULL + 1 would come back as NULL.
        SQL.AppendLine("Select IsNull(Max(No_Regra),0) + 1 As No_Regra")
        SQL.AppendLine("From   RegraProgramaFidelidadeProduto")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("And    Cd_RegraProgramaFidelidade = @CdRegraProgramaFidelidade")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Every argument defaults to 0, and 0 means "do not filter on this column". As a result, this
    ''' method cannot filter for a stored value of 0. Only the nonzero arguments produce @
    ''' parameters in the text, so the caller's bound parameters must cover exactly those.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrupoProduto As Int32 = 0,
                                              Optional CdPessoaUsuaria As Int32 = 0,
                                              Optional CdProduto As Int32 = 0,
                                              Optional CdRegraProgramaFidelidade As Int32 = 0,
                                              Optional NoEscopo As Int32 = 0,
                                              Optional NoRegra As Int32 = 0,
                                              Optional NoTipoReferenciaPontuacao As Int32 = 0) As String

        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_GrupoProduto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_Produto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Ic_Sincronizado,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Escopo,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Regra,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Qt_Pontos,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        ' A CASE with no ELSE yields NULL, so a No_Escopo outside 1 to 3 comes back with a NULL
        ' Ds_Escopo. The same applies to a No_TipoReferenciaPontuacao outside 1 and 2 on the next
        ' line.
        SQL.AppendLine("       CASE RegraProgramaFidelidadeProduto.No_Escopo WHEN 1 THEN 'PRODUTO/SERVIÇO ESPECÍFICO' WHEN 2 THEN 'TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO' WHEN 3 THEN 'TODOS OS PRODUTOS' END AS Ds_Escopo,")
        SQL.AppendLine("       Case RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao When 1 then 'QUANTIDADE COMPRADA' When 2 Then 'VALOR COMPRADO' End As Ds_TipoReferenciaPontuacao,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, so an edited row normally
        ' yields a different value. _obterNoCheckSumSQLSelect uses the same FROM and joins, so the
        ' two values are computed over the same column set and can be compared.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RegraProgramaFidelidadeProduto")
        ' The joins are LEFT joins, so a rule with no matching product or group still appears,
        ' with Nm_Produto or Nm_GrupoProduto returned as NULL.
        SQL.AppendLine("       LEFT JOIN Produto  On Produto.Cd_Produto = RegraProgramaFidelidadeProduto.Cd_Produto")
        SQL.AppendLine("       LEFT JOIN GrupoProduto  On GrupoProduto.Cd_GrupoProduto = RegraProgramaFidelidadeProduto.Cd_GrupoProduto")

        ' FlagWhere makes the first active filter emit WHERE and each later one emit And. For
        ' example, CdPessoaUsuaria = 7 and NoEscopo = 2 with the rest at 0 yields "WHERE
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria And No_Escopo=@NoEscopo". With all arguments at 0
        ' there is no WHERE, and every row is returned.
        Dim FlagWhere As Boolean
        If CdGrupoProduto <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_Produto=@CdProduto")
        End If
        If CdRegraProgramaFidelidade <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If
        If NoEscopo <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_Escopo=@NoEscopo")
        End If
        If NoRegra <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_Regra=@NoRegra")
        End If
        ' This is the last optional filter. Each block is independent, so filters can be added or
        ' removed in any order without breaking the WHERE/And sequence.
        If NoTipoReferenciaPontuacao <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao=@NoTipoReferenciaPontuacao")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns and joins as _consultarSQLSelect, but filters only on the three
    ''' columns that update and delete match on. The ByRef arguments are only read here, never
    ''' assigned, so the caller's variables are unchanged. If any of the three is 0, that filter is
    ''' dropped and more than one row can match.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdRegraProgramaFidelidade As Int32, ByRef NoRegra As Int32) As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_GrupoProduto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_Produto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Ic_Sincronizado,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Escopo,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Regra,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Qt_Pontos,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        SQL.AppendLine("       CASE RegraProgramaFidelidadeProduto.No_Escopo WHEN 1 THEN 'PRODUTO/SERVIÇO ESPECÍFICO' WHEN 2 THEN 'TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO' WHEN 3 THEN 'TODOS OS PRODUTOS' END AS Ds_Escopo,")
        SQL.AppendLine("       Case RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao When 1 then 'QUANTIDADE COMPRADA' When 2 Then 'VALOR COMPRADO' End As Ds_TipoReferenciaPontuacao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RegraProgramaFidelidadeProduto")
        SQL.AppendLine("       LEFT JOIN Produto  On Produto.Cd_Produto = RegraProgramaFidelidadeProduto.Cd_Produto")
        SQL.AppendLine("       LEFT JOIN GrupoProduto  On GrupoProduto.Cd_GrupoProduto = RegraProgramaFidelidadeProduto.Cd_GrupoProduto")

        ' Uses the same WHERE/And sequencing as _consultarSQLSelect, restricted to the three key
        ' filters.
        Dim FlagWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRegraProgramaFidelidade <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If
        If NoRegra <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_Regra=@NoRegra")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Reads only the table's own columns, with no joins, descriptive CASE columns or checksum.
    ''' That makes it a lighter lookup for checking whether a row exists. Its column order differs
    ''' from the other selects (Cd_RegraProgramaFidelidade comes before Cd_GrupoProduto), so results
    ''' should be read by column name rather than position.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdRegraProgramaFidelidade As Int32, ByRef NoRegra As Int32) As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_GrupoProduto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_Produto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Ic_Sincronizado,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Escopo,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Regra,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Qt_Pontos")
        SQL.AppendLine("FROM   RegraProgramaFidelidadeProduto")

        ' As elsewhere, a zero argument drops its filter. With all three at 0, the statement
        ' returns every row of the table.
        Dim FlagWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRegraProgramaFidelidade <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If
        If NoRegra <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_Regra=@NoRegra")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Has the same shape as _existeSQLSelect, but the third filter is No_Escopo instead of
    ''' No_Regra. It therefore finds rules of a given scope under a user and program, regardless of
    ''' rule number.
    ''' </summary>
    Friend Shared Function _existeRegraProgramaFidelidadeProdutoSQL(ByRef CdPessoaUsuaria As Int32, ByRef CdRegraProgramaFidelidade As Int32, ByRef NoEscopo As Int32) As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_GrupoProduto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Cd_Produto,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Ic_Sincronizado,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Escopo,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_Regra,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.No_TipoReferenciaPontuacao,")
        SQL.AppendLine("       RegraProgramaFidelidadeProduto.Qt_Pontos")
        SQL.AppendLine("FROM   RegraProgramaFidelidadeProduto")

        ' With NoEscopo at 0, this matches every rule of the user and program pair, not just those
        ' of a particular scope.
        Dim FlagWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRegraProgramaFidelidade <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If
        If NoEscopo <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_Escopo=@NoEscopo")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum, using the same FROM, joins and key filters as _obterSQLSelect. A
    ''' value read earlier through that select can therefore be compared with this one to tell
    ''' whether the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdRegraProgramaFidelidade As Int32, ByRef NoRegra As Int32) As String

        'PROCEDIMENTO QUE VALIDA A VERSÃO DO OBJETO
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RegraProgramaFidelidadeProduto")
        SQL.AppendLine("       LEFT JOIN Produto  On Produto.Cd_Produto = RegraProgramaFidelidadeProduto.Cd_Produto")
        SQL.AppendLine("       LEFT JOIN GrupoProduto  On GrupoProduto.Cd_GrupoProduto = RegraProgramaFidelidadeProduto.Cd_GrupoProduto")

        ' A zero argument drops its filter here too. With a filter missing, the query can return
        ' several checksums instead of one.
        Dim FlagWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRegraProgramaFidelidade <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If
        If NoRegra <> 0 Then
            If Not FlagWhere Then
                SQL.AppendLine("WHERE    ")
                FlagWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RegraProgramaFidelidadeProduto.No_Regra=@NoRegra")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Supplies all nine table columns, including No_Regra, whose value comes from the caller. The
    ''' query from _consultarSQLSelectIdentificador returns the next unused number for a user and
    ''' program.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New Text.StringBuilder

        ' The column list and the VALUES list must stay in the same order. Adding a column means
        ' adding it to both lists, along with a matching @ parameter.
        SQL.AppendLine("INSERT INTO RegraProgramaFidelidadeProduto")
        SQL.AppendLine("           (Cd_GrupoProduto")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Cd_RegraProgramaFidelidade")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Escopo")
        SQL.AppendLine("           ,No_Regra")
        SQL.AppendLine("           ,No_TipoReferenciaPontuacao")
        SQL.AppendLine("           ,Qt_Pontos)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_GrupoProduto")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Cd_RegraProgramaFidelidade")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_Escopo")
        SQL.AppendLine("           ,@No_Regra")
        SQL.AppendLine("           ,@No_TipoReferenciaPontuacao")
        SQL.AppendLine("           ,@Qt_Pontos)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The three matching columns are not in SET, so this statement never changes which rule a row
    ''' represents. If no row matches all three, it affects zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("Update RegraProgramaFidelidadeProduto")
        SQL.AppendLine("SET    Cd_GrupoProduto = @Cd_GrupoProduto")
        SQL.AppendLine("      ,Cd_Produto = @Cd_Produto")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_Escopo = @No_Escopo")
        SQL.AppendLine("      ,No_TipoReferenciaPontuacao = @No_TipoReferenciaPontuacao")
        SQL.AppendLine("      ,Qt_Pontos = @Qt_Pontos")
        ' This WHERE is fixed, unlike the selects, so all three @ parameters must always be bound.
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_RegraProgramaFidelidade = @Cd_RegraProgramaFidelidade")
        SQL.AppendLine("       And No_Regra = @No_Regra")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Deletes only rows matching all three columns together. Because this WHERE is fixed, a zero
    ''' value is compared literally rather than dropped, so it cannot widen the delete to other
    ''' rules.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   RegraProgramaFidelidadeProduto")
        ' These parameter names use underscores, matching insert and update rather than the select
        ' filters.
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_RegraProgramaFidelidade = @Cd_RegraProgramaFidelidade")
        SQL.AppendLine("       And No_Regra = @No_Regra")

        Return SQL.ToString

    End Function

End Class
