Friend Class RestricaoDeVendaDALSQL

#Region " _consultar "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder
        Return SQL.ToString()
    End Function

Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As System.Int32 = Nothing,
                                                   Optional ByVal CdPessoaUsuaria As System.Int32 = Nothing,
                                                   Optional ByVal CdProduto As System.Int32 = Nothing) As String
        Dim SQL As New System.Text.StringBuilder 
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RestricaoDeVenda.Cd_Cliente,")
        SQL.AppendLine("       RestricaoDeVenda.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RestricaoDeVenda.Cd_Produto,")
        SQL.AppendLine("       RestricaoDeVenda.Ic_Sincronizado,")
        SQL.AppendLine("       RestricaoDeVenda.No_PermitirVenda,")
        ' Maps the flag to display text: 0 gives 'NÃO', 1 gives 'SIM', and any other value or NULL
        ' leaves Ds_PermitirVenda NULL.
        SQL.AppendLine("       Case No_PermitirVenda When 0 Then 'NÃO'")
        SQL.AppendLine("       	                     When 1 Then 'SIM'")
        SQL.AppendLine("       End As Ds_PermitirVenda,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        ' With the joins in place, BINARY_CHECKSUM(*) spans the columns of all four tables. A
        ' change to the matching Cliente, Pessoa or Produto row therefore also changes
        ' No_CheckSum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RestricaoDeVenda")
        ' The inner joins leave out any restriction whose client is not a Cliente of the same
        ' Cd_PessoaUsuaria, or whose client code has no Pessoa with that Cd_Pessoa. They also
        ' leave out any restriction whose product is not a Produto of the same Cd_PessoaUsuaria.
        SQL.AppendLine("       INNER JOIN Cliente On Cliente.Cd_PessoaUsuaria = RestricaoDeVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("	                      And Cliente.Cd_Cliente = RestricaoDeVenda.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = RestricaoDeVenda.Cd_PessoaUsuaria ")
        SQL.AppendLine("                           And Produto.Cd_Produto = RestricaoDeVenda.Cd_Produto")

        ' And_ turns true once the first condition writes WHERE, so every later condition is
        ' prefixed with And instead.
        Dim And_ As Boolean

        If CdCliente <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString()
    End Function

#End Region

#Region "obter"

 Friend Shared Function _obterSQLSelect(ByRef CdCliente As System.Int32,
                                        ByRef CdPessoaUsuaria As System.Int32,
                                        ByRef CdProduto As System.Int32) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RestricaoDeVenda.Cd_Cliente,")
        SQL.AppendLine("       RestricaoDeVenda.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RestricaoDeVenda.Cd_Produto,")
        SQL.AppendLine("       RestricaoDeVenda.Ic_Sincronizado,")
        SQL.AppendLine("       RestricaoDeVenda.No_PermitirVenda,")
        SQL.AppendLine("       Case No_PermitirVenda When 0 Then 'NÃO'")
        SQL.AppendLine("       	                     When 1 Then 'SIM'")
        SQL.AppendLine("       End As Ds_PermitirVenda,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RestricaoDeVenda")
        SQL.AppendLine("       INNER JOIN Cliente On Cliente.Cd_PessoaUsuaria = RestricaoDeVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("	                      And Cliente.Cd_Cliente = RestricaoDeVenda.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = RestricaoDeVenda.Cd_PessoaUsuaria ")
        SQL.AppendLine("                           And Produto.Cd_Produto = RestricaoDeVenda.Cd_Produto")

        Dim And_ As Boolean

        If CdCliente <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region " _existe "

    ''' <summary>
    ''' Reads only the key columns and the two stored flags. Because the same inner joins apply, a
    ''' restriction row whose client or product lookup fails returns nothing here either.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCliente As System.Int32,
                                            ByRef CdPessoaUsuaria As System.Int32,
                                            ByRef CdProduto As System.Int32) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RestricaoDeVenda.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RestricaoDeVenda.Cd_Cliente,")
        SQL.AppendLine("       RestricaoDeVenda.Cd_Produto,")
        SQL.AppendLine("       RestricaoDeVenda.Ic_Sincronizado,")
        SQL.AppendLine("       RestricaoDeVenda.No_PermitirVenda")
        SQL.AppendLine("FROM   RestricaoDeVenda")
        SQL.AppendLine("       INNER JOIN Cliente On Cliente.Cd_PessoaUsuaria = RestricaoDeVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("	                      And Cliente.Cd_Cliente = RestricaoDeVenda.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = RestricaoDeVenda.Cd_PessoaUsuaria ")
        SQL.AppendLine("                           And Produto.Cd_Produto = RestricaoDeVenda.Cd_Produto")

        Dim And_ As Boolean

        If CdCliente <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region " _obterNoCheckSum "

 ''' <summary>
 ''' Queries RestricaoDeVenda alone, so BINARY_CHECKSUM(*) covers only that table's columns. The
 ''' same zero-means-absent rule decides which conditions appear.
 ''' </summary>
 Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCliente As System.Int32,
                                                  ByRef CdPessoaUsuaria As System.Int32,
                                                  ByRef CdProduto As System.Int32) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RestricaoDeVenda")

        Dim And_ As Boolean

        If CdCliente <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RestricaoDeVenda.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString
    End Function
#End Region

#Region "Consultar"

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO RestricaoDeVenda")
        SQL.AppendLine("           (Cd_Cliente")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_PermitirVenda)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Cliente")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_PermitirVenda)")
        Return SQL.ToString()
    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Rewrites both non-key columns of the row that matches all three keys. A key that matches
    ''' nothing updates zero rows without error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update RestricaoDeVenda")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_PermitirVenda = @No_PermitirVenda")
        SQL.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return SQL.ToString
    End Function

#End Region

#Region " _consultar "

    ''' <summary>
    ''' Removes only the row whose three key values all equal the bound parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   RestricaoDeVenda")
        SQL.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return SQL.ToString
    End Function

#End Region

#Region " PAF "

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update RestricaoDeVenda")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,No_PermitirVenda")
        SQL.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Writes the current number of RestricaoDeVenda rows into the CheckSumTabela row named
    ''' 'RestricaoDeVenda'. Without such a row, nothing changes.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RestricaoDeVenda)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'RestricaoDeVenda'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the live count minus the stored count. Examples: 40 stored and 42 present give 2,
    ''' and equal counts give 0. A missing CheckSumTabela row makes the result NULL, and more than
    ''' one such row makes the subquery fail.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'RestricaoDeVenda') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   RestricaoDeVenda")
        Return SQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,No_PermitirVenda")
        SQL.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return SQL.ToString
    End Function

#End Region

End Class
