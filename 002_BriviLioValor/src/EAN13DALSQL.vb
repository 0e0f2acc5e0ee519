' Builds SQL Server statement texts for the EAN13 table, whose rows pair a Cd_CodBarras with a
' Cd_Produto under a Cd_PessoaUsuaria. The select builders assemble WHERE piece by piece: an empty
' barcode or a zero code leaves that column unfiltered, and the first condition present opens
' WHERE while later ones are joined with And. In the general selects the barcode filter is a LIKE
' pattern over the uppercased column, whereas the lookup helpers compare it exactly. Update and
' delete match on all three columns through @Cd_-style names, while the filtered selects expect
' @Cd-style names.
Imports BriviLio.Valor.Comum
Imports System.Text

Class EAN13DALSQL

#Region " Métodos SQL "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Inicializar

        Dim instrucaoSQL As New StringBuilder

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCodBarras As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As String
        'Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       EAN13.Cd_CodBarras,")
        instrucaoSQL.AppendLine("       EAN13.Cd_PessoaUsuaria,")
        instrucaoSQL.AppendLine("       EAN13.Cd_Produto,")
        instrucaoSQL.AppendLine("       EAN13.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   EAN13")

        Dim JaFoi As Boolean
        If CdCodBarras <> "" Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            ' The bound value is a LIKE pattern, so any % or _ in it acts as a wildcard; the
            ' column side goes through Upper before the comparison.
            instrucaoSQL.AppendLine("Upper(EAN13.Cd_CodBarras) Like @CdCodBarras")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_Produto=@CdProduto")
        End If

        'Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Unlike _consultarSQLSelect, the barcode is trimmed first, so a value made only of spaces
    ''' skips the filter, and Nothing raises NullReferenceException at .Trim. The ByRef arguments
    ''' are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       EAN13.Cd_CodBarras,")
        instrucaoSQL.AppendLine("       EAN13.Cd_PessoaUsuaria,")
        instrucaoSQL.AppendLine("       EAN13.Cd_Produto,")
        instrucaoSQL.AppendLine("       EAN13.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   EAN13")

        Dim JaFoi As Boolean
        If CdCodBarras.Trim <> "" Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("Upper(EAN13.Cd_CodBarras) Like @CdCodBarras")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_Produto=@CdProduto")
        End If

        'Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but leaves out the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       EAN13.Cd_CodBarras,")
        instrucaoSQL.AppendLine("       EAN13.Cd_PessoaUsuaria,")
        instrucaoSQL.AppendLine("       EAN13.Cd_Produto,")
        instrucaoSQL.AppendLine("       EAN13.Ic_Sincronizado")
        instrucaoSQL.AppendLine("FROM   EAN13")

        Dim JaFoi As Boolean
        If CdCodBarras.Trim <> "" Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("Upper(EAN13.Cd_CodBarras) Like @CdCodBarras")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_Produto=@CdProduto")
        End If

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM over each matching row's columns, for comparison with a
    ''' No_CheckSum read earlier; the same Trim rule on the barcode applies.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   EAN13")

        Dim JaFoi As Boolean
        If CdCodBarras.Trim <> "" Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("Upper(EAN13.Cd_CodBarras) Like @CdCodBarras")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_Produto=@CdProduto")
        End If

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("INSERT INTO EAN13")
        instrucaoSQL.AppendLine("           (Cd_CodBarras")
        instrucaoSQL.AppendLine("           ,Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("           ,Cd_Produto")
        instrucaoSQL.AppendLine("           ,Ic_Sincronizado)")
        instrucaoSQL.AppendLine("VALUES")
        instrucaoSQL.AppendLine("           (@Cd_CodBarras")
        instrucaoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("           ,@Cd_Produto")
        instrucaoSQL.AppendLine("           ,@Ic_Sincronizado)")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' All three other columns form the WHERE, so only the sync flag can change; moving a barcode
    ''' to another product takes a delete followed by an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("Update EAN13")
        instrucaoSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        instrucaoSQL.AppendLine("WHERE  Cd_CodBarras = @Cd_CodBarras")
        instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Removes only the row that matches all three columns exactly, with no LIKE and no zero case.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("DELETE ")
        instrucaoSQL.AppendLine("FROM   EAN13")
        instrucaoSQL.AppendLine("WHERE  Cd_CodBarras = @Cd_CodBarras")
        instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Compares the barcode by exact equality, not LIKE, and returns the Cd_Produto of each row
    ''' holding it. The &lt;&gt; String.Empty test treats Nothing as empty, so with both arguments
    ''' empty or zero the query returns every row's Cd_Produto.
    ''' </summary>
    Friend Shared Function _verificarSeCodBarrasJaEstaCadastradoSQL(CdPessoaUsuaria As Integer, CdCodBarras As String) As String
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       Cd_Produto")
        instrucaoSQL.AppendLine("FROM   EAN13")

        Dim JaFoi As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If
        If CdCodBarras <> String.Empty Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("EAN13.Cd_CodBarras =@CdCodBarras")
        End If

        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Removes every barcode row of one product for the user, whatever the code, whereas
    ''' _consultarSQLDelete removes one exact row.
    ''' </summary>
    Friend Shared Function _excluirTodosCodBarrasDoProdutoSQL() As String
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("DELETE ")
        instrucaoSQL.AppendLine("FROM   EAN13")
        instrucaoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' TOP 1 with ORDER BY LEN desc returns the product's longest barcode: with an 8-character and
    ''' a 13-character code stored, the 13-character one comes back. When lengths tie, the database
    ''' makes the pick, and when no row matches the result is empty.
    ''' </summary>
    Friend Shared Function _obterGTINSQL() As String
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("Select top 1")
        instrucaoSQL.AppendLine("       Cd_CodBarras")
        instrucaoSQL.AppendLine("From   EAN13")
        instrucaoSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instrucaoSQL.AppendLine("       And Cd_Produto = @CdProduto")
        instrucaoSQL.AppendLine("Order By LEN(Cd_CodBarras) desc")

        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns one Cd_Produto for the user's exact barcode. Every candidate row has the same
    ''' Cd_CodBarras, so the length ordering ranks them equally, and if several products share the
    ''' code, the ordering does not fix which one comes back.
    ''' </summary>
    Friend Shared Function _obterProdutoSQL() As String
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("Select top 1")
        instrucaoSQL.AppendLine("       Cd_Produto")
        instrucaoSQL.AppendLine("From   EAN13")
        instrucaoSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instrucaoSQL.AppendLine("       And Cd_CodBarras = @CdCodBarras")
        instrucaoSQL.AppendLine("Order By LEN(Cd_CodBarras) desc")

        Return instrucaoSQL.ToString
    End Function

#End Region

End Class
