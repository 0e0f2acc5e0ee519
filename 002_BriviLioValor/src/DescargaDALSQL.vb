Friend Class DescargaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdFornecedor As Integer = 0,
                                               Optional NoEntrada As Integer = 0,
                                               Optional NoTanque As Byte = 0,
                                               Optional NoNota As Integer = 0) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Descarga.Cd_PessoaUsuaria,")
        sql.AppendLine("       Descarga.No_Entrada,")
        sql.AppendLine("       Descarga.No_Tanque,")
        sql.AppendLine("       Descarga.Cd_ProdutoDescarga,")
        sql.AppendLine("       Descarga.Cd_SisTubulacao,")
        sql.AppendLine("       Descarga.Ic_Sincronizado,")
        sql.AppendLine("       Descarga.Qt_UnidadeDescarga,")
        sql.AppendLine("       Produto.Nm_Produto As Nm_ProdutoDescarga,")
        ' In SQL Server, BINARY_CHECKSUM(*) hashes every column in the FROM clause, so this value
        ' also covers the joined Produto, NotaEntrada and Fornecedor columns. A change in any of
        ' those tables changes No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Descarga")
        ' Because these are inner joins, a Descarga row with no matching Produto or NotaEntrada
        ' row is left out of the result. Through the Fornecedor join, a row whose note points to a
        ' missing supplier is also left out.
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Descarga.Cd_PessoaUsuaria")
        sql.AppendLine("                         And Produto.Cd_Produto = Descarga.Cd_ProdutoDescarga")
        sql.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = Descarga.Cd_PessoaUsuaria")
        sql.AppendLine("                            And NotaEntrada.No_Entrada  = Descarga.No_Entrada")
        sql.AppendLine("       INNER JOIN Fornecedor On Fornecedor.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                           And Fornecedor.Cd_Fornecedor  = NotaEntrada.Cd_Fornecedor")

        ' sqlWhere starts as False, so the first active filter writes WHERE and every later one
        ' writes And. Each block must keep this check-then-set pattern, or the text would get two
        ' WHERE keywords or a leading And.
        Dim sqlWhere As Boolean

        ' Zero is the "no filter" value here, so a key that really equals 0 cannot be filtered on.
        If CdPessoaUsuaria <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdFornecedor <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If
        If NoEntrada <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Entrada=@NoEntrada")
        End If

        ' NoTanque is a Byte, so tank filters range from 1 to 255, and 0 means unfiltered.
        If NoTanque <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Tanque=@NoTanque")
        End If
        If NoNota <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' This condition filters on the joined NotaEntrada row, so it depends on the
            ' NotaEntrada join above.
            sql.AppendLine("NotaEntrada.No_Nota =@NoNota")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same column list as _consultarSQLSelect but without the Fornecedor join, so its
    ''' No_CheckSum covers a different set of columns and cannot be compared with that query's
    ''' value. The ByRef arguments are only read. With all three key parts non-zero it matches at
    ''' most one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Descarga.Cd_PessoaUsuaria,")
        sql.AppendLine("       Descarga.No_Entrada,")
        sql.AppendLine("       Descarga.No_Tanque,")
        sql.AppendLine("       Descarga.Cd_ProdutoDescarga,")
        sql.AppendLine("       Descarga.Cd_SisTubulacao,")
        sql.AppendLine("       Descarga.Ic_Sincronizado,")
        sql.AppendLine("       Descarga.Qt_UnidadeDescarga,")
        sql.AppendLine("       Produto.Nm_Produto As Nm_ProdutoDescarga,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Descarga")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Descarga.Cd_PessoaUsuaria")
        sql.AppendLine("                         And Produto.Cd_Produto = Descarga.Cd_ProdutoDescarga")
        sql.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = Descarga.Cd_PessoaUsuaria")
        sql.AppendLine("                            And NotaEntrada.No_Entrada  = Descarga.No_Entrada")

        Dim sqlWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoEntrada <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Entrada=@NoEntrada")
        End If

        If NoTanque <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Tanque=@NoTanque")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads only the Descarga columns, with no joins and no checksum. A row is therefore found by
    ''' key even when its Produto or NotaEntrada row is missing.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select ")
        sql.AppendLine("       Descarga.Cd_PessoaUsuaria,")
        sql.AppendLine("       Descarga.Cd_ProdutoDescarga,")
        sql.AppendLine("       Descarga.Cd_SisTubulacao,")
        sql.AppendLine("       Descarga.Ic_Sincronizado,")
        sql.AppendLine("       Descarga.No_Entrada,")
        sql.AppendLine("       Descarga.No_Tanque,")
        sql.AppendLine("       Descarga.Qt_UnidadeDescarga")
        sql.AppendLine("FROM   Descarga")

        Dim sqlWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoEntrada <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Entrada=@NoEntrada")
        End If

        If NoTanque <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Tanque=@NoTanque")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same FROM clause and joins as _obterSQLSelect, so for the same key it returns the
    ''' same No_CheckSum as long as none of the joined rows has changed. Comparing the two values
    ''' shows whether the data changed between the reads.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Descarga")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Descarga.Cd_PessoaUsuaria")
        sql.AppendLine("                         And Produto.Cd_Produto = Descarga.Cd_ProdutoDescarga")
        sql.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = Descarga.Cd_PessoaUsuaria")
        sql.AppendLine("                            And NotaEntrada.No_Entrada  = Descarga.No_Entrada")

        Dim sqlWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoEntrada <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Entrada=@NoEntrada")
        End If

        If NoTanque <> 0 Then
            If sqlWhere = False Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Descarga.No_Tanque=@NoTanque")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Inserts all seven columns, including the three key columns. No_CheckSumPAF is not set here;
    ''' it is filled by the statement from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO Descarga")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ProdutoDescarga")
        sql.AppendLine("           ,Cd_SisTubulacao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Entrada")
        sql.AppendLine("           ,No_Tanque")
        sql.AppendLine("           ,Qt_UnidadeDescarga)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ProdutoDescarga")
        sql.AppendLine("           ,@Cd_SisTubulacao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Entrada")
        sql.AppendLine("           ,@No_Tanque")
        sql.AppendLine("           ,@Qt_UnidadeDescarga)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only the four non-key columns are written, and the key is used just to locate the row, so
    ''' this text cannot move a row to another key. Changing these columns leaves the stored
    ''' No_CheckSumPAF out of date until it is recomputed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder


        sql.AppendLine("Update Descarga")
        sql.AppendLine("Set    Cd_ProdutoDescarga = @Cd_ProdutoDescarga")
        sql.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Qt_UnidadeDescarga = @Qt_UnidadeDescarga")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Entrada = @No_Entrada")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Removes the row matching the full key. The row count stored in CheckSumTabela stays at the
    ''' old value until the statement from _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Descarga")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Entrada = @No_Entrada")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores a checksum of a fixed string literal followed by the four non-key columns; the key
    ''' columns are not hashed. BINARY_CHECKSUM depends on the order of its arguments, so this list
    ''' must stay identical, in content and order, to the one in
    ''' _selectValidarCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update Descarga")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_ProdutoDescarga")
        sql.AppendLine("      ,Cd_SisTubulacao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Qt_UnidadeDescarga)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Entrada = @No_Entrada")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' The table-level value is simply the number of rows in Descarga, written to the
    ''' CheckSumTabela row named 'Descarga'. If that row does not exist, the UPDATE changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Descarga)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Descarga'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count, so 0 means they match. For example, 10
    ''' rows now against a stored 9 gives 1, meaning one row was added since the count was last
    ''' stored. If CheckSumTabela has no 'Descarga' row, the subquery yields NULL and so does the
    ''' result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'Descarga') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Descarga")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Subtracts a freshly computed checksum, built from the same literal and columns as the stored
    ''' one, from No_CheckSumPAF. The result is 0 for a row unchanged since its checksum was stored.
    ''' A non-zero value means a hashed column changed without a refresh. There is no row if the key
    ''' is not found, and NULL if No_CheckSumPAF is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ProdutoDescarga")
        sql.AppendLine("      ,Cd_SisTubulacao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Qt_UnidadeDescarga)")
        sql.AppendLine("FROM   Descarga")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Entrada = @No_Entrada")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString
    End Function

    Friend Shared Function _somaDescargaDeUmProdutoSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT   Cd_ProdutoDescarga")
        sql.AppendLine("        ,Sum(Qt_UnidadeDescarga) As Soma_DeQtUnidadeDescarga")
        sql.AppendLine("FROM     Descarga")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And No_Entrada = @NoEntrada")
        sql.AppendLine("         And Cd_ProdutoDescarga = @CdProduto")
        sql.AppendLine("GROUP BY Cd_ProdutoDescarga")
        sql.AppendLine("")

        Return sql.ToString
    End Function

    Friend Shared Function _comprasSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Descarga.Cd_PessoaUsuaria,")
        sql.AppendLine("       Descarga.No_Entrada,")
        sql.AppendLine("       Descarga.No_Tanque,")
        sql.AppendLine("       Descarga.Cd_ProdutoDescarga,")
        sql.AppendLine("       Descarga.Cd_SisTubulacao,")
        sql.AppendLine("       Descarga.Qt_UnidadeDescarga,")
        sql.AppendLine("       NotaEntrada.No_Nota,")
        sql.AppendLine("       NotaEntrada.Dt_Emissao")
        sql.AppendLine("FROM   Descarga")
        sql.AppendLine("       INNER JOIN NotaEntrada On Descarga.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Descarga.No_Entrada = NotaEntrada.No_Entrada")
        sql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Descarga.Cd_ProdutoDescarga= @CdProduto")
        sql.AppendLine("       And Convert(Date,NotaEntrada.Dt_Entrega) = @DtLmc")
        sql.AppendLine("")


        Return sql.ToString
    End Function

End Class
