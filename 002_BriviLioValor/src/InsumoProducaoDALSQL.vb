''' <summary>
''' Builds SQL text for InsumoProducao, whose rows pair a Cd_Produto with a Cd_ProdutoInsumo and a
''' Qt_Unidade for each Cd_PessoaUsuaria. Callers run the strings and bind the @ parameters.
''' Identifiers come from a shared counter that one batch reads and raises inside a transaction. The
''' select builders join Produto twice, once for the product and once, aliased ProdutoInsumo, for
''' the input, and add a WHERE condition for each nonzero argument. Reads return a row-level
''' BINARY_CHECKSUM that _obterNoCheckSumSQLSelect can fetch again to detect changes, while insert,
''' update and delete address a row by the three-column key.
''' </summary>
Class InsumoProducaoDALSQL

    ''' <summary>
    ''' Two statements run in one transaction. The SELECT reads and locks the counter before the
    ''' UPDATE raises it, so the number returned is built from the old value. No_BD is left-padded to two
    ''' digits and appended: counter 57 with No_BD 3 gives '57'+'0'+'3' = 5703, and No_BD 12
    ''' gives 5712.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("BEGIN TRANSACTION")
        ' Replicate supplies 2 minus the length of No_BD zeros. A three-digit No_BD gives a
        ' negative count, for which Replicate returns NULL, and under default null concatenation
        ' the whole number becomes NULL.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK keeps the counter row locked from this read until COMMIT. This
        ' means two batches running together cannot both read the same value before either one
        ' raises it.
        sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ProdutoInsumo'")

        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ProdutoInsumo'")
        sql.AppendLine("COMMIT TRANSACTION")


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Arguments left at 0 add no condition. With all three at 0, the query returns every row whose
    ''' two products both exist in Produto.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdProdutoInsumo As Integer = 0) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       InsumoProducao.Cd_PessoaUsuaria,")
        sql.AppendLine("       InsumoProducao.Cd_Produto,")
        sql.AppendLine("       InsumoProducao.Cd_ProdutoInsumo,")
        sql.AppendLine("       InsumoProducao.Ic_Sincronizado,")
        sql.AppendLine("       InsumoProducao.Qt_Unidade,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoInsumo.Nm_Produto As Nm_ProdutoInsumo,")
        ' _obterNoCheckSumSQLSelect uses the same FROM and joins, so both checksums are taken over
        ' the same row shape and can be compared.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   InsumoProducao")
        ' The INNER JOINs drop any InsumoProducao row whose Cd_Produto or Cd_ProdutoInsumo has no
        ' Produto row. Such rows never appear here, even though _existeSQLSelect, which has no
        ' joins, still finds them.
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = InsumoProducao.Cd_Produto")
        ' Produto is joined a second time under the alias ProdutoInsumo so both names can be read
        ' in one row. The input's name is returned as Nm_ProdutoInsumo so it does not clash with
        ' Nm_Produto.
        sql.AppendLine("       INNER JOIN Produto As ProdutoInsumo On ProdutoInsumo.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo")
        ' The first active filter opens with WHERE and later ones with And. For example,
        ' CdPessoaUsuaria 0, CdProduto 10 and CdProdutoInsumo 25 give WHERE
        ' InsumoProducao.Cd_Produto=@CdProduto And
        ' InsumoProducao.Cd_ProdutoInsumo=@CdProdutoInsumo.
        Dim primeiroWhere As Boolean = False
        If CdPessoaUsuaria <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The filter parameters have no underscore, unlike @Cd_PessoaUsuaria and the other
            ' names in the insert, update and delete statements, so each statement must be bound
            ' by its own names.
            sql.AppendLine("InsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_Produto=@CdProduto")
        End If
        If CdProdutoInsumo <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_ProdutoInsumo=@CdProdutoInsumo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same statement as _consultarSQLSelect, but the arguments are required. They are
    ''' ByRef yet only read, so the caller's values stay as they were.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                              ByRef CdProduto As Integer,
                                              ByRef CdProdutoInsumo As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       InsumoProducao.Cd_PessoaUsuaria,")
        sql.AppendLine("       InsumoProducao.Cd_Produto,")
        sql.AppendLine("       InsumoProducao.Cd_ProdutoInsumo,")
        sql.AppendLine("       InsumoProducao.Ic_Sincronizado,")
        sql.AppendLine("       InsumoProducao.Qt_Unidade,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoInsumo.Nm_Produto As Nm_ProdutoInsumo,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   InsumoProducao")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = InsumoProducao.Cd_Produto")
        sql.AppendLine("       INNER JOIN Produto As ProdutoInsumo On ProdutoInsumo.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo")

        Dim primeiroWhere As Boolean = False

        If CdPessoaUsuaria <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_Produto=@CdProduto")
        End If
        If CdProdutoInsumo <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_ProdutoInsumo=@CdProdutoInsumo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads InsumoProducao alone, with no joins and no checksum. It therefore reports matching
    ''' rows even when a referenced product is missing from Produto.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                               ByRef CdProduto As Integer,
                                               ByRef CdProdutoInsumo As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       InsumoProducao.Cd_PessoaUsuaria,")
        sql.AppendLine("       InsumoProducao.Cd_Produto,")
        sql.AppendLine("       InsumoProducao.Cd_ProdutoInsumo,")
        sql.AppendLine("       InsumoProducao.Ic_Sincronizado,")
        sql.AppendLine("       InsumoProducao.Qt_Unidade")
        sql.AppendLine("FROM   InsumoProducao")

        Dim primeiroWhere As Boolean = False

        If CdPessoaUsuaria <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_Produto=@CdProduto")
        End If
        If CdProdutoInsumo <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_ProdutoInsumo=@CdProdutoInsumo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Keeps the same FROM and both joins as the selects, so the value returned lines up with the
    ''' No_CheckSum read earlier under the same filters. An unequal value shows that the joined row
    ''' now differs.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                        ByRef CdProduto As Integer,
                                                        ByRef CdProdutoInsumo As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   InsumoProducao")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = InsumoProducao.Cd_Produto")
        sql.AppendLine("       INNER JOIN Produto As ProdutoInsumo On ProdutoInsumo.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo")

        Dim primeiroWhere As Boolean = False

        If CdPessoaUsuaria <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_Produto=@CdProduto")
        End If
        If CdProdutoInsumo <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("InsumoProducao.Cd_ProdutoInsumo=@CdProdutoInsumo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Takes all five values from parameters. No key part is generated inside this statement, so
    ''' the caller must supply the full three-column key.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO InsumoProducao")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_ProdutoInsumo")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Qt_Unidade)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_ProdutoInsumo")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Qt_Unidade)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado and Qt_Unidade change. The three key columns only select the row, so no
    ''' key is rewritten here, and a key with no match updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update InsumoProducao")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        sql.AppendLine("       And Cd_ProdutoInsumo = @Cd_ProdutoInsumo")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' All three key parts are required, unlike in the select builders, so only rows matching that
    ''' exact key are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   InsumoProducao")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        sql.AppendLine("       And Cd_ProdutoInsumo = @Cd_ProdutoInsumo")

        Return sql.ToString
    End Function

End Class
