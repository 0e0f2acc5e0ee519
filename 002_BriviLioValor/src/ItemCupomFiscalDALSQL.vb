''' <summary>
''' Builds SQL Server command text for the ItemCupomFiscal table and returns it as strings; no
''' method here opens a connection or runs anything. The select builders share one pattern: a fixed
''' column list, then a WHERE clause built only from the key arguments that differ from their type's
''' default, each bound to a named parameter the caller must supply. Insert, update and delete use
''' fixed text keyed on five columns with underscored parameter names. Two pairs of methods store
''' and then recheck a per-row checksum and a per-table row count, so each pair must keep its
''' expressions identical.
''' </summary>
Class ItemCupomFiscalDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim s As New System.Text.StringBuilder()

        Return s.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                               Optional ByVal DtEmissao As DateTime = Nothing, _
                                               Optional ByVal NoCupomFiscal As Integer = Nothing, _
                                               Optional ByVal NoImpressora As Byte = Nothing, _
                                               Optional ByVal NoItem As Byte = Nothing) As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("SELECT ")
        s.AppendLine("       ItemCupomFiscal.Cd_PessoaUsuaria,")
        s.AppendLine("       ItemCupomFiscal.Dt_Emissao,")
        s.AppendLine("       ItemCupomFiscal.No_CupomFiscal,")
        s.AppendLine("       ItemCupomFiscal.No_Impressora,")
        s.AppendLine("       ItemCupomFiscal.No_Item,")
        s.AppendLine("       ItemCupomFiscal.Cd_Abastecimento,")
        s.AppendLine("       ItemCupomFiscal.Cd_Bico,")
        s.AppendLine("       ItemCupomFiscal.Cd_CFOP,")
        s.AppendLine("       ItemCupomFiscal.Cd_CompCFOP,")
        s.AppendLine("       ItemCupomFiscal.Cd_Kardex,")
        s.AppendLine("       ItemCupomFiscal.Cd_PonVen,")
        s.AppendLine("       ItemCupomFiscal.Cd_Produto,")
        s.AppendLine("       ItemCupomFiscal.Cd_SisTubulacao,")
        s.AppendLine("       ItemCupomFiscal.Cd_Unidade,")
        s.AppendLine("       ItemCupomFiscal.Ic_Excluido,")
        s.AppendLine("       ItemCupomFiscal.Ic_Sincronizado,")
        s.AppendLine("       ItemCupomFiscal.No_ChecksumPAF,")
        s.AppendLine("       ItemCupomFiscal.No_CstPisCofins,")
        s.AppendLine("       ItemCupomFiscal.No_NaturezaReceita,")
        s.AppendLine("       ItemCupomFiscal.No_SitTributaria,")
        s.AppendLine("       ItemCupomFiscal.No_TribIcms,")
        s.AppendLine("       ItemCupomFiscal.Qt_KmPorLitro,")
        s.AppendLine("       ItemCupomFiscal.Qt_Unidade,")
        s.AppendLine("       ItemCupomFiscal.Qt_UnidadeECF,")
        s.AppendLine("       ItemCupomFiscal.Tx_BaseCalculo,")
        s.AppendLine("       ItemCupomFiscal.Tx_Icms,")
        s.AppendLine("       ItemCupomFiscal.Tx_Iss,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltAut,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltDig,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltFinalCupom,")
        s.AppendLine("       ItemCupomFiscal.Vl_BCCofins,")
        s.AppendLine("       ItemCupomFiscal.Vl_BCPis,")
        s.AppendLine("       ItemCupomFiscal.Vl_ComissaoVendedor,")
        s.AppendLine("       ItemCupomFiscal.Vl_UnitTabela,")
        s.AppendLine("       ItemCupomFiscal.Vl_UnitVenda,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaFederal,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaEstadual,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaMunicipal,")
        s.AppendLine("       Produto.Nm_Produto,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over the columns of the joined FROM row,
        ' not over the select list, so it also changes when a joined Produto column changes.
        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        s.AppendLine("FROM   ItemCupomFiscal")
        ' Because this is an inner join, an item whose Cd_PessoaUsuaria and Cd_Produto have no row
        ' in Produto is left out of the result even when every key filter matches.
        s.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        s.AppendLine("       And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")

        ' TemWhere starts False, so the first filter emitted writes WHERE and each later one
        ' writes And. The keyword and its condition land on separate lines, which SQL treats as
        ' ordinary whitespace.
        Dim TemWhere As Boolean
        ' Comparing an Integer with Nothing compares it with 0, so a user code of 0 cannot be
        ' filtered on: it is treated as absent and the clause is skipped.
        If CdPessoaUsuaria <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' For a DateTime, Nothing means DateTime.MinValue, so only that exact value skips the date
        ' filter. When the filter is emitted it is an exact equality on Dt_Emissao, not a range.
        If DtEmissao <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        ' Byte arguments compare with Nothing as 0, so printer number 0 and item number 0 never
        ' produce a filter.
        If NoImpressora <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Impressora=@NoImpressora")
        End If

        If NoItem <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Item=@NoItem")
        End If

        ' Example: the arguments 5, Nothing, 120, 0, 3 give the join followed by WHERE,
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria, And, No_CupomFiscal=@NoCupomFiscal, And,
        ' No_Item=@NoItem. The date and printer clauses are skipped, so only @CdPessoaUsuaria,
        ' @NoCupomFiscal and @NoItem need values.
        Return s.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same values, but every key argument is
    ''' required. The ByRef arguments are only read here. Any argument still equal to 0 or
    ''' DateTime.MinValue drops its filter, so a partial key can return several rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoItem As Byte) As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("SELECT ")
        s.AppendLine("       ItemCupomFiscal.Cd_PessoaUsuaria,")
        s.AppendLine("       ItemCupomFiscal.Dt_Emissao,")
        s.AppendLine("       ItemCupomFiscal.No_CupomFiscal,")
        s.AppendLine("       ItemCupomFiscal.No_Impressora,")
        s.AppendLine("       ItemCupomFiscal.No_Item,")
        s.AppendLine("       ItemCupomFiscal.Cd_Abastecimento,")
        s.AppendLine("       ItemCupomFiscal.Cd_Bico,")
        s.AppendLine("       ItemCupomFiscal.Cd_CFOP,")
        s.AppendLine("       ItemCupomFiscal.Cd_CompCFOP,")
        s.AppendLine("       ItemCupomFiscal.Cd_Kardex,")
        s.AppendLine("       ItemCupomFiscal.Cd_PonVen,")
        s.AppendLine("       ItemCupomFiscal.Cd_Produto,")
        s.AppendLine("       ItemCupomFiscal.Cd_SisTubulacao,")
        s.AppendLine("       ItemCupomFiscal.Cd_Unidade,")
        s.AppendLine("       ItemCupomFiscal.Ic_Excluido,")
        s.AppendLine("       ItemCupomFiscal.Ic_Sincronizado,")
        s.AppendLine("       ItemCupomFiscal.No_ChecksumPAF,")
        s.AppendLine("       ItemCupomFiscal.No_CstPisCofins,")
        s.AppendLine("       ItemCupomFiscal.No_NaturezaReceita,")
        s.AppendLine("       ItemCupomFiscal.No_SitTributaria,")
        s.AppendLine("       ItemCupomFiscal.No_TribIcms,")
        s.AppendLine("       ItemCupomFiscal.Qt_KmPorLitro,")
        s.AppendLine("       ItemCupomFiscal.Qt_Unidade,")
        s.AppendLine("       ItemCupomFiscal.Qt_UnidadeECF,")
        s.AppendLine("       ItemCupomFiscal.Tx_BaseCalculo,")
        s.AppendLine("       ItemCupomFiscal.Tx_Icms,")
        s.AppendLine("       ItemCupomFiscal.Tx_Iss,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltAut,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltDig,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltFinalCupom,")
        s.AppendLine("       ItemCupomFiscal.Vl_BCCofins,")
        s.AppendLine("       ItemCupomFiscal.Vl_BCPis,")
        s.AppendLine("       ItemCupomFiscal.Vl_ComissaoVendedor,")
        s.AppendLine("       ItemCupomFiscal.Vl_UnitTabela,")
        s.AppendLine("       ItemCupomFiscal.Vl_UnitVenda,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaFederal,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaEstadual,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaMunicipal,")
        s.AppendLine("       Produto.Nm_Produto,")
        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        s.AppendLine("FROM   ItemCupomFiscal")
        s.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        s.AppendLine("       And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")

        Dim TemWhere As Boolean
        ' The filters follow the same order and parameter names as _consultarSQLSelect, so a
        ' command whose parameters are filled for one works with the other.
        If CdPessoaUsuaria <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Impressora=@NoImpressora")
        End If

        If NoItem <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Item=@NoItem")
        End If

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Reads only the item's own columns, with no Produto join and no checksum column, under the
    ''' same default-skipping filters. Because nothing is joined, an item whose product row is
    ''' missing is still found here, although _obterSQLSelect would not return it.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoItem As Byte) As String

        Dim s As New System.Text.StringBuilder()
        ' The columns are listed alphabetically, unlike the order in _obterSQLSelect, so a reader
        ' that fetches fields by position must use this method's order. Nm_Produto and No_CheckSum
        ' are absent.
        s.AppendLine("SELECT ")
        s.AppendLine("       ItemCupomFiscal.Cd_PessoaUsuaria,")
        s.AppendLine("       ItemCupomFiscal.Cd_Abastecimento,")
        s.AppendLine("       ItemCupomFiscal.Cd_Bico,")
        s.AppendLine("       ItemCupomFiscal.Cd_CFOP,")
        s.AppendLine("       ItemCupomFiscal.Cd_CompCFOP,")
        s.AppendLine("       ItemCupomFiscal.Cd_Kardex,")
        s.AppendLine("       ItemCupomFiscal.Cd_PonVen,")
        s.AppendLine("       ItemCupomFiscal.Cd_Produto,")
        s.AppendLine("       ItemCupomFiscal.Cd_SisTubulacao,")
        s.AppendLine("       ItemCupomFiscal.Cd_Unidade,")
        s.AppendLine("       ItemCupomFiscal.Dt_Emissao,")
        s.AppendLine("       ItemCupomFiscal.Ic_Excluido,")
        s.AppendLine("       ItemCupomFiscal.Ic_Sincronizado,")
        s.AppendLine("       ItemCupomFiscal.No_ChecksumPAF,")
        s.AppendLine("       ItemCupomFiscal.No_CstPisCofins,")
        s.AppendLine("       ItemCupomFiscal.No_CupomFiscal,")
        s.AppendLine("       ItemCupomFiscal.No_Impressora,")
        s.AppendLine("       ItemCupomFiscal.No_Item,")
        s.AppendLine("       ItemCupomFiscal.No_NaturezaReceita,")
        s.AppendLine("       ItemCupomFiscal.No_SitTributaria,")
        s.AppendLine("       ItemCupomFiscal.No_TribIcms,")
        s.AppendLine("       ItemCupomFiscal.Qt_KmPorLitro,")
        s.AppendLine("       ItemCupomFiscal.Qt_Unidade,")
        s.AppendLine("       ItemCupomFiscal.Qt_UnidadeECF,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaEstadual,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaFederal,")
        s.AppendLine("       ItemCupomFiscal.Tx_AliquotaMunicipal,")
        s.AppendLine("       ItemCupomFiscal.Tx_BaseCalculo,")
        s.AppendLine("       ItemCupomFiscal.Tx_Icms,")
        s.AppendLine("       ItemCupomFiscal.Tx_Iss,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltAut,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltDig,")
        s.AppendLine("       ItemCupomFiscal.Vl_AltFinalCupom,")
        s.AppendLine("       ItemCupomFiscal.Vl_BCCofins,")
        s.AppendLine("       ItemCupomFiscal.Vl_BCPis,")
        s.AppendLine("       ItemCupomFiscal.Vl_ComissaoVendedor,")
        s.AppendLine("       ItemCupomFiscal.Vl_UnitTabela,")
        s.AppendLine("       ItemCupomFiscal.Vl_UnitVenda")
        s.AppendLine("FROM   ItemCupomFiscal")

        Dim TemWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Impressora=@NoImpressora")
        End If

        If NoItem <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Item=@NoItem")
        End If

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row checksum, using the same FROM clause, join and filters as
    ''' _obterSQLSelect. Because BINARY_CHECKSUM(*) depends on the FROM clause rather than the
    ''' select list, the value here equals the No_CheckSum that _obterSQLSelect returns for the same
    ''' row while that row is unchanged.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoItem As Byte) As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("SELECT ")
        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        s.AppendLine("FROM   ItemCupomFiscal")
        s.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        s.AppendLine("       And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")

        Dim TemWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Impressora=@NoImpressora")
        End If

        If NoItem <> Nothing Then
            If TemWhere = False Then
                s.AppendLine("WHERE    ")
                TemWhere = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("ItemCupomFiscal.No_Item=@NoItem")
        End If

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Inserts one item from 38 parameters, one per column, each named @ followed by the column
    ''' name. The column list and the VALUES list are matched by position, so a column added or
    ''' removed in one list must be added or removed at the same place in the other.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("INSERT INTO ItemCupomFiscal")
        s.AppendLine("           (Cd_Abastecimento")
        s.AppendLine("           ,Cd_Bico")
        s.AppendLine("           ,Cd_CFOP")
        s.AppendLine("           ,Cd_CompCFOP")
        s.AppendLine("           ,Cd_Kardex")
        s.AppendLine("           ,Cd_PessoaUsuaria")
        s.AppendLine("           ,Cd_PonVen")
        s.AppendLine("           ,Cd_Produto")
        s.AppendLine("           ,Cd_SisTubulacao")
        s.AppendLine("           ,Cd_Unidade")
        s.AppendLine("           ,Dt_Emissao")
        s.AppendLine("           ,Ic_Excluido")
        s.AppendLine("           ,Ic_Sincronizado")
        ' No_ChecksumPAF is inserted from whatever value the caller passes. Unless that equals
        ' what _selectUpDateCheckSumDeRegistroPAFSQL computes, the new row passes
        ' _selectValidarCheckSumDeRegistroPAFSQL only after that update has run for its key.
        s.AppendLine("           ,No_ChecksumPAF")
        s.AppendLine("           ,No_CstPisCofins")
        s.AppendLine("           ,No_CupomFiscal")
        s.AppendLine("           ,No_Impressora")
        s.AppendLine("           ,No_Item")
        s.AppendLine("           ,No_NaturezaReceita")
        s.AppendLine("           ,No_SitTributaria")
        s.AppendLine("           ,No_TribIcms")
        s.AppendLine("           ,Qt_KmPorLitro")
        s.AppendLine("           ,Qt_Unidade")
        s.AppendLine("           ,Qt_UnidadeECF")
        s.AppendLine("           ,Tx_AliquotaEstadual")
        s.AppendLine("           ,Tx_AliquotaFederal")
        s.AppendLine("           ,Tx_AliquotaMunicipal")
        s.AppendLine("           ,Tx_BaseCalculo")
        s.AppendLine("           ,Tx_Icms")
        s.AppendLine("           ,Tx_Iss")
        s.AppendLine("           ,Vl_AltAut")
        s.AppendLine("           ,Vl_AltDig")
        s.AppendLine("           ,Vl_AltFinalCupom")
        s.AppendLine("           ,Vl_BCCofins")
        s.AppendLine("           ,Vl_BCPis")
        s.AppendLine("           ,Vl_ComissaoVendedor")
        s.AppendLine("           ,Vl_UnitTabela")
        s.AppendLine("           ,Vl_UnitVenda)")
        ' The VALUES list repeats the column order above, so each parameter lands in the column of
        ' the same name only while both lists stay aligned.
        s.AppendLine("VALUES")
        s.AppendLine("           (@Cd_Abastecimento")
        s.AppendLine("           ,@Cd_Bico")
        s.AppendLine("           ,@Cd_CFOP")
        s.AppendLine("           ,@Cd_CompCFOP")
        s.AppendLine("           ,@Cd_Kardex")
        s.AppendLine("           ,@Cd_PessoaUsuaria")
        s.AppendLine("           ,@Cd_PonVen")
        s.AppendLine("           ,@Cd_Produto")
        s.AppendLine("           ,@Cd_SisTubulacao")
        s.AppendLine("           ,@Cd_Unidade")
        s.AppendLine("           ,@Dt_Emissao")
        s.AppendLine("           ,@Ic_Excluido")
        s.AppendLine("           ,@Ic_Sincronizado")
        s.AppendLine("           ,@No_ChecksumPAF")
        s.AppendLine("           ,@No_CstPisCofins")
        s.AppendLine("           ,@No_CupomFiscal")
        s.AppendLine("           ,@No_Impressora")
        s.AppendLine("           ,@No_Item")
        s.AppendLine("           ,@No_NaturezaReceita")
        s.AppendLine("           ,@No_SitTributaria")
        s.AppendLine("           ,@No_TribIcms")
        s.AppendLine("           ,@Qt_KmPorLitro")
        s.AppendLine("           ,@Qt_Unidade")
        s.AppendLine("           ,@Qt_UnidadeECF")
        s.AppendLine("           ,@Tx_AliquotaEstadual")
        s.AppendLine("           ,@Tx_AliquotaFederal")
        s.AppendLine("           ,@Tx_AliquotaMunicipal")
        s.AppendLine("           ,@Tx_BaseCalculo")
        s.AppendLine("           ,@Tx_Icms")
        s.AppendLine("           ,@Tx_Iss")
        s.AppendLine("           ,@Vl_AltAut")
        s.AppendLine("           ,@Vl_AltDig")
        s.AppendLine("           ,@Vl_AltFinalCupom")
        s.AppendLine("           ,@Vl_BCCofins")
        s.AppendLine("           ,@Vl_BCPis")
        s.AppendLine("           ,@Vl_ComissaoVendedor")
        s.AppendLine("           ,@Vl_UnitTabela")
        s.AppendLine("           ,@Vl_UnitVenda)")

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Overwrites all 33 non-key columns of the item that matches the five key parameters. The key
    ''' columns appear only in the WHERE clause, so this text cannot move an item to another user,
    ''' date, receipt, printer or item number. If no row matches, nothing changes.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("Update ItemCupomFiscal")
        s.AppendLine("SET    Cd_Abastecimento = @Cd_Abastecimento")
        s.AppendLine("      ,Cd_Bico = @Cd_Bico")
        s.AppendLine("      ,Cd_CFOP = @Cd_CFOP")
        s.AppendLine("      ,Cd_CompCFOP = @Cd_CompCFOP")
        s.AppendLine("      ,Cd_Kardex = @Cd_Kardex")
        s.AppendLine("      ,Cd_PonVen = @Cd_PonVen")
        s.AppendLine("      ,Cd_Produto = @Cd_Produto")
        s.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
        s.AppendLine("      ,Cd_Unidade = @Cd_Unidade")
        s.AppendLine("      ,Ic_Excluido = @Ic_Excluido")
        s.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' No_ChecksumPAF is overwritten as well. After an update that changes any hashed column,
        ' for example Qt_Unidade or Vl_UnitVenda, the stored checksum is stale until
        ' _selectUpDateCheckSumDeRegistroPAFSQL runs for the same key.
        s.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        s.AppendLine("      ,No_CstPisCofins = @No_CstPisCofins")
        s.AppendLine("      ,No_NaturezaReceita = @No_NaturezaReceita")
        s.AppendLine("      ,No_SitTributaria = @No_SitTributaria")
        s.AppendLine("      ,No_TribIcms = @No_TribIcms")
        s.AppendLine("      ,Qt_KmPorLitro = @Qt_KmPorLitro")
        s.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        s.AppendLine("      ,Qt_UnidadeECF = @Qt_UnidadeECF")
        s.AppendLine("      ,Tx_AliquotaEstadual = @Tx_AliquotaEstadual")
        s.AppendLine("      ,Tx_AliquotaFederal = @Tx_AliquotaFederal")
        s.AppendLine("      ,Tx_AliquotaMunicipal = @Tx_AliquotaMunicipal")
        s.AppendLine("      ,Tx_BaseCalculo = @Tx_BaseCalculo")
        s.AppendLine("      ,Tx_Icms = @Tx_Icms")
        s.AppendLine("      ,Tx_Iss = @Tx_Iss")
        s.AppendLine("      ,Vl_AltAut = @Vl_AltAut")
        s.AppendLine("      ,Vl_AltDig = @Vl_AltDig")
        s.AppendLine("      ,Vl_AltFinalCupom = @Vl_AltFinalCupom")
        s.AppendLine("      ,Vl_BCCofins = @Vl_BCCofins")
        s.AppendLine("      ,Vl_BCPis = @Vl_BCPis")
        s.AppendLine("      ,Vl_ComissaoVendedor = @Vl_ComissaoVendedor")
        s.AppendLine("      ,Vl_UnitTabela = @Vl_UnitTabela")
        s.AppendLine("      ,Vl_UnitVenda = @Vl_UnitVenda")
        ' These key parameters use underscored names such as @Cd_PessoaUsuaria, unlike the
        ' @CdPessoaUsuaria used by the select builders, so parameters prepared for a select do not
        ' bind here.
        s.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        s.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        s.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        s.AppendLine("       And No_Impressora = @No_Impressora")
        s.AppendLine("       And No_Item = @No_Item")

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Removes the item that matches all five key parameters. The stored table count is not touched
    ''' here, so after a delete _selectValidarCheckSumDeTabelaPAFSQL reports a negative difference
    ''' until _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("DELETE ")
        s.AppendLine("FROM   ItemCupomFiscal")
        s.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        s.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        s.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        s.AppendLine("       And No_Impressora = @No_Impressora")
        s.AppendLine("       And No_Item = @No_Item")

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Recomputes and stores one item's record checksum from a fixed string literal followed by 14
    ''' of its columns in a fixed order. Columns outside that list, such as Tx_Icms, Vl_BCPis or
    ''' Ic_Sincronizado, can change without affecting the stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("Update ItemCupomFiscal")
        ' The literal and the column list, including their order, must be identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM depends on its arguments
        ' and their order. Otherwise the two values will generally differ and rows fail
        ' validation.
        s.AppendLine("SET    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Abastecimento,Cd_Bico,Cd_Kardex,Cd_PessoaUsuaria,Cd_Produto,Dt_Emissao,")
        s.AppendLine("                                 Ic_Excluido,No_CupomFiscal,No_Impressora,No_Item,Qt_Unidade,Qt_UnidadeECF,Vl_UnitVenda,No_SitTributaria)")
        ' The keys are listed in a different order than in the update and delete texts, but the
        ' parameter names are the same underscored ones, so the same five parameters serve all of
        ' these commands.
        s.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        s.AppendLine("       And No_Impressora = @No_Impressora")
        s.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        s.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        s.AppendLine("       And No_Item = @No_Item")

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Stores the number of items with a non-null No_CupomFiscal in the CheckSumTabela row whose
    ''' Nm_Tabela is 'ItemCupomFiscal'. If that row does not exist, the update affects nothing, and
    ''' the validation query then compares against 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("UPDATE CheckSumTabela")
        ' The count runs over the whole table with no key filter, so a single call brings the
        ' stored value in line with every insert and delete made since the previous call.
        s.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_CupomFiscal),0) FROM ItemCupomFiscal)")
        s.AppendLine("WHERE  Nm_Tabela = 'ItemCupomFiscal'")

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Returns Qt_DiferencaCheckSum as the current item count minus the stored count, reading a
    ''' missing CheckSumTabela row as 0. Example: 57 items against a stored 55 give 2, and 56 items
    ''' against a stored 57 give -1. A result of zero means the two counts agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim s As New System.Text.StringBuilder()
        ' An aggregate without GROUP BY yields exactly one row, so the caller gets a row even when
        ' ItemCupomFiscal is empty; in that case the result is 0 minus the absolute stored value.
        s.AppendLine("SELECT ABS(IsNull(Count(No_CupomFiscal),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        s.AppendLine("                                                          FROM   CheckSumTabela")
        s.AppendLine("                                                          WHERE  CheckSumTabela.Nm_Tabela = 'ItemCupomFiscal'),0)) As Qt_DiferencaCheckSum")
        s.AppendLine("FROM ItemCupomFiscal")

        Return s.ToString()

    End Function

    ''' <summary>
    ''' Checks one item's stored record checksum against a fresh computation over the same literal
    ''' and columns used by _selectUpDateCheckSumDeRegistroPAFSQL. It returns the difference of the
    ''' absolute values as Qt_DiferencaCheckSum, with a NULL stored value counted as 0. Example: a
    ''' stored -1234 and a recomputed -1234 give 1234 - 1234 = 0. After a hashed column changes, the
    ''' result is nonzero unless the new checksum happens to have the same absolute value.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim s As New System.Text.StringBuilder()
        s.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - Abs(BINARY_CHECKSUM('na67ca',Cd_Abastecimento,Cd_Bico,Cd_Kardex,Cd_PessoaUsuaria,Cd_Produto,Dt_Emissao,")
        s.AppendLine("                                           Ic_Excluido,No_CupomFiscal,No_Impressora,No_Item,Qt_Unidade,Qt_UnidadeECF,Vl_UnitVenda,No_SitTributaria)) As Qt_DiferencaCheckSum")
        s.AppendLine("FROM   ItemCupomFiscal")
        ' If no item matches the five keys, the query returns no row at all rather than a
        ' difference, so an empty result means the item is absent, which is distinct from a
        ' difference of 0.
        s.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        s.AppendLine("       And No_Impressora = @No_Impressora")
        s.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        s.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        s.AppendLine("       And No_Item = @No_Item")

        Return s.ToString()

    End Function

End Class
