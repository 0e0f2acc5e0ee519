Friend Class ProdutoEmInventarioDeEstoqueDALSQL
#Region "Funções Públicas"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New Text.StringBuilder

        Return sql.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional CdInventarioDeEstoque As Integer = 0,
                                        Optional CdPessoaUsuaria As Integer = 0,
                                        Optional CdProduto As Integer = 0) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_Produto,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_Diferenca,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_EstoqueFisico,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_EstoqueSistema,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_Kardex,")
        ' BINARY_CHECKSUM(*) gives each row a No_CheckSum computed from its columns;
        ' _obterNoCheckSumSQLSelect recomputes it over the same FROM clause, so an unchanged row
        ' yields the same value both times.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoEmInventarioDeEstoque")
        ' Inner joins drop any inventory row whose product, matched on both user and product code,
        ' or whose product group has no row, so such rows never reach this result.
        sql.AppendLine("       INNER Join Produto ON Produto.Cd_PessoaUsuaria = ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria")
        sql.AppendLine(vbTab & "                      And Produto.Cd_Produto = ProdutoEmInventarioDeEstoque.Cd_Produto")
        sql.AppendLine("       INNER Join GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")

        ' Starts False; the first nonzero filter emits WHERE and sets it, and every later filter
        ' emits And instead, which keeps the clause valid for any subset of filters.
        Dim existeWhere As Boolean

        If CdInventarioDeEstoque <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys must be passed; ByRef
    ''' changes nothing for the caller because none is assigned. A key passed as 0 is dropped from
    ''' the WHERE, so the query can then match more than one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim sql As New Text.StringBuilder


        sql.AppendLine("SELECT GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_Produto,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_Diferenca,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_EstoqueFisico,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_EstoqueSistema,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_Kardex,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoEmInventarioDeEstoque")
        sql.AppendLine("       INNER Join Produto ON Produto.Cd_PessoaUsuaria = ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria")
        sql.AppendLine(vbTab & "                      And Produto.Cd_Produto = ProdutoEmInventarioDeEstoque.Cd_Produto")
        sql.AppendLine("       INNER Join GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")

        Dim existeWhere As Boolean

        If CdInventarioDeEstoque <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns key and value columns without the checksum; the inner joins still apply, so a row
    ''' whose product or group is missing is not found. Cd_PessoaUsuaria comes before
    ''' Cd_InventarioDeEstoque here, which matters to callers reading columns by position.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_Produto,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_Diferenca,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_EstoqueFisico,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Qt_EstoqueSistema,")
        sql.AppendLine("       ProdutoEmInventarioDeEstoque.Cd_Kardex")
        sql.AppendLine("FROM   ProdutoEmInventarioDeEstoque")
        sql.AppendLine("       INNER Join Produto ON Produto.Cd_PessoaUsuaria = ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria")
        sql.AppendLine(vbTab & "                      And Produto.Cd_Produto = ProdutoEmInventarioDeEstoque.Cd_Produto")
        sql.AppendLine("       INNER Join GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")

        Dim existeWhere As Boolean

        If CdInventarioDeEstoque <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Selects only the checksum but keeps the FROM, joins and filters of _obterSQLSelect, so
    ''' BINARY_CHECKSUM(*) covers the same columns and matches that query's No_CheckSum for an
    ''' unchanged row. With all keys 0 it returns one value per joined row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoEmInventarioDeEstoque")
        sql.AppendLine("       INNER Join Produto ON Produto.Cd_PessoaUsuaria = ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria")
        sql.AppendLine(vbTab & "                      And Produto.Cd_Produto = ProdutoEmInventarioDeEstoque.Cd_Produto")
        sql.AppendLine("       INNER Join GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")

        Dim existeWhere As Boolean

        If CdInventarioDeEstoque <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoEmInventarioDeEstoque.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Cd_Kardex is not among the inserted columns; it is written only by _consultarSQLUpdate.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("INSERT INTO ProdutoEmInventarioDeEstoque")
        sql.AppendLine("           (Cd_InventarioDeEstoque")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Qt_Diferenca")
        sql.AppendLine("           ,Qt_EstoqueFisico")
        sql.AppendLine("           ,Qt_EstoqueSistema)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_InventarioDeEstoque")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Qt_Diferenca")
        sql.AppendLine("           ,@Qt_EstoqueFisico")
        sql.AppendLine("           ,@Qt_EstoqueSistema)")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' The three key columns appear only in the WHERE, so an update can change quantities, the sync
    ''' flag and Cd_Kardex but never move a row to another inventory, user or product; a key with no
    ''' match updates zero rows without error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update ProdutoEmInventarioDeEstoque")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Diferenca = @Qt_Diferenca")
        sql.AppendLine("      ,Qt_EstoqueFisico = @Qt_EstoqueFisico")
        sql.AppendLine("      ,Qt_EstoqueSistema = @Qt_EstoqueSistema")
        sql.AppendLine("      ,Cd_Kardex = @Cd_Kardex")
        sql.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' No optional filtering here, unlike the select builders: all three key parameters must be
    ''' bound, and only rows matching all of them are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ProdutoEmInventarioDeEstoque")
        sql.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update ProdutoEmInventarioDeEstoque")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Diferenca")
        sql.AppendLine("      ,Qt_EstoqueFisico")
        sql.AppendLine("      ,Qt_EstoqueSistema")
        sql.AppendLine("      ,Cd_Kardex")
        ' Identifies rows by the same three underscored key parameters as the update and delete
        ' statements.
        sql.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Stores the table's current row count, not a content hash, as No_CheckSum in the
    ''' CheckSumTabela row named for this table; if that row does not exist nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ProdutoEmInventarioDeEstoque)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ProdutoEmInventarioDeEstoque'")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns live count minus stored count: with 10 rows recorded and one insert since the last
    ''' refresh the result is 1, after a delete without refresh it is -1. A missing CheckSumTabela
    ''' row makes the subquery NULL, and therefore the whole result NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ProdutoEmInventarioDeEstoque') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ProdutoEmInventarioDeEstoque")

        Return sql.ToString
    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Diferenca")
        sql.AppendLine("      ,Qt_EstoqueFisico")
        sql.AppendLine("      ,Qt_EstoqueSistema")
        sql.AppendLine("      ,Cd_Kardex")
        ' Filters on the same key parameters as _selectUpDateCheckSumDeRegistroPAFSQL.
        sql.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function
#End Region
End Class
