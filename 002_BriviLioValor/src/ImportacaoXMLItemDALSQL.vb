' Builds SQL text for one table and runs nothing itself. The four readers share one column list
' and add a WHERE clause from whichever key arguments are non-zero or non-blank. Insert, update
' and delete expect every column bound by its column name. Two checksums are kept apart:
' No_CheckSum is computed on each read over all twelve stored columns, while No_CheckSumPAF is
' stored in the row and covers the eight data columns only. The table-level PAF pair stores a row
' count in CheckSumTabela and later compares against it.
Imports BriviLio.Valor.Comum

''' <summary>
''' SQL text for ImportacaoXMLItem, one item of an imported NF-e XML (its product, supplier code, CFOP,
''' operation, conversion and ICMS values), keyed by Cd_PessoaUsuaria, Ds_ChaveNfe and No_Item. The selects
''' also bring the product name from Produto. Selects bind @CdPessoaUsuaria, @CdProduto,
''' @CdProdutoFornecedor, @DsChaveNfe and @NoItem; insert, update and delete bind the column names.
''' </summary>
Class ImportacaoXMLItemDALSQL

    ''' <summary>
    ''' The table has a composite key and no sequence of its own, so there is no identifier query.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Nothing is appended, so the builder returns text with no statement in it.
        Dim sql As New Text.StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' A zero code or a blank text leaves its filter out; with none given every row is read.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing, Optional CdProduto As Int32 = Nothing, Optional CdProdutoFornecedor As String = "", Optional DsChaveNfe As String = "", Optional NoItem As Int32 = Nothing) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImportacaoXMLItem.Cd_PessoaUsuaria,")
        sql.AppendLine("       ImportacaoXMLItem.Ds_ChaveNfe,")
        sql.AppendLine("       ImportacaoXMLItem.No_Item,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Produto,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_ProdutoFornecedor,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Cfop,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Operacao,")
        sql.AppendLine("       ImportacaoXMLItem.Tx_Conversao,")
        sql.AppendLine("       ImportacaoXMLItem.Tx_Icms,")
        sql.AppendLine("       ImportacaoXMLItem.Vl_BCIcms,")
        sql.AppendLine("       ImportacaoXMLItem.Vl_PrecoVenda,")
        sql.AppendLine("       ImportacaoXMLItem.Ic_Sincronizado,")
        sql.AppendLine("       Produto.Nm_Produto,")
        ' No_CheckSum covers the key columns and Ic_Sincronizado as well as the data columns.
        ' Marking a row as synchronized therefore changes this value.
        sql.AppendLine("       BINARY_CHECKSUM(ImportacaoXMLItem.Cd_PessoaUsuaria, ImportacaoXMLItem.Ds_ChaveNfe, ImportacaoXMLItem.No_Item, ImportacaoXMLItem.Cd_Produto, ImportacaoXMLItem.Cd_ProdutoFornecedor, ImportacaoXMLItem.Cd_Cfop, ImportacaoXMLItem.Cd_Operacao, ImportacaoXMLItem.Tx_Conversao, ImportacaoXMLItem.Tx_Icms, ImportacaoXMLItem.Vl_BCIcms, ImportacaoXMLItem.Vl_PrecoVenda, ImportacaoXMLItem.Ic_Sincronizado) As No_CheckSum")
        ' NoLock reads without taking shared locks, so the result can include changes that other
        ' transactions have not yet committed.
        sql.AppendLine("FROM   ImportacaoXMLItem With (NoLock)")
        ' Because this is a LEFT JOIN, an item whose product has no Produto row is still returned,
        ' with a NULL Nm_Produto.
        sql.AppendLine("       LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = ImportacaoXMLItem.Cd_PessoaUsuaria And Produto.Cd_Produto = ImportacaoXMLItem.Cd_Produto")
        ' Diretiva becomes True after the first filter is written, so the first filter is preceded
        ' by WHERE and each later one by And. Example: CdProduto 5 and NoItem 2, with the rest
        ' empty, give WHERE, then the Cd_Produto condition, then And, then the No_Item condition,
        ' each on its own line.
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Cd_Produto=@CdProduto")
        End If
        ' Trim makes a value of only spaces count as blank, so it adds no filter.
        If CdProdutoFornecedor.Trim() <> "" Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Cd_ProdutoFornecedor=@CdProdutoFornecedor")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Ds_ChaveNfe=@DsChaveNfe")
        End If
        If NoItem <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.No_Item=@NoItem")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same columns as the general query, but it filters only on the three key columns. With all
    ''' three given, it matches at most the one row that key names. The ByRef arguments are only
    ''' read, never changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImportacaoXMLItem.Cd_PessoaUsuaria,")
        sql.AppendLine("       ImportacaoXMLItem.Ds_ChaveNfe,")
        sql.AppendLine("       ImportacaoXMLItem.No_Item,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Produto,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_ProdutoFornecedor,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Cfop,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Operacao,")
        sql.AppendLine("       ImportacaoXMLItem.Tx_Conversao,")
        sql.AppendLine("       ImportacaoXMLItem.Tx_Icms,")
        sql.AppendLine("       ImportacaoXMLItem.Vl_BCIcms,")
        sql.AppendLine("       ImportacaoXMLItem.Vl_PrecoVenda,")
        sql.AppendLine("       ImportacaoXMLItem.Ic_Sincronizado,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       BINARY_CHECKSUM(ImportacaoXMLItem.Cd_PessoaUsuaria, ImportacaoXMLItem.Ds_ChaveNfe, ImportacaoXMLItem.No_Item, ImportacaoXMLItem.Cd_Produto, ImportacaoXMLItem.Cd_ProdutoFornecedor, ImportacaoXMLItem.Cd_Cfop, ImportacaoXMLItem.Cd_Operacao, ImportacaoXMLItem.Tx_Conversao, ImportacaoXMLItem.Tx_Icms, ImportacaoXMLItem.Vl_BCIcms, ImportacaoXMLItem.Vl_PrecoVenda, ImportacaoXMLItem.Ic_Sincronizado) As No_CheckSum")
        sql.AppendLine("FROM   ImportacaoXMLItem With (NoLock)")
        sql.AppendLine("       LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = ImportacaoXMLItem.Cd_PessoaUsuaria And Produto.Cd_Produto = ImportacaoXMLItem.Cd_Produto")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Ds_ChaveNfe=@DsChaveNfe")
        End If
        If NoItem <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.No_Item=@NoItem")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the table's own columns, with no Produto join and no checksum, so a row counts
    ''' even if its product is missing.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImportacaoXMLItem.Cd_PessoaUsuaria,")
        sql.AppendLine("       ImportacaoXMLItem.Ds_ChaveNfe,")
        sql.AppendLine("       ImportacaoXMLItem.No_Item,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Produto,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_ProdutoFornecedor,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Cfop,")
        sql.AppendLine("       ImportacaoXMLItem.Cd_Operacao,")
        sql.AppendLine("       ImportacaoXMLItem.Tx_Conversao,")
        sql.AppendLine("       ImportacaoXMLItem.Tx_Icms,")
        sql.AppendLine("       ImportacaoXMLItem.Vl_BCIcms,")
        sql.AppendLine("       ImportacaoXMLItem.Vl_PrecoVenda,")
        sql.AppendLine("       ImportacaoXMLItem.Ic_Sincronizado")
        sql.AppendLine("FROM   ImportacaoXMLItem With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Ds_ChaveNfe=@DsChaveNfe")
        End If
        If NoItem <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.No_Item=@NoItem")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same checksum expression as the readers, so a No_CheckSum read earlier can be
    ''' compared with the current value of the same row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(ImportacaoXMLItem.Cd_PessoaUsuaria, ImportacaoXMLItem.Ds_ChaveNfe, ImportacaoXMLItem.No_Item, ImportacaoXMLItem.Cd_Produto, ImportacaoXMLItem.Cd_ProdutoFornecedor, ImportacaoXMLItem.Cd_Cfop, ImportacaoXMLItem.Cd_Operacao, ImportacaoXMLItem.Tx_Conversao, ImportacaoXMLItem.Tx_Icms, ImportacaoXMLItem.Vl_BCIcms, ImportacaoXMLItem.Vl_PrecoVenda, ImportacaoXMLItem.Ic_Sincronizado) As No_CheckSum")
        sql.AppendLine("FROM   ImportacaoXMLItem With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.Ds_ChaveNfe=@DsChaveNfe")
        End If
        If NoItem <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImportacaoXMLItem.No_Item=@NoItem")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' No_CheckSumPAF is not in the column list, so a new row has no stored PAF checksum until its
    ''' own update statement runs.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("INSERT INTO ImportacaoXMLItem")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_ChaveNfe")
        sql.AppendLine("           ,No_Item")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_ProdutoFornecedor")
        sql.AppendLine("           ,Cd_Cfop")
        sql.AppendLine("           ,Cd_Operacao")
        sql.AppendLine("           ,Tx_Conversao")
        sql.AppendLine("           ,Tx_Icms")
        sql.AppendLine("           ,Vl_BCIcms")
        sql.AppendLine("           ,Vl_PrecoVenda")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_ChaveNfe")
        sql.AppendLine("           ,@No_Item")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_ProdutoFornecedor")
        sql.AppendLine("           ,@Cd_Cfop")
        sql.AppendLine("           ,@Cd_Operacao")
        sql.AppendLine("           ,@Tx_Conversao")
        sql.AppendLine("           ,@Tx_Icms")
        sql.AppendLine("           ,@Vl_BCIcms")
        sql.AppendLine("           ,@Vl_PrecoVenda")
        sql.AppendLine("           ,@Ic_Sincronizado)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The key columns appear only in the WHERE clause, so this update cannot move a row to another
    ''' key. Changing the key takes a delete followed by an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update ImportacaoXMLItem")
        sql.AppendLine("SET    Cd_Produto = @Cd_Produto")
        sql.AppendLine("      ,Cd_ProdutoFornecedor = @Cd_ProdutoFornecedor")
        sql.AppendLine("      ,Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("      ,Cd_Operacao = @Cd_Operacao")
        sql.AppendLine("      ,Tx_Conversao = @Tx_Conversao")
        sql.AppendLine("      ,Tx_Icms = @Tx_Icms")
        sql.AppendLine("      ,Vl_BCIcms = @Vl_BCIcms")
        sql.AppendLine("      ,Vl_PrecoVenda = @Vl_PrecoVenda")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")
        sql.AppendLine("       And No_Item = @No_Item")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Removes one row by its full key. The row count stored in CheckSumTabela is not changed here.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ImportacaoXMLItem")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")
        sql.AppendLine("       And No_Item = @No_Item")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The PAF checksum of one row covers its data columns.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Key columns and Ic_Sincronizado are left out of the expression, so synchronizing a row
        ' does not disturb its PAF checksum.
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update ImportacaoXMLItem")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM(Cd_Produto, Cd_ProdutoFornecedor, Cd_Cfop, Cd_Operacao, Tx_Conversao, Tx_Icms, Vl_BCIcms, Vl_PrecoVenda)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")
        sql.AppendLine("       And No_Item = @No_Item")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The stored value is a row count, not a checksum. It counts the whole table with no
    ''' Cd_PessoaUsuaria filter, so every user's rows are included.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ImportacaoXMLItem)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ImportacaoXMLItem'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The result is the current count minus the stored count. For example, 12 stored and 13
    ''' present give 1, and a delete without a refresh gives -1. When CheckSumTabela has no row for
    ''' this table, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                             WHERE  Nm_Tabela = 'ImportacaoXMLItem') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM ImportacaoXMLItem")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The result is 0 while the data columns match the stored checksum, and nonzero after any of
    ''' them changes without a refresh. It is NULL while No_CheckSumPAF has never been set.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT No_CheckSumPAF - BINARY_CHECKSUM(Cd_Produto, Cd_ProdutoFornecedor, Cd_Cfop, Cd_Operacao, Tx_Conversao, Tx_Icms, Vl_BCIcms, Vl_PrecoVenda)")
        sql.AppendLine("FROM   ImportacaoXMLItem")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")
        sql.AppendLine("       And No_Item = @No_Item")
        Return sql.ToString
    End Function

End Class
