''' <summary>
''' Builds SQL text for the ItemComboProduto table and returns it as strings. No method here opens a
''' connection or runs a query, so callers must execute the text and bind every @ parameter it
''' names. The select builders share one pattern: each nonzero key argument adds an equality filter,
''' with the first one opening WHERE and later ones joined with And. Insert, update and delete
''' address one row by the full key of combo, user and product. The PAF helpers stamp and later
''' verify a checksum per row and a row count per table, so a stamp must follow each write for the
''' matching check to return zero.
''' </summary>
Friend Class ItemComboProdutoDALSQL

#Region "SELECT"


    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Return New Text.StringBuilder().ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdComboProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("SELECT ")
        objSQL.AppendLine("       ItemComboProduto.Cd_ComboProduto,")
        objSQL.AppendLine("       ItemComboProduto.Cd_PessoaUsuaria,")
        objSQL.AppendLine("       ItemComboProduto.Cd_Produto,")
        objSQL.AppendLine("       ItemComboProduto.Ic_Sincronizado,")
        objSQL.AppendLine("       ItemComboProduto.Qt_Unidade,")
        objSQL.AppendLine("       ItemComboProduto.Vl_Desconto,")
        objSQL.AppendLine("       Produto.Nm_Produto,")
        objSQL.AppendLine("       PrecoProduto.Vl_Preco As Vl_ItemProduto,")
        ' The line total is price times quantity minus quantity times unit discount, with nulls
        ' read as zero. For example, price 10, quantity 3 and discount 2 give 30 - 6 = 24. A
        ' missing price (no PrecoProduto row, kept by the LEFT JOIN) makes the first term 0, and a
        ' null quantity makes the whole total 0.
        objSQL.AppendLine("       ((IsNull(PrecoProduto.Vl_Preco * IsNull(ItemComboProduto.Qt_Unidade,0),0) - IsNull(ItemComboProduto.Qt_Unidade,0) * IsNull(ItemComboProduto.Vl_Desconto,0))) As Vl_TotalItem,")
        ' BINARY_CHECKSUM(*) hashes every column of the joined tables, so its value shifts when
        ' the item, its product or its price row changes.
        objSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        objSQL.AppendLine("FROM   ItemComboProduto")
        ' The INNER JOIN drops items with no product row for the same user, while the LEFT JOIN
        ' below keeps items that have no price.
        objSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemComboProduto.Cd_PessoaUsuaria")
        objSQL.AppendLine("                               And Produto.Cd_Produto = ItemComboProduto.Cd_Produto")
        objSQL.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        objSQL.AppendLine("       " & vbTab & "                         And PrecoProduto.Cd_Produto = Produto.Cd_Produto")

        ' Tracks whether WHERE has been written yet. It starts False, so the first nonzero key
        ' opens the clause and each later one adds And. For example, combo 0, user 5 and product 7
        ' yield WHERE on Cd_PessoaUsuaria followed by And on Cd_Produto.
        Dim marcador As Boolean

        If CdComboProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If

        If CdPessoaUsuaria <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_Produto=@CdProduto")
        End If


        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same statement and filter rules as _consultarSQLSelect, but every key argument is
    ''' required. Passing zero still drops that filter rather than matching rows whose key is zero.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("SELECT ")
        objSQL.AppendLine("       ItemComboProduto.Cd_ComboProduto,")
        objSQL.AppendLine("       ItemComboProduto.Cd_PessoaUsuaria,")
        objSQL.AppendLine("       ItemComboProduto.Cd_Produto,")
        objSQL.AppendLine("       ItemComboProduto.Ic_Sincronizado,")
        objSQL.AppendLine("       ItemComboProduto.Qt_Unidade,")
        objSQL.AppendLine("       ItemComboProduto.Vl_Desconto,")
        objSQL.AppendLine("       Produto.Nm_Produto,")
        objSQL.AppendLine("       PrecoProduto.Vl_Preco As Vl_ItemProduto,")
        objSQL.AppendLine("       ((IsNull(PrecoProduto.Vl_Preco * IsNull(ItemComboProduto.Qt_Unidade,0),0) - IsNull(ItemComboProduto.Qt_Unidade,0) * IsNull(ItemComboProduto.Vl_Desconto,0))) As Vl_TotalItem,")
        objSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        objSQL.AppendLine("FROM   ItemComboProduto")
        objSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemComboProduto.Cd_PessoaUsuaria")
        objSQL.AppendLine("                               And Produto.Cd_Produto = ItemComboProduto.Cd_Produto")
        objSQL.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        objSQL.AppendLine("                             And PrecoProduto.Cd_Produto = Produto.Cd_Produto")

        Dim marcador As Boolean

        If CdComboProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If

        If CdPessoaUsuaria <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_Produto=@CdProduto")
        End If


        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Reads only ItemComboProduto columns with no joins, so a row is found even when its product
    ''' or price is absent. Filters follow the same rule where zero means the filter is left out.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("Select ")
        objSQL.AppendLine("       ItemComboProduto.Cd_PessoaUsuaria,")
        objSQL.AppendLine("       ItemComboProduto.Cd_ComboProduto,")
        objSQL.AppendLine("       ItemComboProduto.Cd_Produto,")
        objSQL.AppendLine("       ItemComboProduto.Ic_Sincronizado,")
        objSQL.AppendLine("       ItemComboProduto.Qt_Unidade,")
        objSQL.AppendLine("       ItemComboProduto.Vl_Desconto")
        objSQL.AppendLine("FROM   ItemComboProduto")
        Dim marcador As Boolean

        If CdComboProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If

        If CdPessoaUsuaria <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_Produto=@CdProduto")
        End If


        Return objSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum column. Only Produto is joined, so this value covers item and
    ''' product columns but not price. It is therefore computed over a different column set than
    ''' No_CheckSum in the two full selects.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("Select ")
        objSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        objSQL.AppendLine("FROM   ItemComboProduto")
        objSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemComboProduto.Cd_PessoaUsuaria")
        objSQL.AppendLine("                          And Produto.Cd_Produto = ItemComboProduto.Cd_Produto")

        Dim marcador As Boolean

        If CdComboProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If

        If CdPessoaUsuaria <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If (Not marcador) Then
                objSQL.AppendLine("WHERE    ")
                marcador = True
            Else
                objSQL.AppendLine("         And ")
            End If
            objSQL.AppendLine("ItemComboProduto.Cd_Produto=@CdProduto")
        End If

        Return objSQL.ToString()
    End Function

#End Region

#Region "UPDATE"

    Friend Shared Function _consultarSQLInsert() As String

        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("INSERT INTO ItemComboProduto")
        objSQL.AppendLine("           (Cd_ComboProduto")
        objSQL.AppendLine("           ,Cd_PessoaUsuaria")
        objSQL.AppendLine("           ,Cd_Produto")
        objSQL.AppendLine("           ,Ic_Sincronizado")
        objSQL.AppendLine("           ,Qt_Unidade")
        objSQL.AppendLine("           ,Vl_Desconto)")
        objSQL.AppendLine("VALUES")
        objSQL.AppendLine("           (@Cd_ComboProduto")
        objSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        objSQL.AppendLine("           ,@Cd_Produto")
        objSQL.AppendLine("           ,@Ic_Sincronizado")
        objSQL.AppendLine("           ,@Qt_Unidade")
        objSQL.AppendLine("           ,@Vl_Desconto)")
        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Changes only the three non-key columns. The key triple in the WHERE selects the row, so key
    ''' values cannot be changed through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("Update ItemComboProduto")
        objSQL.AppendLine("Set    Ic_Sincronizado = @Ic_Sincronizado")
        objSQL.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        objSQL.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        objSQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        objSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        objSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Removes the row matching the full key. All three parameters must be bound, since none is
    ''' optional here.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("DELETE ")
        objSQL.AppendLine("FROM   ItemComboProduto")
        objSQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        objSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        objSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return objSQL.ToString
    End Function


    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed string literal plus the three non-key columns
    ''' of one row. Run it after each insert or update of that row so that
    ''' _selectValidarCheckSumDeRegistroPAFSQL returns zero until those columns change again.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("Update ItemComboProduto")
        objSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        objSQL.AppendLine("      ,Qt_Unidade")
        objSQL.AppendLine("      ,Vl_Desconto)")
        objSQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        objSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        objSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Records the table's current row count, not a hash, in the CheckSumTabela row named
    ''' ItemComboProduto. If that row does not exist, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim objSQL As New Text.StringBuilder

        objSQL.AppendLine("UPDATE CheckSumTabela")
        objSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ItemComboProduto)")
        objSQL.AppendLine("WHERE  Nm_Tabela = 'ItemComboProduto'")
        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count: a stored 10 with 12 rows now gives 2,
    ''' and zero means the counts match. If the CheckSumTabela row is missing, the subquery is NULL
    ''' and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim objSQL As New Text.StringBuilder

        objSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        objSQL.AppendLine("                             FROM   CheckSumTabela")
        objSQL.AppendLine("                            WHERE  Nm_Tabela = 'ItemComboProduto') As Qt_DiferencaCheckSum")
        objSQL.AppendLine("FROM   ItemComboProduto")

        Return objSQL.ToString
    End Function

    ''' <summary>
    ''' Recomputes the same expression the record stamp uses and subtracts it from the stored value.
    ''' Zero means Ic_Sincronizado, Qt_Unidade and Vl_Desconto match what was stamped, and a key
    ''' with no row returns no result row. Key columns are outside the checksum.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim objSQL As New Text.StringBuilder()

        objSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        objSQL.AppendLine("      ,Qt_Unidade")
        objSQL.AppendLine("      ,Vl_Desconto)")
        objSQL.AppendLine("FROM   ItemComboProduto")
        objSQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        objSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        objSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return objSQL.ToString
    End Function

#End Region

End Class
