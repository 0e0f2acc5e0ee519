''' <summary>
''' Builds the SQL text for reading and writing product mappings in ProdutoImportacaoVendaECF, where
''' each mapping ties a user (Cd_PessoaUsuaria), a sale item code (Cd_ProdutoVendaECF) and an import
''' type to a Produto with a conversion value. The select builders share one filter scheme: each
''' argument left at 0 or empty adds no condition, and every other argument adds one AND-ed equality
''' on a named parameter. Callers must bind only the parameters that appear in the returned text.
''' The write statements (insert, update, delete) take fixed parameter names that match the column
''' names with underscores, unlike the filter parameters. The listing queries and the checksum query
''' share the same joins and filters, so the No_CheckSum each returns is computed over the same
''' joined row for a given mapping.
''' </summary>
Friend Class ProdutoImportacaoVendaECFDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"

#End Region
        Return Sql.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0,
                                               Optional CdProdutoVendaECF As String = "",
                                               Optional CdTipoImportacaoVendaECF As Int32 = 0) As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("SELECT")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_PessoaUsuaria,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_Produto,")
        Sql.AppendLine("       Produto.Nm_Produto,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF,")
        Sql.AppendLine("       MFDItensCadastrados.Descricao As Nm_ProdutoVendaECF,")
        Sql.AppendLine("       MFDItensCadastrados.UnidMedida As Ds_UnidMedida,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        Sql.AppendLine("       TipoImportacaoVendaECF.Nm_ImportacaoVendaECF,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Ic_Sincronizado,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Tx_Conversao,")
        ' BINARY_CHECKSUM(*) is taken over every column of all four tables in the FROM clause, so
        ' a change in the product name, the type name or the item description also changes the
        ' value, not just a change to the mapping row itself.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ProdutoImportacaoVendaECF")
        ' These are inner joins, so a mapping row whose Cd_Produto, Cd_TipoImportacaoVendaECF or
        ' Cd_ProdutoVendaECF has no matching row in the joined table is left out of this listing.
        Sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ProdutoImportacaoVendaECF.Cd_Produto")
        Sql.AppendLine("       INNER JOIN TipoImportacaoVendaECF On TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF = ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF")
        Sql.AppendLine("       INNER JOIN MFDItensCadastrados On MFDItensCadastrados.Codigo = ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF")

        ' The flag starts False, so the first filter that applies writes WHERE and each later one
        ' writes And. Each fragment goes on its own line through AppendLine, which keeps the
        ' keywords apart from the conditions.
        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' VB string comparison treats Nothing as equal to "", so passing Nothing here also skips
        ' the filter.
        If CdProdutoVendaECF <> String.Empty Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF=@CdProdutoVendaECF")
        End If
        If CdTipoImportacaoVendaECF <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If
#End Region
        Return Sql.ToString()
    End Function
    ''' <summary>
    ''' For the same three values this builds exactly the text that _consultarSQLSelect builds, with
    ''' the same joins, checksum and parameter names. The only difference is that all three
    ''' arguments must be passed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Int32) As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("SELECT")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_PessoaUsuaria,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_Produto,")
        Sql.AppendLine("       Produto.Nm_Produto,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF,")
        Sql.AppendLine("       MFDItensCadastrados.Descricao As Nm_ProdutoVendaECF,")
        Sql.AppendLine("       MFDItensCadastrados.UnidMedida As Ds_UnidMedida,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        Sql.AppendLine("       TipoImportacaoVendaECF.Nm_ImportacaoVendaECF,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Ic_Sincronizado,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Tx_Conversao,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ProdutoImportacaoVendaECF")
        Sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ProdutoImportacaoVendaECF.Cd_Produto")
        Sql.AppendLine("       INNER JOIN TipoImportacaoVendaECF On TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF = ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF")
        Sql.AppendLine("       INNER JOIN MFDItensCadastrados On MFDItensCadastrados.Codigo = ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF")
        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoVendaECF <> String.Empty Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF=@CdProdutoVendaECF")
        End If
        If CdTipoImportacaoVendaECF <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If
#End Region
        Return Sql.ToString()
    End Function
    ''' <summary>
    ''' This query has no joins and no checksum, so it also finds mapping rows whose product, type
    ''' or item has no match, which the listing queries leave out. With all three keys given it
    ''' matches at most the rows that the update and delete statements would touch.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Int32) As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_PessoaUsuaria,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_Produto,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Ic_Sincronizado,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Tx_Conversao")
        Sql.AppendLine("FROM   ProdutoImportacaoVendaECF")
        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoVendaECF <> String.Empty Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF=@CdProdutoVendaECF")
        End If
        If CdTipoImportacaoVendaECF <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If

#End Region
        Return Sql.ToString()
    End Function
    ''' <summary>
    ''' Only the checksum is selected, but the FROM clause, the joins and the filters are the same
    ''' as in the listing queries. For the same arguments, each value therefore equals the
    ''' No_CheckSum column those queries return for the same row, as long as none of the joined rows
    ''' has changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Int32) As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ProdutoImportacaoVendaECF")
        Sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ProdutoImportacaoVendaECF.Cd_Produto")
        Sql.AppendLine("       INNER JOIN TipoImportacaoVendaECF On TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF = ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF")
        Sql.AppendLine("       INNER JOIN MFDItensCadastrados On MFDItensCadastrados.Codigo = ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoVendaECF <> String.Empty Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF=@CdProdutoVendaECF")
        End If
        If CdTipoImportacaoVendaECF <> 0 Then
            If _where = False Then
                Sql.AppendLine("WHERE    ")
                _where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF=@CdTipoImportacaoVendaECF")
        End If
#End Region
        Return Sql.ToString()
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("INSERT INTO ProdutoImportacaoVendaECF")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Produto")
        Sql.AppendLine("           ,Cd_ProdutoVendaECF")
        Sql.AppendLine("           ,Cd_TipoImportacaoVendaECF")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,Tx_Conversao)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Cd_Produto")
        Sql.AppendLine("           ,@Cd_ProdutoVendaECF")
        Sql.AppendLine("           ,@Cd_TipoImportacaoVendaECF")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@Tx_Conversao)")
#End Region
        Return Sql.ToString()
    End Function
    ''' <summary>
    ''' The three key columns appear only in WHERE, so this can change the product, the sync flag
    ''' and the conversion value, but not the key. Moving a mapping to another item code, user or
    ''' type needs a delete followed by an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("Update ProdutoImportacaoVendaECF")
        Sql.AppendLine("SET    Cd_Produto = @Cd_Produto")
        Sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("      ,Tx_Conversao = @Tx_Conversao")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_ProdutoVendaECF = @Cd_ProdutoVendaECF")
        Sql.AppendLine("       And Cd_TipoImportacaoVendaECF = @Cd_TipoImportacaoVendaECF")
#End Region
        Return Sql.ToString()
    End Function
    ''' <summary>
    ''' The row is matched on the same three keys as the update, so one call removes only the
    ''' mapping for that user, item code and import type.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   ProdutoImportacaoVendaECF")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_ProdutoVendaECF = @Cd_ProdutoVendaECF")
        Sql.AppendLine("       And Cd_TipoImportacaoVendaECF = @Cd_TipoImportacaoVendaECF")
#End Region
        Return Sql.ToString()
    End Function


    ''' <summary>
    ''' Lists the sale items that no mapping refers to, with the same column names as the listing
    ''' queries so that the results can be read the same way. It takes no parameters and has no
    ''' per-user filter.
    ''' </summary>
    Friend Shared Function _consultarMFDItensCadastradosSemCorrespondenteNoProdutoImportacaoVendaECFSQLSelect() As String
        Dim Sql As New System.Text.StringBuilder()
#Region "Sql"
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_PessoaUsuaria,")
        Sql.AppendLine("       MFDItensCadastrados.Codigo As Cd_ProdutoVendaECF,")
        Sql.AppendLine("       MFDItensCadastrados.Descricao As Nm_ProdutoVendaECF,")
        Sql.AppendLine("       MFDItensCadastrados.UnidMedida As Ds_UnidMedida,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF,")
        Sql.AppendLine("       TipoImportacaoVendaECF.Nm_ImportacaoVendaECF,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Cd_Produto,")
        Sql.AppendLine("       Produto.Nm_Produto,")
        Sql.AppendLine("       ProdutoImportacaoVendaECF.Tx_Conversao")
        Sql.AppendLine("FROM MFDItensCadastrados")
        ' This query matches Cd_ProdutoVendaECF against MFDItensCadastrados.Codigo, as the
        ' listing queries do.
        Sql.AppendLine("       LEFT JOIN ProdutoImportacaoVendaECF On ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF  = MFDItensCadastrados.Codigo")
        Sql.AppendLine("       LEFT JOIN Produto On Produto.Cd_Produto = ProdutoImportacaoVendaECF.Cd_Produto")
        Sql.AppendLine("       LEFT JOIN TipoImportacaoVendaECF On TipoImportacaoVendaECF.Cd_TipoImportacaoVendaECF = ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF")
        ' An item is excluded whenever some mapping row carries its code, and any such row would
        ' also be the one the LEFT JOIN could find. Every row that passes this test therefore has
        ' no joined mapping, and the mapping, product and type columns come back null. Items whose
        ' Codigo is null are also dropped, because NOT IN does not evaluate to true for a null.
        Sql.AppendLine("Where  Not MFDItensCadastrados.Codigo In (Select Cd_ProdutoVendaECF")
        Sql.AppendLine("                                          From   ProdutoImportacaoVendaECF")
        Sql.AppendLine("       " & vbTab & vbTab & vbTab & vbTab & "                             INNER JOIN MFDItensCadastrados On MFDItensCadastrados.Codigo = ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF)")
#End Region
        Return Sql.ToString()
    End Function

End Class
