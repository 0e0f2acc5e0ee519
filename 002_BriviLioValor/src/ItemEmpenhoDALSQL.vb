''' <summary>
''' Builds, as plain strings, the SQL text that reads and writes ItemEmpenho rows, each row keyed by
''' Cd_Cliente, Cd_PessoaUsuaria, Id_Empenho and No_Item. No method opens a connection, so the
''' caller runs each text and binds its @ parameters. The select builders share one filter routine:
''' each nonzero or non-blank argument adds a condition, and the first one opens the WHERE clause.
''' The list queries and _obterNoCheckSumSQLSelect have the same joins and filters, so a stored
''' No_CheckSum can be compared with a fresh one for the same row. The PAF region keeps a row count
''' for the whole table in CheckSumTabela and checks it later.
''' </summary>
Friend Class ItemEmpenhoDALSQL
#Region " Métodos "

    Friend Shared Function _consultarSQLSelectIdentificador(ByVal CdPessoaUsuaria As Int32, ByVal IdEmpenho As String, CdCliente As Int32) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Select IsNull(Max(No_Item),0) + 1 As No_Item")
        _sql.AppendLine("From   ItemEmpenho")
        _sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("And    Id_Empenho = @IdEmpenho")
        _sql.AppendLine("And    Cd_Cliente = @CdCliente")


        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Builds the list query with client and product names and a computed total. Any argument left
    ''' at its default drops out of the filter, so calling it with no arguments selects every item.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Integer = 0, _
                                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                                Optional ByVal IdEmpenho As String = "", _
                                                Optional ByVal NoItem As Byte = Nothing) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemEmpenho.Cd_Cliente,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa as Nm_Cliente,")
        _sql.AppendLine("       ItemEmpenho.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemEmpenho.Cd_Produto,")
        _sql.AppendLine("       Produto.Nm_Produto,")
        _sql.AppendLine("       ItemEmpenho.Ic_Sincronizado,")
        _sql.AppendLine("       ItemEmpenho.Id_Empenho,")
        _sql.AppendLine("       ItemEmpenho.No_Item,")
        _sql.AppendLine("       ItemEmpenho.Qt_Unidade,")
        _sql.AppendLine("       ItemEmpenho.Vl_Unitario,")
        ' The total is rounded to two places in SQL, so 3 units at 2.3333 come back as 7.00 rather
        ' than 6.9999.
        _sql.AppendLine("       Round(ItemEmpenho.Qt_Unidade * ItemEmpenho.Vl_Unitario, 2) as Vl_Total,")
        ' The checksum is taken over the joined row, so it can change when a product or client
        ' name changes as well as when an item field changes.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemEmpenho")
        ' These are inner joins, so an item whose product (matched per Cd_PessoaUsuaria) or client
        ' row is missing is left out of the result.
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemEmpenho.Cd_PessoaUsuaria")
        _sql.AppendLine("       And Produto.Cd_Produto = ItemEmpenho.Cd_Produto")
        _sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ItemEmpenho.Cd_Cliente")

#Region "Condição"
        ' The flag records whether WHERE has been written yet. The first active filter writes
        ' WHERE, and each later one writes And. With CdCliente = 5 and NoItem = 3 the text ends
        ' "WHERE ItemEmpenho.Cd_Cliente=@CdCliente And ItemEmpenho.No_Item=@NoItem".
        Dim contador As Boolean
        If CdCliente <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' IdEmpenho must not be Nothing, because Trim is called on it. A value of only spaces
        ' counts as absent.
        If IdEmpenho.Trim <> "" Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' The column is upper-cased before the comparison, so the value bound to @IdEmpenho
            ' has to be upper case to match under a case-sensitive collation.
            _sql.AppendLine("Upper(ItemEmpenho.Id_Empenho) =@IdEmpenho")
        End If
        ' For a Byte, Nothing is 0, so item number 0 is treated as no filter and cannot be
        ' searched for on its own.
        If NoItem <> Nothing Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.No_Item=@NoItem")
        End If
#End Region


        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but every argument is required. The ByRef
    ''' arguments are only read, so the caller's variables keep their values.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemEmpenho.Cd_Cliente,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa as Nm_Cliente,")
        _sql.AppendLine("       ItemEmpenho.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemEmpenho.Cd_Produto,")
        _sql.AppendLine("       Produto.Nm_Produto,")
        _sql.AppendLine("       ItemEmpenho.Ic_Sincronizado,")
        _sql.AppendLine("       ItemEmpenho.Id_Empenho,")
        _sql.AppendLine("       ItemEmpenho.No_Item,")
        _sql.AppendLine("       ItemEmpenho.Qt_Unidade,")
        _sql.AppendLine("       ItemEmpenho.Vl_Unitario,")
        _sql.AppendLine("       Round(ItemEmpenho.Qt_Unidade * ItemEmpenho.Vl_Unitario, 2) as Vl_Total,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemEmpenho")
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemEmpenho.Cd_PessoaUsuaria")
        _sql.AppendLine("       And Produto.Cd_Produto = ItemEmpenho.Cd_Produto")
        _sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ItemEmpenho.Cd_Cliente")

#Region "Condição"
        Dim contador As Boolean
        If CdCliente <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If IdEmpenho.Trim <> "" Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("Upper(ItemEmpenho.Id_Empenho) =@IdEmpenho")
        End If
        If NoItem <> Nothing Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.No_Item=@NoItem")
        End If
#End Region


        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Reads only ItemEmpenho columns with no joins, so it finds an item even when its product or
    ''' client row is missing, unlike the joined queries. The filters work the same way: zero or
    ''' blank arguments are skipped.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemEmpenho.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemEmpenho.Cd_Cliente,")
        _sql.AppendLine("       ItemEmpenho.Cd_Produto,")
        _sql.AppendLine("       ItemEmpenho.Ic_Sincronizado,")
        _sql.AppendLine("       ItemEmpenho.Id_Empenho,")
        _sql.AppendLine("       ItemEmpenho.No_Item,")
        _sql.AppendLine("       ItemEmpenho.Qt_Unidade,")
        _sql.AppendLine("       ItemEmpenho.Vl_Unitario")
        _sql.AppendLine("FROM   ItemEmpenho")

#Region "Condição"
        Dim contador As Boolean
        If CdCliente <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If IdEmpenho.Trim <> "" Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("Upper(ItemEmpenho.Id_Empenho) =@IdEmpenho")
        End If
        If NoItem <> Nothing Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.No_Item=@NoItem")
        End If
#End Region

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, with the same joins and filters as _obterSQLSelect. A caller can
    ''' compare it with the No_CheckSum read earlier to tell whether the joined row has changed
    ''' since then.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemEmpenho")
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemEmpenho.Cd_PessoaUsuaria")
        _sql.AppendLine("       And Produto.Cd_Produto = ItemEmpenho.Cd_Produto")
        _sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ItemEmpenho.Cd_Cliente")

#Region "Condição"
        Dim contador As Boolean
        If CdCliente <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If IdEmpenho.Trim <> "" Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("Upper(ItemEmpenho.Id_Empenho) =@IdEmpenho")
        End If
        If NoItem <> Nothing Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemEmpenho.No_Item=@NoItem")
        End If
#End Region
        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("INSERT INTO ItemEmpenho")
        _sql.AppendLine("           (Cd_Cliente")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Produto")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Id_Empenho")
        _sql.AppendLine("           ,No_Item")
        _sql.AppendLine("           ,Qt_Unidade")
        _sql.AppendLine("           ,Vl_Unitario)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_Cliente")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_Produto")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Id_Empenho")
        _sql.AppendLine("           ,@No_Item")
        _sql.AppendLine("           ,@Qt_Unidade")
        _sql.AppendLine("           ,@Vl_Unitario)")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Changes only product, sync flag, quantity and unit price. All four key columns sit in the
    ''' WHERE clause, so this statement can never move an item to another client, user, empenho or
    ''' number.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ItemEmpenho")
        _sql.AppendLine("SET    Cd_Produto = @Cd_Produto")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        _sql.AppendLine("      ,Vl_Unitario = @Vl_Unitario")
        _sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Id_Empenho = @Id_Empenho")
        _sql.AppendLine("       And No_Item = @No_Item")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Deletes at most one item, matched on the full four-column key, with the same underscore
    ''' parameter names as the insert.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ItemEmpenho")
        _sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Id_Empenho = @Id_Empenho")
        _sql.AppendLine("       And No_Item = @No_Item")

        Return _sql.ToString
    End Function

#Region "Métodos PAF (Atualização de CheckSum"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ItemEmpenho")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Produto")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_Unidade")
        _sql.AppendLine("      ,Vl_Unitario")
        _sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Id_Empenho = @Id_Empenho")
        _sql.AppendLine("       And No_Item = @No_Item")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of ItemEmpenho in the CheckSumTabela row named 'ItemEmpenho'.
    ''' If that row does not exist, nothing is updated. The count goes stale after any insert or
    ''' delete until this runs again.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ItemEmpenho)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'ItemEmpenho'")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored one, which is 0 while they agree. For
    ''' example, 10 stored and 12 now gives 2. If CheckSumTabela has no 'ItemEmpenho' row, the
    ''' subquery yields NULL and so does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'ItemEmpenho') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   ItemEmpenho")

        Return _sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Produto")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_Unidade")
        _sql.AppendLine("      ,Vl_Unitario")
        _sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Id_Empenho = @Id_Empenho")
        _sql.AppendLine("       And No_Item = @No_Item")


        Return _sql.ToString
    End Function

#End Region

#Region "Métodos de Consultas Personalizadas não relacionados com tabelas do mapeamento"

    Friend Shared Function _consultarQtEmpenhoPendenteProdutoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT IsNull(Sum(ItemEmpenho.Qt_Unidade),0) As SomaDeQt_Unidade")
        _sql.AppendLine("FROM   ItemEmpenho ")
        _sql.AppendLine("       INNER JOIN Empenho On Empenho.Cd_PessoaUsuaria = ItemEmpenho.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And Empenho.Cd_Cliente = ItemEmpenho.Cd_Cliente")
        _sql.AppendLine("                           And Empenho.Id_Empenho = ItemEmpenho.Id_Empenho")
        _sql.AppendLine("WHERE  ItemEmpenho.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And ItemEmpenho.Id_Empenho = @IdEmpenho")
        _sql.AppendLine("       And ItemEmpenho.Cd_Cliente = @CdCliente")
        _sql.AppendLine("       And ItemEmpenho.Cd_Produto = @CdProduto")

        Return _sql.ToString
    End Function

#End Region

#End Region



End Class
