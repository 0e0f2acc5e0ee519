' Builds SQL text as plain strings for reading and writing rows of the EstoquePV table, whose rows
' are keyed by five columns: Cd_Funcionario, Cd_PessoaUsuaria, Cd_Produto, Dt_Abertura and
' No_Sequencial. The select builders add a WHERE condition only for the arguments that are set, so
' the caller must bind exactly the parameters that appear in the returned text. Those filters use
' names without underscores, such as @CdProduto, while the insert, update, delete and row-checksum
' statements use underscored names, such as @Cd_Produto. One pair of methods writes and re-checks
' a per-row checksum over the columns that the update statement changes, and another pair stores
' and compares the table's row count in CheckSumTabela, so each store method has to run before its
' matching check can return zero. No method here opens a connection or runs the SQL.
Imports System.Text
Imports System.ServiceModel.Channels
Imports BriviLio.Valor.Controlador

''' <summary>
''' Holds only shared functions that return SQL strings and declares no fields, so calls share no
''' state and can be made in any order.
''' </summary>
Friend Class EstoquePVDALSQL
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Friend Shared Function _consultarSQLSelectIdentificador() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Returns every column plus a whole-row checksum, filtered by whichever arguments differ from
    ''' their defaults: zero means no filter for the numeric keys, and Nothing, the default Date,
    ''' means no filter for DtAbertura. With no arguments the text has no WHERE and selects the
    ''' whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdFuncionario As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0, Optional DtAbertura As Date = Nothing, Optional NoSequencial As Byte = 0) As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("SELECT ")
        QueryString.AppendLine("       EstoquePV.Cd_Funcionario,")
        QueryString.AppendLine("       EstoquePV.Cd_PessoaUsuaria,")
        QueryString.AppendLine("       EstoquePV.Cd_Produto,")
        QueryString.AppendLine("       EstoquePV.Dt_Abertura,")
        QueryString.AppendLine("       EstoquePV.Ic_Sincronizado,")
        QueryString.AppendLine("       EstoquePV.No_Sequencial,")
        QueryString.AppendLine("       EstoquePV.Qt_Abertura,")
        QueryString.AppendLine("       EstoquePV.Qt_Devolucao,")
        QueryString.AppendLine("       EstoquePV.Qt_Entrada,")
        QueryString.AppendLine("       EstoquePV.Qt_Fechamento,")
        QueryString.AppendLine("       EstoquePV.Qt_TotalVenda,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaCF,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaCFCaixaControlado,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaNF,")
        QueryString.AppendLine("       EstoquePV.Vl_Preco,")
        ' BINARY_CHECKSUM(*) folds all columns of a row into one integer, exposed as No_CheckSum,
        ' so a caller can compare a row read now with one read earlier without comparing each
        ' column.
        QueryString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        QueryString.AppendLine("FROM   EstoquePV")

        ' Tracks whether WHERE has been written yet: the first active filter opens the clause and
        ' each later one is joined with And. The filters are checked in a fixed order, so with
        ' CdProduto = 5 and NoSequencial = 2 the text ends with WHERE,
        ' EstoquePV.Cd_Produto=@CdProduto, And, EstoquePV.No_Sequencial=@NoSequencial, each on its
        ' own line.
        Dim Filtrol As Boolean

        If CdFuncionario <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Produto=@CdProduto")
        End If
        ' A Date can't be zero, so the unset case is the default Date value; this means an opening
        ' date equal to that exact value can't be used as a filter.
        If DtAbertura <> Nothing Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Dt_Abertura=@DtAbertura")
        End If
        If NoSequencial <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.No_Sequencial=@NoSequencial")
        End If

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same values. The arguments are ByRef
    ''' but only read, so the caller's variables are left unchanged. All five are required here, yet
    ''' a zero or default value still drops its filter, so passing all defaults returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("SELECT ")
        QueryString.AppendLine("       EstoquePV.Cd_Funcionario,")
        QueryString.AppendLine("       EstoquePV.Cd_PessoaUsuaria,")
        QueryString.AppendLine("       EstoquePV.Cd_Produto,")
        QueryString.AppendLine("       EstoquePV.Dt_Abertura,")
        QueryString.AppendLine("       EstoquePV.Ic_Sincronizado,")
        QueryString.AppendLine("       EstoquePV.No_Sequencial,")
        QueryString.AppendLine("       EstoquePV.Qt_Abertura,")
        QueryString.AppendLine("       EstoquePV.Qt_Devolucao,")
        QueryString.AppendLine("       EstoquePV.Qt_Entrada,")
        QueryString.AppendLine("       EstoquePV.Qt_Fechamento,")
        QueryString.AppendLine("       EstoquePV.Qt_TotalVenda,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaCF,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaCFCaixaControlado,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaNF,")
        QueryString.AppendLine("       EstoquePV.Vl_Preco,")
        QueryString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        QueryString.AppendLine("FROM   EstoquePV")

        Dim Filtrol As Boolean

        If CdFuncionario <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Produto=@CdProduto")
        End If
        If DtAbertura <> Nothing Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Dt_Abertura=@DtAbertura")
        End If
        If NoSequencial <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.No_Sequencial=@NoSequencial")
        End If

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Uses the same filter logic as the other selects, but its column list has no checksum and
    ''' puts Cd_PessoaUsuaria before Cd_Funcionario. A reader that takes columns by position
    ''' therefore gets them in a different order than from the other two full selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("SELECT ")
        QueryString.AppendLine("       EstoquePV.Cd_PessoaUsuaria,")
        QueryString.AppendLine("       EstoquePV.Cd_Funcionario,")
        QueryString.AppendLine("       EstoquePV.Cd_Produto,")
        QueryString.AppendLine("       EstoquePV.Dt_Abertura,")
        QueryString.AppendLine("       EstoquePV.Ic_Sincronizado,")
        QueryString.AppendLine("       EstoquePV.No_Sequencial,")
        QueryString.AppendLine("       EstoquePV.Qt_Abertura,")
        QueryString.AppendLine("       EstoquePV.Qt_Devolucao,")
        QueryString.AppendLine("       EstoquePV.Qt_Entrada,")
        QueryString.AppendLine("       EstoquePV.Qt_Fechamento,")
        QueryString.AppendLine("       EstoquePV.Qt_TotalVenda,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaCF,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaCFCaixaControlado,")
        QueryString.AppendLine("       EstoquePV.Qt_VendaNF,")
        QueryString.AppendLine("       EstoquePV.Vl_Preco")
        QueryString.AppendLine("FROM   EstoquePV")

        Dim Filtrol As Boolean

        If CdFuncionario <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Produto=@CdProduto")
        End If
        If DtAbertura <> Nothing Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Dt_Abertura=@DtAbertura")
        End If
        If NoSequencial <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.No_Sequencial=@NoSequencial")
        End If

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Returns only the No_CheckSum column for the matching rows. This is a smaller read when the
    ''' caller just needs to know whether a row's contents changed since it last fetched the full
    ''' row through _obterSQLSelect or _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("SELECT ")
        QueryString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        QueryString.AppendLine("FROM   EstoquePV")

        Dim Filtrol As Boolean

        If CdFuncionario <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Cd_Produto=@CdProduto")
        End If
        If DtAbertura <> Nothing Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.Dt_Abertura=@DtAbertura")
        End If
        If NoSequencial <> 0 Then
            If Not Filtrol Then
                QueryString.AppendLine("WHERE    ")
                Filtrol = True
            Else
                QueryString.AppendLine("         And ")
            End If

            QueryString.AppendLine("EstoquePV.No_Sequencial=@NoSequencial")
        End If

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Inserts one row with all fifteen columns, each taken from a parameter named as the column
    ''' with an @ prefix, so the caller binds fifteen parameters. This statement doesn't set
    ''' No_CheckSumPAF; _selectUpDateCheckSumDeRegistroPAFSQL is the method here that writes it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("INSERT INTO EstoquePV")
        QueryString.AppendLine("           (Cd_Funcionario")
        QueryString.AppendLine("           ,Cd_PessoaUsuaria")
        QueryString.AppendLine("           ,Cd_Produto")
        QueryString.AppendLine("           ,Dt_Abertura")
        QueryString.AppendLine("           ,Ic_Sincronizado")
        QueryString.AppendLine("           ,No_Sequencial")
        QueryString.AppendLine("           ,Qt_Abertura")
        QueryString.AppendLine("           ,Qt_Devolucao")
        QueryString.AppendLine("           ,Qt_Entrada")
        QueryString.AppendLine("           ,Qt_Fechamento")
        QueryString.AppendLine("           ,Qt_TotalVenda")
        QueryString.AppendLine("           ,Qt_VendaCF")
        QueryString.AppendLine("           ,Qt_VendaCFCaixaControlado")
        QueryString.AppendLine("           ,Qt_VendaNF")
        QueryString.AppendLine("           ,Vl_Preco)")
        QueryString.AppendLine("VALUES")
        QueryString.AppendLine("           (@Cd_Funcionario")
        QueryString.AppendLine("           ,@Cd_PessoaUsuaria")
        QueryString.AppendLine("           ,@Cd_Produto")
        QueryString.AppendLine("           ,@Dt_Abertura")
        QueryString.AppendLine("           ,@Ic_Sincronizado")
        QueryString.AppendLine("           ,@No_Sequencial")
        QueryString.AppendLine("           ,@Qt_Abertura")
        QueryString.AppendLine("           ,@Qt_Devolucao")
        QueryString.AppendLine("           ,@Qt_Entrada")
        QueryString.AppendLine("           ,@Qt_Fechamento")
        QueryString.AppendLine("           ,@Qt_TotalVenda")
        QueryString.AppendLine("           ,@Qt_VendaCF")
        QueryString.AppendLine("           ,@Qt_VendaCFCaixaControlado")
        QueryString.AppendLine("           ,@Qt_VendaNF")
        QueryString.AppendLine("           ,@Vl_Preco)")

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Rewrites the ten non-key columns of the rows that match all five key values. The key columns
    ''' appear only in the WHERE, so this statement never changes a row's key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("Update EstoquePV")
        QueryString.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        QueryString.AppendLine("      ,Qt_Abertura = @Qt_Abertura")
        QueryString.AppendLine("      ,Qt_Devolucao = @Qt_Devolucao")
        QueryString.AppendLine("      ,Qt_Entrada = @Qt_Entrada")
        QueryString.AppendLine("      ,Qt_Fechamento = @Qt_Fechamento")
        QueryString.AppendLine("      ,Qt_TotalVenda = @Qt_TotalVenda")
        QueryString.AppendLine("      ,Qt_VendaCF = @Qt_VendaCF")
        QueryString.AppendLine("      ,Qt_VendaCFCaixaControlado = @Qt_VendaCFCaixaControlado")
        QueryString.AppendLine("      ,Qt_VendaNF = @Qt_VendaNF")
        QueryString.AppendLine("      ,Vl_Preco = @Vl_Preco")
        ' The five conditions together pick the row. Dropping any of them would let the update
        ' reach every row that shares the remaining key parts.
        QueryString.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        QueryString.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        QueryString.AppendLine("       And Cd_Produto = @Cd_Produto")
        QueryString.AppendLine("       And Dt_Abertura = @Dt_Abertura")
        QueryString.AppendLine("       And No_Sequencial = @No_Sequencial")

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Removes only rows that match all five key values, using the same parameter names as the
    ''' update so the same bound command parameters can serve both.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("DELETE ")
        QueryString.AppendLine("FROM   EstoquePV")
        QueryString.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        QueryString.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        QueryString.AppendLine("       And Cd_Produto = @Cd_Produto")
        QueryString.AppendLine("       And Dt_Abertura = @Dt_Abertura")
        QueryString.AppendLine("       And No_Sequencial = @No_Sequencial")

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Stores in No_CheckSumPAF, for the keyed row, a checksum of a fixed string literal followed
    ''' by the same ten columns that _consultarSQLUpdate writes. If the row is changed afterwards
    ''' and this isn't run again, _selectValidarCheckSumDeRegistroPAFSQL will usually return a
    ''' nonzero difference for that row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New System.Text.StringBuilder

        QueryString.AppendLine("Update EstoquePV")
        ' The literal and the column order must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM depends on both the
        ' values and their order. A column added to the update has to be added to both lists. The
        ' VB concatenation only splits the source; it yields one SQL line.
        QueryString.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" +
                               ",Ic_Sincronizado")
        QueryString.AppendLine("      ,Qt_Abertura")
        QueryString.AppendLine("      ,Qt_Devolucao")
        QueryString.AppendLine("      ,Qt_Entrada")
        QueryString.AppendLine("      ,Qt_Fechamento")
        QueryString.AppendLine("      ,Qt_TotalVenda")
        QueryString.AppendLine("      ,Qt_VendaCF")
        QueryString.AppendLine("      ,Qt_VendaCFCaixaControlado")
        QueryString.AppendLine("      ,Qt_VendaNF")
        QueryString.AppendLine("      ,Vl_Preco)")
        QueryString.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        QueryString.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        QueryString.AppendLine("       And Cd_Produto = @Cd_Produto")
        QueryString.AppendLine("       And Dt_Abertura = @Dt_Abertura")
        QueryString.AppendLine("       And No_Sequencial = @No_Sequencial")

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New StringBuilder

        ' Records the current row count of EstoquePV in the CheckSumTabela row named for this
        ' table. It only updates an existing row, so if that row is absent nothing is stored.
        QueryString.AppendLine("UPDATE CheckSumTabela")
        QueryString.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) " +
                               "FROM EstoquePV)")
        ' This table name must match the one in _selectValidarCheckSumDeTabelaPAFSQL, or the store
        ' and the check would work on different CheckSumTabela rows.
        QueryString.AppendLine("WHERE  Nm_Tabela = 'EstoquePV'")

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New StringBuilder

        ' Returns, in Qt_DiferencaCheckSum, the current row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL. If 40 rows were stored and 42 exist now it returns
        ' 2, after two deletions it returns -2, and 0 means the counts agree. Only the count is
        ' compared, so an edit that keeps the count also gives 0. With no EstoquePV row in
        ' CheckSumTabela, the subquery and the result are NULL.
        QueryString.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTab" +
                               "ela.No_CheckSum")
        QueryString.AppendLine("                             FROM   CheckSumTabel" +
                               "a")
        QueryString.AppendLine("                            WHERE  Nm_Tabela = 'E" +
                               "stoquePV') As Qt_DiferencaCheckSum")
        QueryString.AppendLine("FROM   EstoquePV")

        Return QueryString.ToString

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim QueryString As New StringBuilder

        ' Returns, for the keyed row, the stored No_ChecksumPAF minus a fresh checksum of the same
        ' literal and ten columns. A stored 1000 against a recomputed 1000 gives 0, and a
        ' recomputed 950 gives 50; nonzero means a covered column changed after the checksum was
        ' written. A NULL stored value gives NULL, and a key with no row gives an empty result.
        QueryString.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" +
                               ",Ic_Sincronizado")
        QueryString.AppendLine("      ,Qt_Abertura")
        QueryString.AppendLine("      ,Qt_Devolucao")
        QueryString.AppendLine("      ,Qt_Entrada")
        QueryString.AppendLine("      ,Qt_Fechamento")
        QueryString.AppendLine("      ,Qt_TotalVenda")
        QueryString.AppendLine("      ,Qt_VendaCF")
        QueryString.AppendLine("      ,Qt_VendaCFCaixaControlado")
        QueryString.AppendLine("      ,Qt_VendaNF")
        QueryString.AppendLine("      ,Vl_Preco)")
        QueryString.AppendLine("FROM   EstoquePV")
        QueryString.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        QueryString.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        QueryString.AppendLine("       And Cd_Produto = @Cd_Produto")
        QueryString.AppendLine("       And Dt_Abertura = @Dt_Abertura")
        QueryString.AppendLine("       And No_Sequencial = @No_Sequencial")

        Return QueryString.ToString


    End Function

End Class
