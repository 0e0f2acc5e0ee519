''' <summary>
''' Builds SQL Server statement text for the ProdutoFornecedor table and runs nothing itself, so
''' callers bind the named parameters. Select builders add a WHERE condition for each integer
''' argument that is nonzero and for the code argument when it is not blank, matching that code with
''' LIKE against the uppercased column. Writes address a row by Cd_Fornecedor, Cd_PessoaUsuaria and
''' Cd_ProdutoFornecedor with underscored parameter names, while select filters use names without
''' underscores. The table checksum pair records the row count in CheckSumTabela and later subtracts
''' it from the live count, so the recording update must follow each insert or delete for the check
''' to return zero.
''' </summary>
Friend Class ProdutoFornecedorDALSQL
#Region "Funções Públicas"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New Text.StringBuilder

        Return sql.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional CdFornecedor As Integer = 0,
                                        Optional CdOperacao As Integer = 0,
                                        Optional CdPessoaUsuaria As Integer = 0,
                                        Optional CdProduto As Integer = 0,
                                        Optional CdProdutoFornecedor As String = "") As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoFornecedor.Cd_Fornecedor,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Operacao,")
        sql.AppendLine("       ProdutoFornecedor.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Produto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoFornecedor.Cd_ProdutoFornecedor,")
        sql.AppendLine("       ProdutoFornecedor.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoFornecedor.Tx_Conversao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoFornecedor")
        ' The join matches Produto on Cd_Produto alone, and being an inner join it leaves out
        ' supplier rows whose product has no Produto row.
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ProdutoFornecedor.Cd_Produto")

        Dim existeWhere As Boolean

        If CdFornecedor <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdOperacao <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_Operacao=@CdOperacao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_Produto=@CdProduto")
        End If

        ' Trim makes a blank or whitespace-only code count as absent; passing Nothing instead of a
        ' string raises NullReferenceException at Trim.
        If CdProdutoFornecedor.Trim <> "" Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            ' The column is uppercased but the parameter is not, so the caller must pass the
            ' pattern in upper case, adding % or _ for partial matches; without wildcards LIKE
            ' behaves as an exact match.
            sql.AppendLine("Upper(ProdutoFornecedor.Cd_ProdutoFornecedor) Like @CdProdutoFornecedor")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Filters only on the three write keys; Cd_Operacao and Cd_Produto cannot be filtered here.
    ''' ByRef changes nothing for the caller because no argument is assigned, and a 0 or blank key
    ''' drops its condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As String
        Dim sql As New Text.StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoFornecedor.Cd_Fornecedor,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Operacao,")
        sql.AppendLine("       ProdutoFornecedor.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Produto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       ProdutoFornecedor.Cd_ProdutoFornecedor,")
        sql.AppendLine("       ProdutoFornecedor.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoFornecedor.Tx_Conversao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoFornecedor")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ProdutoFornecedor.Cd_Produto")

        Dim existeWhere As Boolean

        If CdFornecedor <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProdutoFornecedor.Trim <> "" Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("Upper(ProdutoFornecedor.Cd_ProdutoFornecedor) Like @CdProdutoFornecedor")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Unlike _obterSQLSelect there is no join to Produto, so a supplier row is found even when its
    ''' product has no Produto row, and neither Nm_Produto nor the checksum is returned.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoFornecedor.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Fornecedor,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Operacao,")
        sql.AppendLine("       ProdutoFornecedor.Cd_Produto,")
        sql.AppendLine("       ProdutoFornecedor.Cd_ProdutoFornecedor,")
        sql.AppendLine("       ProdutoFornecedor.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoFornecedor.Tx_Conversao")
        sql.AppendLine("FROM   ProdutoFornecedor")

        Dim existeWhere As Boolean

        If CdFornecedor <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProdutoFornecedor.Trim <> "" Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("Upper(ProdutoFornecedor.Cd_ProdutoFornecedor) Like @CdProdutoFornecedor")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Keeps the join and filters of _obterSQLSelect so BINARY_CHECKSUM(*) runs over the same
    ''' columns and yields the same No_CheckSum for an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoFornecedor")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ProdutoFornecedor.Cd_Produto")

        Dim existeWhere As Boolean

        If CdFornecedor <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdPessoaUsuaria <> 0 Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ProdutoFornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProdutoFornecedor.Trim <> "" Then
            If existeWhere = False Then
                sql.AppendLine("WHERE    ")
                existeWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("Upper(ProdutoFornecedor.Cd_ProdutoFornecedor) Like @CdProdutoFornecedor")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' All seven columns are written, with Cd_ProdutoFornecedor stored as given and not uppercased.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("INSERT INTO ProdutoFornecedor")
        sql.AppendLine("           (Cd_Fornecedor")
        sql.AppendLine("           ,Cd_Operacao")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_ProdutoFornecedor")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Tx_Conversao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Fornecedor")
        sql.AppendLine("           ,@Cd_Operacao")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_ProdutoFornecedor")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Tx_Conversao)")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Cd_Produto and Cd_Operacao can be changed because the row is identified by supplier, user
    ''' and Cd_ProdutoFornecedor; this WHERE uses =, not the LIKE of the selects, so the code must
    ''' match exactly.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update ProdutoFornecedor")
        sql.AppendLine("SET    Cd_Operacao = @Cd_Operacao")
        sql.AppendLine("      ,Cd_Produto = @Cd_Produto")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Tx_Conversao = @Tx_Conversao")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoFornecedor = @Cd_ProdutoFornecedor")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Same exact three-key match as the update; rows with another Cd_ProdutoFornecedor for the
    ''' same supplier and user remain.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ProdutoFornecedor")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoFornecedor = @Cd_ProdutoFornecedor")

        Return sql.ToString
    End Function
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update ProdutoFornecedor")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Produto")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Tx_Conversao")
        ' Identifies rows by the same three underscored key parameters as the update and delete
        ' statements.
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoFornecedor = @Cd_ProdutoFornecedor")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Records the current row count of ProdutoFornecedor under its table name in CheckSumTabela;
    ''' until it runs after an insert or delete, _selectValidarCheckSumDeTabelaPAFSQL reports the
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ProdutoFornecedor)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ProdutoFornecedor'")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Yields 0 when the live count equals the stored one; for example 20 stored and 18 present
    ''' gives -2. An update leaves the count unchanged, so edits to existing rows do not show here.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ProdutoFornecedor') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ProdutoFornecedor")

        Return sql.ToString
    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Produto")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Tx_Conversao")
        ' Filters on the same key parameters as _selectUpDateCheckSumDeRegistroPAFSQL.
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoFornecedor = @Cd_ProdutoFornecedor")

        Return sql.ToString
    End Function
#End Region
End Class
