' Builds the SQL text for the Promocao table and leaves execution and parameter binding to the
' caller. It covers reading a new promotion code, filtered reads, insert, update, delete, and
' per-row and per-table checksum upkeep. The filtered SELECT builders add a WHERE clause only for
' the arguments that carry a value. Each read that joins Produto and Brinde also returns a
' BINARY_CHECKSUM, so a later checksum-only read can be compared against it. The filters bind
' @CdPessoaUsuaria and @CdPromocao, without underscores. The write and checksum statements use
' @Cd_PessoaUsuaria and @Cd_Promocao, so the caller must bind whichever names the chosen text
' uses.
Imports System.Text

Friend Class PromocaoDALSQL

    ''' <summary>
    ''' Returns two statements in one batch. The SELECT comes before the UPDATE, so the row it
    ''' returns holds the counter value from before the increment. The UPDATE then advances
    ''' SequenciadorGeral for the next caller. The attribute name 'Cd_Promocao' is the same in both
    ''' statements, so the value read and the counter advanced are the same row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _SQL As New StringBuilder
        ' The code is built by joining digit strings, not by adding numbers. For example,
        ' No_Sequencial 15 and No_BD 3 become the string '153', which converts to the integer 153.
        ' A very long concatenated string can exceed the integer range and make the conversion
        ' fail.
        _SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        _SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        _SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Promocao'")
        _SQL.AppendLine("UPDATE SequenciadorGeral ")
        _SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Promocao'")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Each argument left at its default adds no filter: 0 for the codes, blank text for the coupon
    ''' text, and -1 for the two flag columns. Because -1 is the "no filter" value for the flags, 0
    ''' remains usable as a real flag filter. If every argument is left at its default, no WHERE is
    ''' emitted and all joined rows are returned. DsTextoCupomPromocao is trimmed before it is
    ''' tested, so passing Nothing raises an exception instead of skipping the filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdPromocao As Integer = 0, Optional ByVal DsTextoCupomPromocao As String = "", Optional ByVal IcImprimirUmaUnidadePorRelatorio As Integer = (-1), Optional ByVal IcPagarMultiplosBrindes As Integer = (-1)) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       Promocao.Cd_Brinde,")
        _SQL.AppendLine("       Promocao.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       Promocao.Cd_Produto,")
        _SQL.AppendLine("       Promocao.Cd_Promocao,")
        _SQL.AppendLine("       Promocao.Ds_TextoCupomPromocao,")
        _SQL.AppendLine("       Promocao.Ic_ImprimirUmaUnidadePorRelatorio,")
        _SQL.AppendLine("       Promocao.Ic_PagarMultiplosBrindes,")
        _SQL.AppendLine("       Promocao.Ic_Sincronizado,")
        _SQL.AppendLine("       Promocao.No_TipoPromocao,")
        _SQL.AppendLine("       Promocao.Qt_Brinde,")
        _SQL.AppendLine("       Promocao.Qt_DiasLimiteResgate,")
        _SQL.AppendLine("       Promocao.Qt_Minima,")
        _SQL.AppendLine("       Promocao.Qt_Produto,")
        _SQL.AppendLine("       Promocao.Vl_ConversaoEmReais,")
        _SQL.AppendLine("       Promocao.Vl_Total,")
        _SQL.AppendLine("       Promocao.Tx_CashBack,")
        _SQL.AppendLine("       Produto.Nm_Produto,")
        _SQL.AppendLine("       Brinde.Nm_Brinde,")
        ' The checksum covers every column of the joined row, so the caller can compare it with a
        ' later _obterNoCheckSumSQLSelect result to see whether the row changed.
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   Promocao")
        ' The joins are inner joins, so a promotion whose product or gift is missing for the same
        ' Cd_PessoaUsuaria is left out of the results.
        _SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Promocao.Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Produto.Cd_Produto = Promocao.Cd_Produto")
        _SQL.AppendLine("       INNER JOIN Brinde On Brinde.Cd_PessoaUsuaria = Promocao.Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Brinde.Cd_Brinde = Promocao.Cd_Brinde")
        ' This flag records whether WHERE has been written yet. The first active filter emits
        ' WHERE, and every later one emits And. For example, CdPessoaUsuaria=5 with
        ' IcPagarMultiplosBrindes=1 yields "WHERE Promocao.Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' Promocao.Ic_PagarMultiplosBrindes=@IcPagarMultiplosBrindes".
        Dim _Where As Boolean
        ' For an Integer, comparing with Nothing is the same as comparing with 0, so a zero code
        ' means no filter.
        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_Produto=@CdProduto")
        End If
        If CdPromocao <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_Promocao=@CdPromocao")
        End If
        ' The trimmed value only decides whether this filter is added. The caller binds the
        ' parameter itself.
        If DsTextoCupomPromocao.Trim <> "" Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            ' Upper is applied only to the column. A case-insensitive match therefore depends on
            ' the bound value being uppercase, and it must contain any LIKE wildcards wanted.
            _SQL.AppendLine("Upper(Promocao.Ds_TextoCupomPromocao) Like @DsTextoCupomPromocao")
        End If
        If IcImprimirUmaUnidadePorRelatorio <> (-1) Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Ic_ImprimirUmaUnidadePorRelatorio=@IcImprimirUmaUnidadePorRelatorio")
        End If
        If IcPagarMultiplosBrindes <> (-1) Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Ic_PagarMultiplosBrindes=@IcPagarMultiplosBrindes")
        End If
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the same columns and joins as _consultarSQLSelect, filtered only by user and
    ''' promotion code. A zero argument drops that filter, so with both at zero every promotion is
    ''' returned. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdPromocao As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       Promocao.Cd_Brinde,")
        _SQL.AppendLine("       Promocao.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       Promocao.Cd_Produto,")
        _SQL.AppendLine("       Promocao.Cd_Promocao,")
        _SQL.AppendLine("       Promocao.Ds_TextoCupomPromocao,")
        _SQL.AppendLine("       Promocao.Ic_ImprimirUmaUnidadePorRelatorio,")
        _SQL.AppendLine("       Promocao.Ic_PagarMultiplosBrindes,")
        _SQL.AppendLine("       Promocao.Ic_Sincronizado,")
        _SQL.AppendLine("       Promocao.No_TipoPromocao,")
        _SQL.AppendLine("       Promocao.Qt_Brinde,")
        _SQL.AppendLine("       Promocao.Qt_DiasLimiteResgate,")
        _SQL.AppendLine("       Promocao.Qt_Minima,")
        _SQL.AppendLine("       Promocao.Qt_Produto,")
        _SQL.AppendLine("       Promocao.Vl_ConversaoEmReais,")
        _SQL.AppendLine("       Promocao.Vl_Total,")
        _SQL.AppendLine("       Promocao.Tx_CashBack,")
        _SQL.AppendLine("       Produto.Nm_Produto,")
        _SQL.AppendLine("       Brinde.Nm_Brinde,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   Promocao")
        _SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Promocao.Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Produto.Cd_Produto = Promocao.Cd_Produto")
        _SQL.AppendLine("       INNER JOIN Brinde On Brinde.Cd_PessoaUsuaria = Promocao.Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Brinde.Cd_Brinde = Promocao.Cd_Brinde")
        Dim _Where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdPromocao <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_Promocao=@CdPromocao")
        End If
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Reads the Promocao table alone, with no joins and no checksum. A promotion is therefore
    ''' found even when its product or gift row is absent, unlike in the joined reads. Zero
    ''' arguments drop their filters in the same way as in the other builders.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdPromocao As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       Promocao.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       Promocao.Cd_Brinde,")
        _SQL.AppendLine("       Promocao.Cd_Produto,")
        _SQL.AppendLine("       Promocao.Cd_Promocao,")
        _SQL.AppendLine("       Promocao.Ds_TextoCupomPromocao,")
        _SQL.AppendLine("       Promocao.Ic_ImprimirUmaUnidadePorRelatorio,")
        _SQL.AppendLine("       Promocao.Ic_PagarMultiplosBrindes,")
        _SQL.AppendLine("       Promocao.Ic_Sincronizado,")
        _SQL.AppendLine("       Promocao.No_TipoPromocao,")
        _SQL.AppendLine("       Promocao.Qt_Brinde,")
        _SQL.AppendLine("       Promocao.Qt_DiasLimiteResgate,")
        _SQL.AppendLine("       Promocao.Qt_Minima,")
        _SQL.AppendLine("       Promocao.Qt_Produto,")
        _SQL.AppendLine("       Promocao.Vl_ConversaoEmReais,")
        _SQL.AppendLine("       Promocao.Vl_Total,")
        _SQL.AppendLine("       Promocao.Tx_CashBack")
        _SQL.AppendLine("FROM   Promocao")
        Dim _Where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdPromocao <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_Promocao=@CdPromocao")
        End If
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the joined-row checksum, with the same joins and filters as _obterSQLSelect. A
    ''' value that differs from the No_CheckSum read earlier for the same keys means a column of the
    ''' promotion, product or gift row has changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdPromocao As Int32) As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   Promocao")
        _SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Promocao.Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Produto.Cd_Produto = Promocao.Cd_Produto")
        _SQL.AppendLine("       INNER JOIN Brinde On Brinde.Cd_PessoaUsuaria = Promocao.Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Brinde.Cd_Brinde = Promocao.Cd_Brinde")
        Dim _Where As Boolean
        ' Comparing with 0 here gives the same result as comparing with Nothing in the other
        ' builders.
        If CdPessoaUsuaria <> 0 Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdPromocao <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Promocao.Cd_Promocao=@CdPromocao")
        End If
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Every column is supplied by the caller, including Cd_Promocao, so the new code must already
    ''' be known before the insert. Parameter names here carry underscores, unlike the filter
    ''' parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("INSERT INTO Promocao")
        _SQL.AppendLine("           (Cd_Brinde")
        _SQL.AppendLine("           ,Cd_PessoaUsuaria")
        _SQL.AppendLine("           ,Cd_Produto")
        _SQL.AppendLine("           ,Cd_Promocao")
        _SQL.AppendLine("           ,Ds_TextoCupomPromocao")
        _SQL.AppendLine("           ,Ic_ImprimirUmaUnidadePorRelatorio")
        _SQL.AppendLine("           ,Ic_PagarMultiplosBrindes")
        _SQL.AppendLine("           ,Ic_Sincronizado")
        _SQL.AppendLine("           ,No_TipoPromocao")
        _SQL.AppendLine("           ,Qt_Brinde")
        _SQL.AppendLine("           ,Qt_DiasLimiteResgate")
        _SQL.AppendLine("           ,Qt_Minima")
        _SQL.AppendLine("           ,Qt_Produto")
        _SQL.AppendLine("           ,Vl_ConversaoEmReais")
        _SQL.AppendLine("           ,Vl_Total")
        _SQL.AppendLine("           ,Tx_CashBack)")
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_Brinde")
        _SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        _SQL.AppendLine("           ,@Cd_Produto")
        _SQL.AppendLine("           ,@Cd_Promocao")
        _SQL.AppendLine("           ,@Ds_TextoCupomPromocao")
        _SQL.AppendLine("           ,@Ic_ImprimirUmaUnidadePorRelatorio")
        _SQL.AppendLine("           ,@Ic_PagarMultiplosBrindes")
        _SQL.AppendLine("           ,@Ic_Sincronizado")
        _SQL.AppendLine("           ,@No_TipoPromocao")
        _SQL.AppendLine("           ,@Qt_Brinde")
        _SQL.AppendLine("           ,@Qt_DiasLimiteResgate")
        _SQL.AppendLine("           ,@Qt_Minima")
        _SQL.AppendLine("           ,@Qt_Produto")
        _SQL.AppendLine("           ,@Vl_ConversaoEmReais")
        _SQL.AppendLine("           ,@Vl_Total")
        _SQL.AppendLine("           ,@Tx_CashBack)")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Cd_PessoaUsuaria and Cd_Promocao are left out of SET and appear only in WHERE, so this
    ''' statement cannot change a promotion's key. When no row matches the key, no row is changed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update Promocao")
        _SQL.AppendLine("SET    Cd_Brinde = @Cd_Brinde")
        _SQL.AppendLine("      ,Cd_Produto = @Cd_Produto")
        _SQL.AppendLine("      ,Ds_TextoCupomPromocao = @Ds_TextoCupomPromocao")
        _SQL.AppendLine("      ,Ic_ImprimirUmaUnidadePorRelatorio = @Ic_ImprimirUmaUnidadePorRelatorio")
        _SQL.AppendLine("      ,Ic_PagarMultiplosBrindes = @Ic_PagarMultiplosBrindes")
        _SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _SQL.AppendLine("      ,No_TipoPromocao = @No_TipoPromocao")
        _SQL.AppendLine("      ,Qt_Brinde = @Qt_Brinde")
        _SQL.AppendLine("      ,Qt_DiasLimiteResgate = @Qt_DiasLimiteResgate")
        _SQL.AppendLine("      ,Qt_Minima = @Qt_Minima")
        _SQL.AppendLine("      ,Qt_Produto = @Qt_Produto")
        _SQL.AppendLine("      ,Vl_ConversaoEmReais = @Vl_ConversaoEmReais")
        _SQL.AppendLine("      ,Vl_Total = @Vl_Total")
        _SQL.AppendLine("      ,Tx_CashBack =@Tx_CashBack")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Cd_Promocao = @Cd_Promocao")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Removes at most the rows matching both key parts. Nothing here refreshes the table row-count
    ''' checksum, so the caller must run _selectUpDateCheckSumDeTabelaPAFSQL afterwards to keep the
    ''' table check consistent.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   Promocao")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Cd_Promocao = @Cd_Promocao")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Stores a row checksum over a fixed literal plus six columns. Edits to columns outside that
    ''' list, such as Vl_Total or Ds_TextoCupomPromocao, leave the stored value valid. The column
    ''' list and literal must stay identical to those in _selectValidarCheckSumDeRegistroPAFSQL, or
    ''' validation will report a difference for unchanged rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Update Promocao")
        _SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Brinde")
        _SQL.AppendLine("      ,Cd_Produto")
        _SQL.AppendLine("      ,Ic_Sincronizado")
        _SQL.AppendLine("      ,No_TipoPromocao")
        _SQL.AppendLine("      ,Qt_Brinde")
        _SQL.AppendLine("      ,Qt_Produto)")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Cd_Promocao = @Cd_Promocao")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Records the current row count of Promocao in CheckSumTabela. It should run after inserts and
    ''' deletes so that _selectValidarCheckSumDeTabelaPAFSQL returns zero. If no row named
    ''' 'Promocao' exists in CheckSumTabela, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("UPDATE CheckSumTabela")
        _SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Promocao)")
        _SQL.AppendLine("WHERE  Nm_Tabela = 'Promocao'")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, 12 rows against a stored
    ''' 10 gives 2, and a matching count gives 0. If CheckSumTabela has no 'Promocao' row, the
    ''' subquery yields NULL and so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _SQL.AppendLine("                             FROM   CheckSumTabela")
        _SQL.AppendLine("                            WHERE  Nm_Tabela = 'Promocao') As Qt_DiferencaCheckSum")
        _SQL.AppendLine("FROM   Promocao")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Recomputes the same checksum that _selectUpDateCheckSumDeRegistroPAFSQL stored and subtracts
    ''' it from the stored value. The result is 0 when the six covered columns are unchanged,
    ''' nonzero when they differ, and NULL when no checksum was ever stored. No row is returned when
    ''' the key does not match.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Brinde")
        _SQL.AppendLine("      ,Cd_Produto")
        _SQL.AppendLine("      ,Ic_Sincronizado")
        _SQL.AppendLine("      ,No_TipoPromocao")
        _SQL.AppendLine("      ,Qt_Brinde")
        _SQL.AppendLine("      ,Qt_Produto)")
        _SQL.AppendLine("FROM   Promocao")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Cd_Promocao = @Cd_Promocao")
        Return _SQL.ToString
    End Function

End Class
