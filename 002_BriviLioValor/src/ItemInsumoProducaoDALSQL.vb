' Builds SQL Server command text for the ItemInsumoProducao table as strings with named @
' parameters; nothing here opens a connection or binds values, so the caller must supply every
' parameter that appears in the returned text. The four SELECT builders share one pattern: each
' key argument equal to zero adds no filter, and a local Where flag decides whether the next
' condition opens with WHERE or continues with And. The INSERT, UPDATE and DELETE texts are fixed
' and name their parameters with an underscore (@Cd_Produto), unlike the SELECT filters
' (@CdProduto), so callers bind different names for reads and writes.
Imports System.Text
Friend Class ItemInsumoProducaoDALSQL


    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProducaoProduto As Integer = 0, Optional ByVal CdProduto As Integer = 0) As String

        Dim SQL As New StringBuilder
        ' Starts as False, so the first non-zero key emits WHERE and any later one emits And; the
        ' three blocks must keep this shared flag for the text to stay valid.
        Dim Where As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemInsumoProducao.Cd_Kardex,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_ProducaoProduto,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_Produto,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_ProdutoProduzido,")
        SQL.AppendLine("       ItemInsumoProducao.Ic_Sincronizado,")
        SQL.AppendLine("       ItemInsumoProducao.Qt_Unidade,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        ' BINARY_CHECKSUM(*) is computed over every column of the joined row, including the
        ' Produto columns, so a change to the product record also changes this value.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemInsumoProducao")
        ' The inner join drops any item whose Cd_Produto has no row in Produto, so such items
        ' never appear in these results.
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemInsumoProducao.Cd_Produto")


        If CdPessoaUsuaria <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        ' Same pattern as the block above; whether it gets WHERE or And depends only on whether
        ' CdPessoaUsuaria was non-zero.
        If CdProducaoProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_ProducaoProduto=@CdProducaoProduto")

        End If


        If CdProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_Produto=@CdProduto")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys are required; they are
    ''' passed ByRef and never assigned, so the caller's variables are left unchanged, and a zero
    ''' key still removes its filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder
        Dim Where As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemInsumoProducao.Cd_Kardex,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_ProducaoProduto,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_Produto,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_ProdutoProduzido,")
        SQL.AppendLine("       ItemInsumoProducao.Ic_Sincronizado,")
        SQL.AppendLine("       ItemInsumoProducao.Qt_Unidade,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemInsumoProducao")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemInsumoProducao.Cd_Produto")


        If CdPessoaUsuaria <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        If CdProducaoProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_ProducaoProduto=@CdProducaoProduto")

        End If


        If CdProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_Produto=@CdProduto")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Unlike the other SELECT builders, this text has no join, no Nm_Produto and no checksum, so
    ''' it also finds items whose product row is missing, which the joined queries would not return.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder
        Dim Where As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemInsumoProducao.Cd_Kardex,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_ProducaoProduto,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_Produto,")
        SQL.AppendLine("       ItemInsumoProducao.Cd_ProdutoProduzido,")
        SQL.AppendLine("       ItemInsumoProducao.Ic_Sincronizado,")
        ' No trailing comma here because this is the last selected column; adding a column after
        ' it requires adding one.
        SQL.AppendLine("       ItemInsumoProducao.Qt_Unidade")
        SQL.AppendLine("FROM   ItemInsumoProducao")


        If CdPessoaUsuaria <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        If CdProducaoProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_ProducaoProduto=@CdProducaoProduto")

        End If


        If CdProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_Produto=@CdProduto")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns one checksum row per matching item rather than a single aggregate, and uses the same
    ''' join and filters as _obterSQLSelect so both queries cover the same rows.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder
        Dim Where As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemInsumoProducao")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemInsumoProducao.Cd_Produto")


        If CdPessoaUsuaria <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        If CdProducaoProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_ProducaoProduto=@CdProducaoProduto")

        End If


        If CdProduto <> 0 Then

            If Not Where Then

                SQL.AppendLine("WHERE    ")
                Where = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("ItemInsumoProducao.Cd_Produto=@CdProduto")

        End If

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ItemInsumoProducao")
        SQL.AppendLine("           (Cd_Kardex")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_ProducaoProduto")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Cd_ProdutoProduzido")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Qt_Unidade)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Kardex")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_ProducaoProduto")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Cd_ProdutoProduzido")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Qt_Unidade)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Rows are located by the three key columns, which are not themselves changed; if no row has
    ''' that key combination, the statement affects zero rows rather than failing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ItemInsumoProducao")
        SQL.AppendLine("SET    Cd_Kardex = @Cd_Kardex")
        SQL.AppendLine("      ,Cd_ProdutoProduzido = @Cd_ProdutoProduzido")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_ProducaoProduto = @Cd_ProducaoProduto")
        ' All three key conditions are always present here, so a zero key matches only rows that
        ' store zero and does not act as a wildcard the way it does in the SELECT builders.
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Deletes by the same three-column key as the UPDATE and needs all three parameters bound;
    ''' with no zero-skipping logic, it can only remove rows matching that exact key combination.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ItemInsumoProducao")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_ProducaoProduto = @Cd_ProducaoProduto")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return SQL.ToString

    End Function

End Class
