' Builds the SQL Server statement text that the product data-access layer runs, with each Shared
' function returning one statement or batch as a string and keeping no state between calls. Most
' filtered selects share one pattern: a local flag records whether WHERE has already been written,
' so the first active filter opens the clause and every later one is joined with And. Values
' normally reach the database through named parameters that the caller must bind. The exceptions
' are _vereficarSeEPermitidoVendaDoItemSQL, which writes its arguments into the text, and the
' Order By of _consultarSQLSelect. Besides reading and writing Produto, the functions produce new
' product codes, store and validate row and table checksums, compute negotiated prices and daily
' averages with purchase suggestions, and check per-Cliente sale restrictions.
Imports System.Text

Friend Class ProdutoDALSQL
    ''' <summary>
    ''' Returns a two-statement batch: a select that produces the next product code, then an update
    ''' that advances the counter row for Cd_Produto. The select comes first, so the value read is
    ''' the counter before the increment. Both statements must run together in one batch, or the
    ''' code handed out and the counter will no longer stay paired.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        ' The code is built by joining the counter's digits and Parametro.No_BD as text, then
        ' converting back to an integer. For example, counter 57 with No_BD 3 gives '57' + '3' =
        ' '573', so 573. Appending digits multiplies the counter by a power of ten, so a large
        ' counter can exceed the integer range and make the conversion fail.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' The comma join pairs the counter row with every Parametro row, so the select returns one
        ' row per Parametro row. The Nm_Atributo filter picks the Cd_Produto counter; with no such
        ' row the select returns nothing and the update changes nothing.
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Produto'")

        ' Increments the same counter row the select just read, so the next call returns a
        ' different code.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Produto'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the full product listing with lookups, computed columns and optional filters. Each
    ''' optional argument has a value meaning "no filter": 0 for the integer codes and NoTipo, an
    ''' empty string for CdCodBarras, NmProduto, DsGTIN and NmCampoParaOrdernar, -1 for FlVendBomba
    ''' and IcAtivo, and False for IcProdutoParaRevenda. A call with every default returns all
    ''' products of all users. Each active filter except IcProdutoParaRevenda adds a predicate bound
    ''' to a parameter named like the argument, which the caller must supply.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0, Optional CdGrupoProduto As Int32 = 0, Optional CdCodBarras As String = "", Optional NmProduto As String = "", Optional NoTipo As Integer = 0, Optional FlVendBomba As Int32 = -1, Optional IcAtivo As Int32 = -1, Optional DsGTIN As String = "", Optional IcProdutoParaRevenda As Boolean = False, Optional NmCampoParaOrdernar As String = "") As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Produto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Produto.Cd_Produto,")
        sql.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("       Produto.Cd_GrupoNBM,")
        sql.AppendLine("       Produto.Cd_GrupoProduto,")
        sql.AppendLine("       Produto.Cd_GrupoTributacaoPIS,")
        sql.AppendLine("       Produto.Cd_Natureza,")
        sql.AppendLine("       Produto.Cd_Origem,")
        sql.AppendLine("       Produto.Cd_ProdutoANP,")
        sql.AppendLine("       Produto.Cd_ProdutoSEF,")
        sql.AppendLine("       Produto.Cd_Unidade,")
        sql.AppendLine("       Produto.Ds_CalculoValorTotal,")
        sql.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        sql.AppendLine("       Produto.Ds_SiglaProduto,")
        sql.AppendLine("       Produto.Fl_Complemento,")
        sql.AppendLine("       Produto.Fl_VendBomba,")
        sql.AppendLine("       Produto.Ic_Ativo,")
        sql.AppendLine("       Produto.Ic_PermitidoVenderFracaoDeUnidade,")
        sql.AppendLine("       Produto.Ic_Sincronizado,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Produto.No_CalculoValorTotal,")
        sql.AppendLine("       Produto.No_ChecksumPAF,")
        sql.AppendLine("       Produto.No_PresIcms,")
        sql.AppendLine("       Produto.No_SitTributaria,")
        sql.AppendLine("       Produto.No_Tipo,")
        sql.AppendLine("       Produto.No_TipoProducao,")
        sql.AppendLine("       Produto.No_TribIcms,")
        sql.AppendLine("       Produto.Qt_DiferencaInventarioEstoque,")
        sql.AppendLine("       Produto.Qt_Emitir,")
        sql.AppendLine("       Produto.Qt_Estoque,")
        sql.AppendLine("       Produto.Qt_EstoqueMinimo,")
        sql.AppendLine("       Produto.Qt_SugestaoDeCompra,")
        sql.AppendLine("       Produto.Qt_Venda,")
        sql.AppendLine("       Produto.Tx_BaseCalculo,")
        sql.AppendLine("       Produto.Tx_Icms,")
        sql.AppendLine("       Produto.Tx_IcmsStAnterior,")
        sql.AppendLine("       Produto.Tx_IcmsSub,")
        sql.AppendLine("       Produto.Vl_BaseCalculoIcmsStAnterior,")
        sql.AppendLine("       Produto.Vl_CredIcmsMedio,")
        sql.AppendLine("       Produto.Vl_CredIcmsMedioInicial,")
        sql.AppendLine("       Produto.Vl_CustoMedio,")
        sql.AppendLine("       Produto.Vl_PresIcms,")
        sql.AppendLine("       Produto.Cd_CEST,")
        sql.AppendLine("       Produto.Ic_SemGTIN,")
        sql.AppendLine("       Produto.Im_Produto,")
        ' Vl_UltimoCusto is the unit value of the newest Kardex movement of type 10 for this
        ' product, ordered by Dt_Movimento descending. IsNull turns "no such movement" into 0. If
        ' two type-10 movements share the newest date, which one TOP 1 takes is not fixed.
        sql.AppendLine("       IsNull((SELECT   TOP 1")
        sql.AppendLine("                        KardexUltimoCusto.Vl_Unitario")
        sql.AppendLine("               FROM     Kardex As KardexUltimoCusto")
        sql.AppendLine("               Where    KardexUltimoCusto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                        And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10")
        sql.AppendLine("                        And KardexUltimoCusto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("               ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0) As Vl_UltimoCusto,")
        sql.AppendLine("       Produto.Qt_EstoqueInicial,")
        sql.AppendLine("       Produto.Vl_CustoMedioInicial,")
        sql.AppendLine("       Produto.Cd_GrupoProdutoTef,")
        ' The three Case expressions turn stored numeric codes into display text; for example,
        ' No_Tipo 1 becomes 'TIPO PRODUTOS REVENDA'. A code with no When branch maps to an empty
        ' string. This first alias repeats the name of the stored Produto.Ds_CalculoValorTotal
        ' selected above, so the result carries two columns with that name.
        sql.AppendLine("       Case No_CalculoValorTotal When 1 Then 'ARREDONDAMENTO' When 2 Then 'TRUNCAMENTO' Else '' End As Ds_CalculoValorTotal,")
        sql.AppendLine("       Case No_Tipo When 0 Then 'TIPO INDEFINO' When 1 Then 'TIPO PRODUTOS REVENDA' When 2 Then 'TIPO SERVIÇOS' When 3 Then 'TIPO PRODUTOS CONSUMO' When 4 Then 'INSUMO' When 5 Then 'INSUMO REVENDA' Else '' End As Ds_Tipo,")
        sql.AppendLine("       Case No_TipoProducao When 1 Then 'PRODUÇÃO PROPRIA' When 2 Then 'PRODUÇÃO TERCEIRO' Else '' End As Ds_TipoProducao,")
        sql.AppendLine("       Unidade.Ds_UnidadeMedida,")
        sql.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        sql.AppendLine("       ProdutoANP.Nm_ProdutoANP,")
        ' The displayed barcode comes from a correlated subquery on EAN13, not from the optional
        ' EAN13 join further down. With no ORDER BY, which code is shown is not fixed when a
        ' product has several, and the column is NULL when the product has none.
        sql.AppendLine("       (Select Top 1 Cd_CodBarras")
        sql.AppendLine("        From EAN13")
        sql.AppendLine("        Where EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("              And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        sql.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
        sql.AppendLine("       PrecoProduto.Vl_Preco,")
        ' PrecoProduto and the fidelity table are left-joined on both user and product. A product
        ' without a price row still appears with a NULL Vl_Preco, and one without a fidelity row
        ' gets the modality 'OUTRO'.
        sql.AppendLine("       IsNULL(ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto,'OUTRO') As Ds_ModalidadeProduto,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, including the
        ' joined lookups, so a change in a lookup row changes the value too.
        ' _obterNoCheckSumSQLSelect uses the same joins, so its value matches this one. The
        ' exception is when the EAN13 join below is added, which brings extra columns into this
        ' checksum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Produto")
        ' Every lookup is a LEFT JOIN. A product missing a nature, group, unit, PIS group or ANP
        ' code is still listed, with NULL in the looked-up columns.
        sql.AppendLine("       LEFT JOIN NaturezaProduto On NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        sql.AppendLine("       LEFT JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("       LEFT JOIN Unidade On Unidade.Cd_Unidade = Produto.Cd_Unidade")
        sql.AppendLine("       LEFT JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("       LEFT JOIN ProdutoANP On ProdutoANP.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        sql.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("       LEFT JOIN ProdutoProgramaFidelidadeAdministradora On ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                                                    And ProdutoProgramaFidelidadeAdministradora.Cd_Produto = Produto.Cd_Produto")


        ' EAN13 is joined only when a barcode or GTIN filter will reference EAN13.Cd_CodBarras in
        ' the WHERE clause. Without such a filter, the join would repeat each product once per
        ' barcode it has. With the filter, a product is listed once for each of its codes that
        ' matches.
        If DsGTIN <> String.Empty OrElse CdCodBarras <> String.Empty Then
            sql.AppendLine("       LEFT JOIN EAN13 On EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            sql.AppendLine("                       And EAN13.Cd_Produto = Produto.Cd_Produto")
        End If

        ' Tracks whether WHERE has been written. It starts False; the first active filter writes
        ' WHERE and sets it, and every later filter writes And instead. The order of the If blocks
        ' changes only the text, not the rows. Example: CdPessoaUsuaria 3 and NmProduto 'GAS%'
        ' give WHERE, Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria, And, Produto.Nm_Produto Like
        ' @NmProduto, each on its own line.
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        If CdGrupoProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The group filter tests the joined GrupoProduto row, not Produto's own column. A
            ' product whose group code has no GrupoProduto row is therefore never returned when
            ' this filter is active.
            sql.AppendLine("GrupoProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If
        ' Compares against the joined EAN13 table. The join above is always present when this line
        ' is reached, because both depend on CdCodBarras being non-empty.
        If CdCodBarras <> String.Empty Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("EAN13.Cd_CodBarras=@CdCodBarras")
        End If

        If NmProduto <> String.Empty Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE       ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("          And")
            End If
            ' Like is used as given, with no wildcards added. The caller chooses between an exact
            ' match such as 'GASOLINA' and a pattern such as '%GAS%'.
            sql.AppendLine("Produto.Nm_Produto Like @NmProduto")
        End If

        If NoTipo <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.No_Tipo =@NoTipo")
        End If

        ' -1 is the "no filter" value for FlVendBomba and IcAtivo. This leaves 0 usable as a real
        ' filter value, unlike the integer codes above, where 0 means no filter.
        If FlVendBomba <> -1 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Fl_VendBomba =@FlVendBomba")
        End If

        If IcAtivo <> -1 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Ic_Ativo =@IcAtivo")
        End If

        ' Compares to the same EAN13.Cd_CodBarras column as the CdCodBarras filter. When both
        ' arguments are passed, two equality conditions apply to that column, so rows come back
        ' only when the two values are equal.
        If DsGTIN <> String.Empty Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("EAN13.Cd_CodBarras =@DsGTIN")
        End If

        ' Keeps No_Tipo 1 and 5, which the Case above labels 'TIPO PRODUTOS REVENDA' and 'INSUMO
        ' REVENDA'. It combines with a NoTipo filter as an intersection: NoTipo 2 with this flag
        ' matches no product, while NoTipo 5 with this flag keeps type 5.
        If IcProdutoParaRevenda = True Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.No_Tipo In (1,5)")
        End If

        ' The field name is appended to the text as received rather than bound, so it must be a
        ' column or expression valid in this query, such as Produto.Nm_Produto. Append (not
        ' AppendLine) leaves it as the last text of the statement.
        If NmCampoParaOrdernar <> String.Empty Then
            sql.AppendLine("Order By ").Append(NmCampoParaOrdernar)
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns, lookups and checksum as _consultarSQLSelect, filtered only by user
    ''' and product, and never joins EAN13. Its No_CheckSum therefore equals the value from
    ''' _obterNoCheckSumSQLSelect for the same product. The arguments are ByRef but only read. 0 in
    ''' either one drops that filter, and with both 0 every product is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String
        'Tabela Principal
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Produto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Produto.Cd_Produto,")
        sql.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("       Produto.Cd_GrupoNBM,")
        sql.AppendLine("       Produto.Cd_GrupoProduto,")
        sql.AppendLine("       Produto.Cd_GrupoTributacaoPIS,")
        sql.AppendLine("       Produto.Cd_Natureza,")
        sql.AppendLine("       Produto.Cd_Origem,")
        sql.AppendLine("       Produto.Cd_ProdutoANP,")
        sql.AppendLine("       Produto.Cd_ProdutoSEF,")
        sql.AppendLine("       Produto.Cd_Unidade,")
        sql.AppendLine("       Produto.Ds_CalculoValorTotal,")
        sql.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        sql.AppendLine("       Produto.Ds_SiglaProduto,")
        sql.AppendLine("       Produto.Fl_Complemento,")
        sql.AppendLine("       Produto.Fl_VendBomba,")
        sql.AppendLine("       Produto.Ic_Ativo,")
        sql.AppendLine("       Produto.Ic_PermitidoVenderFracaoDeUnidade,")
        sql.AppendLine("       Produto.Ic_Sincronizado,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Produto.No_CalculoValorTotal,")
        sql.AppendLine("       Produto.No_ChecksumPAF,")
        sql.AppendLine("       Produto.No_PresIcms,")
        sql.AppendLine("       Produto.No_SitTributaria,")
        sql.AppendLine("       Produto.No_Tipo,")
        sql.AppendLine("       Produto.No_TipoProducao,")
        sql.AppendLine("       Produto.No_TribIcms,")
        sql.AppendLine("       Produto.Qt_DiferencaInventarioEstoque,")
        sql.AppendLine("       Produto.Qt_Emitir,")
        sql.AppendLine("       Produto.Qt_Estoque,")
        sql.AppendLine("       Produto.Qt_EstoqueMinimo,")
        sql.AppendLine("       Produto.Qt_SugestaoDeCompra,")
        sql.AppendLine("       Produto.Qt_Venda,")
        sql.AppendLine("       Produto.Tx_BaseCalculo,")
        sql.AppendLine("       Produto.Tx_Icms,")
        sql.AppendLine("       Produto.Tx_IcmsStAnterior,")
        sql.AppendLine("       Produto.Tx_IcmsSub,")
        sql.AppendLine("       Produto.Vl_BaseCalculoIcmsStAnterior,")
        sql.AppendLine("       Produto.Vl_CredIcmsMedio,")
        sql.AppendLine("       Produto.Vl_CredIcmsMedioInicial,")
        sql.AppendLine("       Produto.Vl_CustoMedio,")
        sql.AppendLine("       Produto.Vl_PresIcms,")
        sql.AppendLine("       Produto.Cd_CEST,")
        sql.AppendLine("       Produto.Ic_SemGTIN,")
        sql.AppendLine("       Produto.Im_Produto,")
        sql.AppendLine("       IsNull((SELECT   TOP 1")
        sql.AppendLine("                        KardexUltimoCusto.Vl_Unitario")
        sql.AppendLine("               FROM     Kardex As KardexUltimoCusto")
        sql.AppendLine("               Where    KardexUltimoCusto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                        And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10")
        sql.AppendLine("                        And KardexUltimoCusto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("               ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0) As Vl_UltimoCusto,")
        sql.AppendLine("       Produto.Qt_EstoqueInicial,")
        sql.AppendLine("       Produto.Vl_CustoMedioInicial,")
        sql.AppendLine("       Produto.Cd_GrupoProdutoTef,")
        sql.AppendLine("       Case No_CalculoValorTotal When 1 Then 'ARREDONDAMENTO' When 2 Then 'TRUNCAMENTO' Else '' End As Ds_CalculoValorTotal,")
        sql.AppendLine("       Case No_Tipo When 0 Then 'TIPO INDEFINO' When 1 Then 'TIPO PRODUTOS REVENDA' When 2 Then 'TIPO SERVIÇOS' When 3 Then 'TIPO PRODUTOS CONSUMO' When 4 Then 'INSUMO' When 5 Then 'INSUMO REVENDA' Else '' End As Ds_Tipo,")
        sql.AppendLine("       Case No_TipoProducao When 1 Then 'PRODUÇÃO PROPRIA' When 2 Then 'PRODUÇÃO TERCEIRO' Else '' End As Ds_TipoProducao,")
        sql.AppendLine("       Unidade.Ds_UnidadeMedida,")
        sql.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        sql.AppendLine("       ProdutoANP.Nm_ProdutoANP,")
        sql.AppendLine("       (Select Top 1 Cd_CodBarras")
        sql.AppendLine("        From EAN13")
        sql.AppendLine("        Where EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("              And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        sql.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
        sql.AppendLine("       PrecoProduto.Vl_Preco,")
        sql.AppendLine("       IsNULL(ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto,'OUTRO') As Ds_ModalidadeProduto,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Produto")
        sql.AppendLine("       LEFT JOIN NaturezaProduto On NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        sql.AppendLine("       LEFT JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("       LEFT JOIN Unidade On Unidade.Cd_Unidade = Produto.Cd_Unidade")
        sql.AppendLine("       LEFT JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("       LEFT JOIN ProdutoANP On ProdutoANP.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        sql.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("       LEFT JOIN ProdutoProgramaFidelidadeAdministradora On ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                                                    And ProdutoProgramaFidelidadeAdministradora.Cd_Produto = Produto.Cd_Produto")
        ' Same WHERE/And flag as in _consultarSQLSelect. CdPessoaUsuaria 1 and CdProduto 25
        ' produce WHERE Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria, then And
        ' Produto.Cd_Produto=@CdProduto.
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads only Produto's own columns, with no joins, computed text or checksum, and filters by
    ''' user and product like _obterSQLSelect. With both keys set, it returns rows only when a
    ''' matching product exists, so the caller can tell existence from an empty result.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Produto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Produto.Cd_CEST,")
        sql.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("       Produto.Cd_GrupoNBM,")
        sql.AppendLine("       Produto.Cd_GrupoProduto,")
        sql.AppendLine("       Produto.Cd_GrupoTributacaoPIS,")
        sql.AppendLine("       Produto.Cd_Natureza,")
        sql.AppendLine("       Produto.Cd_Origem,")
        sql.AppendLine("       Produto.Cd_Produto,")
        sql.AppendLine("       Produto.Cd_ProdutoANP,")
        sql.AppendLine("       Produto.Cd_ProdutoSEF,")
        sql.AppendLine("       Produto.Cd_Unidade,")
        sql.AppendLine("       Produto.Ds_CalculoValorTotal,")
        sql.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        sql.AppendLine("       Produto.Ds_SiglaProduto,")
        sql.AppendLine("       Produto.Fl_Complemento,")
        sql.AppendLine("       Produto.Fl_VendBomba,")
        sql.AppendLine("       Produto.Ic_Ativo,")
        sql.AppendLine("       Produto.Ic_PermitidoVenderFracaoDeUnidade,")
        sql.AppendLine("       Produto.Ic_Sincronizado,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Produto.No_CalculoValorTotal,")
        sql.AppendLine("       Produto.No_ChecksumPAF,")
        sql.AppendLine("       Produto.No_PresIcms,")
        sql.AppendLine("       Produto.No_SitTributaria,")
        sql.AppendLine("       Produto.No_Tipo,")
        sql.AppendLine("       Produto.No_TipoProducao,")
        sql.AppendLine("       Produto.No_TribIcms,")
        sql.AppendLine("       Produto.Qt_DiferencaInventarioEstoque,")
        sql.AppendLine("       Produto.Qt_Emitir,")
        sql.AppendLine("       Produto.Qt_Estoque,")
        sql.AppendLine("       Produto.Qt_EstoqueMinimo,")
        sql.AppendLine("       Produto.Qt_SugestaoDeCompra,")
        sql.AppendLine("       Produto.Qt_Venda,")
        sql.AppendLine("       Produto.Tx_BaseCalculo,")
        sql.AppendLine("       Produto.Tx_Icms,")
        sql.AppendLine("       Produto.Tx_IcmsStAnterior,")
        sql.AppendLine("       Produto.Tx_IcmsSub,")
        sql.AppendLine("       Produto.Vl_BaseCalculoIcmsStAnterior,")
        sql.AppendLine("       Produto.Vl_CredIcmsMedio,")
        sql.AppendLine("       Produto.Vl_CredIcmsMedioInicial,")
        sql.AppendLine("       Produto.Vl_CustoMedio,")
        sql.AppendLine("       Produto.Vl_PresIcms,")
        sql.AppendLine("       Produto.Ic_SemGTIN,")
        sql.AppendLine("       Produto.Im_Produto,")
        ' This is the Vl_UltimoCusto stored in Produto. _consultarSQLSelect and _obterSQLSelect
        ' compute a column of the same name from Kardex instead, so the two values can differ.
        sql.AppendLine("       Produto.Vl_UltimoCusto,")
        sql.AppendLine("       Produto.Qt_EstoqueInicial,")
        sql.AppendLine("       Produto.Vl_CustoMedioInicial,")
        sql.AppendLine("       Produto.Cd_GrupoProdutoTef")
        sql.AppendLine("FROM   Produto")
        ' Same WHERE/And flag; with both arguments 0 the statement has no WHERE and reads the
        ' whole table.
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the same FROM and joins as _obterSQLSelect. A caller
    ''' can reread this one value and compare it with the No_CheckSum loaded earlier to see whether
    ''' the product or a joined lookup row has changed. Adding or removing a join here without
    ''' making the same change in _obterSQLSelect would make the two values stop matching.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String
        'Tabela Principal
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Produto")
        sql.AppendLine("       LEFT JOIN NaturezaProduto On NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        sql.AppendLine("       LEFT JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("       LEFT JOIN Unidade On Unidade.Cd_Unidade = Produto.Cd_Unidade")
        sql.AppendLine("       LEFT JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("       LEFT JOIN ProdutoANP On ProdutoANP.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        sql.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("       LEFT JOIN ProdutoProgramaFidelidadeAdministradora On ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                                                    And ProdutoProgramaFidelidadeAdministradora.Cd_Produto = Produto.Cd_Produto")
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Inserts one Produto row. Every listed column is bound to an @-prefixed parameter of the same
    ''' name, so the caller must add a value for each, including both key columns. Cd_Produto is not
    ''' generated by this statement; it has to arrive as a parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO Produto")
        sql.AppendLine("      (Cd_PessoaUsuaria")
        sql.AppendLine("      ,Cd_Produto")
        sql.AppendLine("      ,Cd_CEST")
        sql.AppendLine("      ,Cd_ContaMargemContribuicao")
        sql.AppendLine("      ,Cd_GrupoNBM")
        sql.AppendLine("      ,Cd_GrupoProduto")
        sql.AppendLine("      ,Cd_GrupoTributacaoPIS")
        sql.AppendLine("      ,Cd_Natureza")
        sql.AppendLine("      ,Cd_Origem")
        sql.AppendLine("      ,Cd_ProdutoANP")
        sql.AppendLine("      ,Cd_ProdutoSEF")
        sql.AppendLine("      ,Cd_Unidade")
        sql.AppendLine("      ,Ds_CalculoValorTotal")
        sql.AppendLine("      ,Ds_ClassificacaoFiscal")
        sql.AppendLine("      ,Ds_SiglaProduto")
        sql.AppendLine("      ,Fl_Complemento")
        sql.AppendLine("      ,Fl_VendBomba")
        sql.AppendLine("      ,Ic_Ativo")
        sql.AppendLine("      ,Ic_PermitidoVenderFracaoDeUnidade")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Produto")
        sql.AppendLine("      ,No_CalculoValorTotal")
        sql.AppendLine("      ,No_ChecksumPAF")
        sql.AppendLine("      ,No_PresIcms")
        sql.AppendLine("      ,No_SitTributaria")
        sql.AppendLine("      ,No_Tipo")
        sql.AppendLine("      ,No_TipoProducao")
        sql.AppendLine("      ,No_TribIcms ")
        sql.AppendLine("      ,Qt_DiferencaInventarioEstoque")
        sql.AppendLine("      ,Qt_Emitir")
        sql.AppendLine("      ,Qt_Estoque")
        sql.AppendLine("      ,Qt_EstoqueMinimo")
        sql.AppendLine("      ,Qt_SugestaoDeCompra")
        sql.AppendLine("      ,Qt_Venda")
        sql.AppendLine("      ,Tx_BaseCalculo")
        sql.AppendLine("      ,Tx_Icms")
        sql.AppendLine("      ,Tx_IcmsStAnterior")
        sql.AppendLine("      ,Tx_IcmsSub")
        sql.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("      ,Vl_CredIcmsMedio")
        sql.AppendLine("      ,Vl_CredIcmsMedioInicial")
        sql.AppendLine("      ,Vl_CustoMedio")
        sql.AppendLine("      ,Vl_PresIcms")
        sql.AppendLine("      ,Ic_SemGTIN")
        sql.AppendLine("      ,Im_Produto")
        ' Vl_UltimoCusto is written to the stored column from the caller's value. The select
        ' builders that compute a last cost from Kardex do not read this column.
        sql.AppendLine("      ,Vl_UltimoCusto")
        sql.AppendLine("      ,Qt_EstoqueInicial")
        sql.AppendLine("      ,Vl_CustoMedioInicial")
        sql.AppendLine("      ,Cd_GrupoProdutoTef)")
        ' VALUES matches the column list by position. Adding a column means adding it to both
        ' lists at the same place, or values will land in the wrong columns.
        sql.AppendLine("VALUES")
        sql.AppendLine("      (@Cd_PessoaUsuaria")
        sql.AppendLine("      ,@Cd_Produto")
        sql.AppendLine("      ,@Cd_CEST")
        sql.AppendLine("      ,@Cd_ContaMargemContribuicao")
        sql.AppendLine("      ,@Cd_GrupoNBM")
        sql.AppendLine("      ,@Cd_GrupoProduto")
        sql.AppendLine("      ,@Cd_GrupoTributacaoPIS")
        sql.AppendLine("      ,@Cd_Natureza")
        sql.AppendLine("      ,@Cd_Origem")
        sql.AppendLine("      ,@Cd_ProdutoANP")
        sql.AppendLine("      ,@Cd_ProdutoSEF")
        sql.AppendLine("      ,@Cd_Unidade")
        sql.AppendLine("      ,@Ds_CalculoValorTotal")
        sql.AppendLine("      ,@Ds_ClassificacaoFiscal")
        sql.AppendLine("      ,@Ds_SiglaProduto")
        sql.AppendLine("      ,@Fl_Complemento")
        sql.AppendLine("      ,@Fl_VendBomba")
        sql.AppendLine("      ,@Ic_Ativo")
        sql.AppendLine("      ,@Ic_PermitidoVenderFracaoDeUnidade")
        sql.AppendLine("      ,@Ic_Sincronizado")
        sql.AppendLine("      ,@Nm_Produto")
        sql.AppendLine("      ,@No_CalculoValorTotal")
        sql.AppendLine("      ,@No_ChecksumPAF")
        sql.AppendLine("      ,@No_PresIcms")
        sql.AppendLine("      ,@No_SitTributaria")
        sql.AppendLine("      ,@No_Tipo")
        sql.AppendLine("      ,@No_TipoProducao")
        sql.AppendLine("      ,@No_TribIcms ")
        sql.AppendLine("      ,@Qt_DiferencaInventarioEstoque")
        sql.AppendLine("      ,@Qt_Emitir")
        sql.AppendLine("      ,@Qt_Estoque")
        sql.AppendLine("      ,@Qt_EstoqueMinimo")
        sql.AppendLine("      ,@Qt_SugestaoDeCompra")
        sql.AppendLine("      ,@Qt_Venda")
        sql.AppendLine("      ,@Tx_BaseCalculo")
        sql.AppendLine("      ,@Tx_Icms")
        sql.AppendLine("      ,@Tx_IcmsStAnterior")
        sql.AppendLine("      ,@Tx_IcmsSub")
        sql.AppendLine("      ,@Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("      ,@Vl_CredIcmsMedio")
        sql.AppendLine("      ,@Vl_CredIcmsMedioInicial")
        sql.AppendLine("      ,@Vl_CustoMedio")
        sql.AppendLine("      ,@Vl_PresIcms")
        sql.AppendLine("      ,@Ic_SemGTIN")
        sql.AppendLine("      ,@Im_Produto")
        sql.AppendLine("      ,@Vl_UltimoCusto")
        sql.AppendLine("      ,@Qt_EstoqueInicial")
        sql.AppendLine("      ,@Vl_CustoMedioInicial")
        sql.AppendLine("      ,@Cd_GrupoProdutoTef)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of one product from the bound parameters. The caller must
    ''' supply current values for all of them, not only the changed ones. The key columns appear
    ''' only in the WHERE clause, so this statement cannot change them. If no row matches, nothing
    ''' is updated and no error is raised.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update Produto")
        sql.AppendLine("SET    Cd_CEST = @Cd_CEST")
        sql.AppendLine("      ,Cd_ContaMargemContribuicao = @Cd_ContaMargemContribuicao")
        sql.AppendLine("      ,Cd_GrupoNBM = @Cd_GrupoNBM")
        sql.AppendLine("      ,Cd_GrupoProduto = @Cd_GrupoProduto")
        sql.AppendLine("      ,Cd_GrupoTributacaoPIS = @Cd_GrupoTributacaoPIS")
        sql.AppendLine("      ,Cd_Natureza = @Cd_Natureza")
        sql.AppendLine("      ,Cd_Origem = @Cd_Origem")
        sql.AppendLine("      ,Cd_ProdutoANP = @Cd_ProdutoANP")
        sql.AppendLine("      ,Cd_ProdutoSEF = @Cd_ProdutoSEF")
        sql.AppendLine("      ,Cd_Unidade = @Cd_Unidade")
        sql.AppendLine("      ,Ds_CalculoValorTotal = @Ds_CalculoValorTotal")
        sql.AppendLine("      ,Ds_ClassificacaoFiscal = @Ds_ClassificacaoFiscal")
        sql.AppendLine("      ,Ds_SiglaProduto = @Ds_SiglaProduto")
        sql.AppendLine("      ,Fl_Complemento = @Fl_Complemento")
        sql.AppendLine("      ,Fl_VendBomba = @Fl_VendBomba")
        sql.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        sql.AppendLine("      ,Ic_PermitidoVenderFracaoDeUnidade = @Ic_PermitidoVenderFracaoDeUnidade")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Produto = @Nm_Produto")
        sql.AppendLine("      ,No_CalculoValorTotal = @No_CalculoValorTotal")
        sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sql.AppendLine("      ,No_PresIcms = @No_PresIcms")
        sql.AppendLine("      ,No_SitTributaria = @No_SitTributaria")
        sql.AppendLine("      ,No_Tipo = @No_Tipo")
        sql.AppendLine("      ,No_TipoProducao = @No_TipoProducao")
        sql.AppendLine("      ,No_TribIcms = @No_TribIcms")
        sql.AppendLine("      ,Qt_DiferencaInventarioEstoque = @Qt_DiferencaInventarioEstoque")
        sql.AppendLine("      ,Qt_Emitir = @Qt_Emitir")
        sql.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        sql.AppendLine("      ,Qt_EstoqueMinimo = @Qt_EstoqueMinimo")
        sql.AppendLine("      ,Qt_SugestaoDeCompra = @Qt_SugestaoDeCompra")
        sql.AppendLine("      ,Qt_Venda = @Qt_Venda")
        sql.AppendLine("      ,Tx_BaseCalculo = @Tx_BaseCalculo")
        sql.AppendLine("      ,Tx_Icms = @Tx_Icms")
        sql.AppendLine("      ,Tx_IcmsStAnterior = @Tx_IcmsStAnterior")
        sql.AppendLine("      ,Tx_IcmsSub = @Tx_IcmsSub")
        sql.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior = @Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("      ,Vl_CredIcmsMedio = @Vl_CredIcmsMedio")
        sql.AppendLine("      ,Vl_CredIcmsMedioInicial = @Vl_CredIcmsMedioInicial")
        sql.AppendLine("      ,Vl_CustoMedio = @Vl_CustoMedio")
        sql.AppendLine("      ,Vl_PresIcms = @Vl_PresIcms")
        sql.AppendLine("      ,Ic_SemGTIN = @Ic_SemGTIN")
        ' After this update, rerun _selectUpDateCheckSumDeRegistroPAFSQL, because several columns
        ' set here feed that stored checksum. Otherwise the record validation will report a
        ' difference.
        sql.AppendLine("      ,Im_Produto = @Im_Produto")
        sql.AppendLine("      ,Vl_UltimoCusto =@Vl_UltimoCusto")
        sql.AppendLine("      ,Qt_EstoqueInicial =@Qt_EstoqueInicial")
        sql.AppendLine("      ,Vl_CustoMedioInicial =@Vl_CustoMedioInicial")
        sql.AppendLine("      ,Cd_GrupoProdutoTef =@Cd_GrupoProdutoTef")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by the full key pair, so only rows of one user and one product can be removed; with
    ''' no match it affects no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Produto")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds a plain Produto select under alias A, without lookups or checksum. CdCodBarras is an
    ''' integer here, bound to a Like on Upper(A.Cd_CodBarras), and 0 means no barcode filter.
    ''' IcRestaurarDefaulSeNaoEcontrarRegistro and IcConsultaUltimoCusto do not change the column
    ''' list. Each only decides whether the same barcode condition is appended once more.
    ''' </summary>
    Friend Shared Function SelectObterProdutoSQL(Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0, Optional CdCodBarras As Int32 = 0, Optional IcRestaurarDefaulSeNaoEcontrarRegistro As Boolean = False, Optional IcConsultaUltimoCusto As Boolean = True) As String

        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       A.Cd_PessoaUsuaria,")
        sql.AppendLine("       A.Cd_Produto,")
        sql.AppendLine("       A.Cd_ContaMargemContribuicao,")
        sql.AppendLine("       A.Cd_GrupoNBM,")
        sql.AppendLine("       A.Cd_GrupoProduto,")
        sql.AppendLine("       A.Cd_GrupoTributacaoPIS,")
        sql.AppendLine("       A.Cd_Natureza,")
        sql.AppendLine("       A.Cd_Origem,")
        sql.AppendLine("       A.Cd_ProdutoANP,")
        sql.AppendLine("       A.Cd_ProdutoSEF,")
        sql.AppendLine("       A.Cd_Unidade,")
        sql.AppendLine("       A.Ds_CalculoValorTotal,")
        sql.AppendLine("       A.Ds_ClassificacaoFiscal,")
        sql.AppendLine("       A.Ds_SiglaProduto,")
        sql.AppendLine("       A.Fl_Complemento,")
        sql.AppendLine("       A.Fl_VendBomba,")
        sql.AppendLine("       A.Ic_Ativo,")
        sql.AppendLine("       A.Ic_PermitidoVenderFracaoDeUnidade,")
        sql.AppendLine("       A.Ic_Sincronizado,")
        sql.AppendLine("       A.Nm_Produto,")
        sql.AppendLine("       A.No_CalculoValorTotal,")
        sql.AppendLine("       A.No_ChecksumPAF,")
        sql.AppendLine("       A.No_PresIcms,")
        sql.AppendLine("       A.No_SitTributaria,")
        sql.AppendLine("       A.No_Tipo,")
        sql.AppendLine("       A.No_TipoProducao,")
        sql.AppendLine("       A.No_TribIcms,")
        sql.AppendLine("       A.Qt_DiferencaInventarioEstoque,")
        sql.AppendLine("       A.Qt_Emitir,")
        sql.AppendLine("       A.Qt_Estoque,")
        sql.AppendLine("       A.Qt_SugestaoDeCompra,")
        sql.AppendLine("       A.Qt_Venda,")
        sql.AppendLine("       A.Tx_BaseCalculo,")
        sql.AppendLine("       A.Tx_Icms,")
        sql.AppendLine("       A.Tx_IcmsStAnterior,")
        sql.AppendLine("       A.Tx_IcmsSub,")
        sql.AppendLine("       A.Vl_BaseCalculoIcmsStAnterior,")
        sql.AppendLine("       A.Vl_CredIcmsMedio,")
        sql.AppendLine("       A.Vl_CredIcmsMedioInicial,")
        sql.AppendLine("       A.Vl_CustoMedio,")
        sql.AppendLine("       A.Vl_PresIcms,")
        sql.AppendLine("       A.Im_Produto,")
        ' Vl_UltimoCusto comes from the stored Produto column, not from Kardex as in
        ' _consultarSQLSelect.
        sql.AppendLine("       A.Vl_UltimoCusto,")
        sql.AppendLine("       A.Qt_EstoqueInicial,")
        sql.AppendLine("       A.Vl_CustoMedioInicial,")
        sql.AppendLine("       A.Cd_GrupoProdutoTef")
        sql.AppendLine("FROM  Produto A")
        ' Same WHERE/And flag pattern as the other builders, under a different name.
        Dim IcAcescentaraClausulaWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                sql.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("A.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                sql.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("A.Cd_Produto=@CdProduto")
        End If

        If CdCodBarras <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                sql.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(A.Cd_CodBarras) Like @CdCodBarras")
        End If

        ' With CdCodBarras nonzero and the default arguments, this block and the next each add the
        ' condition from above once more. Repeating an identical And condition does not change
        ' which rows match, so the rows depend only on whether CdCodBarras is 0.
        If IcRestaurarDefaulSeNaoEcontrarRegistro AndAlso CdCodBarras <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                sql.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(A.Cd_CodBarras) Like @CdCodBarras")
        End If

        If IcConsultaUltimoCusto AndAlso CdCodBarras <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                sql.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(A.Cd_CodBarras) Like @CdCodBarras")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a constant literal followed by a fixed list
    ''' of one product's columns. _selectValidarCheckSumDeRegistroPAFSQL recomputes the same
    ''' expression. The literal, the column list and their order must therefore change in both
    ''' places together, or validation will report differences for unchanged rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update Produto")
        ' Columns outside this list, such as Qt_Estoque or Vl_CustoMedio, do not affect the
        ' checksum. Updating them leaves the stored value valid, while changing Nm_Produto or
        ' Tx_Icms requires running this update again.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Produto,Cd_Unidade,Nm_Produto,No_CalculoValorTotal,No_Tipo,No_TipoProducao,No_TribIcms,Tx_Icms)")
        sql.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Produto.Cd_Produto = @Cd_Produto")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current number of Produto rows in the CheckSumTabela row named 'Produto',
    ''' counting all users because there is no Cd_PessoaUsuaria filter. It must run after each
    ''' insert or delete for _selectValidarCheckSumDeTabelaPAFSQL to find a match. If CheckSumTabela
    ''' has no 'Produto' row, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Produto),0) FROM Produto)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Produto'")
        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        ' Live row count minus stored count, so 0 means they agree. Example: 120 products with 118
        ' stored gives 2, and 118 products with 120 stored gives -2; any nonzero value is a
        ' mismatch. A missing CheckSumTabela row counts as 0 stored.
        sql.AppendLine("SELECT ABS(IsNull(Count(Cd_Produto),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                                                      FROM   CheckSumTabela")
        sql.AppendLine("                                                      WHERE  CheckSumTabela.Nm_Tabela = 'Produto'),0)) As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM Produto")

        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        ' Stored checksum minus recomputed checksum, both as absolute values, so 0 means they
        ' agree. Because of ABS, a stored value equal to the negated recomputed one (stored -1234
        ' against 1234) also gives 0. A NULL No_ChecksumPAF is read as 0, giving a nonzero result
        ' unless the recomputed checksum is 0. A missing product returns no row.
        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Produto,Cd_Unidade,Nm_Produto,No_CalculoValorTotal,No_Tipo,No_TipoProducao,No_TribIcms,Tx_Icms)) As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Produto")
        sql.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Produto.Cd_Produto = @Cd_Produto")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds a short list of products with their price. The text already has Where
    ''' Produto.Ic_Ativo = 1, so the flag starts True and every filter, even the first one, is
    ''' appended with And. The arguments are ByVal and required. 0 drops an integer filter and -1
    ''' drops the IcAtivo filter.
    ''' </summary>
    Friend Shared Function _consultarProdutoSQLSelect(ByVal CdPessoaUsuaria As Int32, ByVal CdProduto As Int32, ByVal CdGrupoProduto As Int32, ByVal IcAtivo As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Produto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Produto.Cd_Produto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       PrecoProduto.Vl_Preco")
        sql.AppendLine("FROM   Produto")
        ' PrecoProduto is left-joined, so products without a price row are listed with a NULL
        ' Vl_Preco.
        sql.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("Where  Produto.Ic_Ativo = 1")
        Dim IcAdicionarWhereEAnd As Boolean = True
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        If CdGrupoProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Cd_GrupoProduto=@CdGrupoProduto")
        End If
        ' When IcAtivo is not -1, it adds a second condition on Ic_Ativo next to the fixed one
        ' written above.
        If IcAtivo <> -1 Then
            If IcAdicionarWhereEAnd = False Then
                sql.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Produto.Ic_Ativo = @IcAtivo")
        End If
        Return sql.ToString
    End Function

    Friend Shared Function _calcularVendaMediaDeProdutosNoPeriodoSQL() As String

        Dim sql As New Text.StringBuilder
        ' Drops a #Venda left by an earlier run on the same connection, so the CREATE TABLE below
        ' does not fail.
        sql.AppendLine("If OBJECT_ID('tempdb..#Venda') IS NOT NULL")
        sql.AppendLine("DROP TABLE #Venda")
        sql.AppendLine()
        sql.AppendLine("CREATE TABLE #Venda(")
        sql.AppendLine("       Cd_PessoaUsuaria int NOT NULL,")
        sql.AppendLine("       Cd_Produto int NOT NULL,")
        sql.AppendLine("       Qt_Unidade float NULL,")
        sql.AppendLine("       Dt_PrimeiraVenda datetime NULL,")
        sql.AppendLine("       Qt_DiasVenda int NULL)")
        sql.AppendLine()
        ' Totals type 20 quantities per product inside the period; products with no such movement
        ' in the period get no #Venda row. Dt_PrimeiraVenda starts NULL and Qt_DiasVenda starts at
        ' 0 until the next updates fill them. Between includes both ends, so a movement exactly at
        ' @DtFinal counts.
        sql.AppendLine("INSERT INTO #Venda")
        sql.AppendLine("SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_Produto,")
        sql.AppendLine("         Sum(Qt_Unidade) As Qt_Unidade,")
        sql.AppendLine("         Null,")
        sql.AppendLine("         0")
        sql.AppendLine("FROM     Kardex")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Cd_TipoMovimentoKardex = 20")
        sql.AppendLine("         And Dt_Movimento Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_Produto")
        sql.AppendLine()
        ' The first date is the earliest type 20 movement of the product over all time, not only
        ' inside the period. An older product therefore counts days from well before @DtInicial,
        ' which the cap two steps below corrects.
        sql.AppendLine("UPDATE   #Venda")
        sql.AppendLine("SET      Dt_PrimeiraVenda = (SELECT   MIN(B.Dt_Movimento)")
        sql.AppendLine("                             FROM     Kardex B")
        sql.AppendLine("                             WHERE    B.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
        sql.AppendLine("                                      And Cd_TipoMovimentoKardex = 20")
        sql.AppendLine("                                      And B.Cd_Produto = #Venda.Cd_Produto)")
        sql.AppendLine()
        ' Counts days from the first movement to GETDATE() on the server, not to @DtFinal. The
        ' correlated subquery reads the row's own Dt_PrimeiraVenda through alias B on the same
        ' key.
        sql.AppendLine("UPDATE   #Venda")
        sql.AppendLine("SET      Qt_DiasVenda = (SELECT   DATEDIFF(DAY,Dt_PrimeiraVenda,GETDATE())")
        sql.AppendLine("                         FROM     #Venda B")
        sql.AppendLine("                         WHERE    B.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
        sql.AppendLine("                                  And B.Cd_Produto = #Venda.Cd_Produto)")
        sql.AppendLine()
        ' Caps the day count at the period length. Example with a 30-day period: a product first
        ' moved 10 days ago keeps 10, so 50 units give 5 a day. One first moved a year ago is
        ' capped to 30, so 90 units give 3 a day.
        sql.AppendLine("UPDATE   #Venda")
        sql.AppendLine("Set      Qt_DiasVenda = DateDiff(d,@DtInicial,@DtFinal)")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Qt_DiasVenda > DateDiff(d,@DtInicial,@DtFinal)")
        sql.AppendLine()
        ' This update rewrites every Produto row of @CdPessoaUsuaria. Products with no type 20
        ' movement in the period get 0.
        sql.AppendLine("Update   Produto")
        ' NullIf turns a day count of 0, which happens when the first movement is today, into
        ' NULL. The division then yields NULL instead of a divide-by-zero error, and IsNull stores
        ' 0. Qt_Unidade is float, so fractions survive: 7 units over 2 days gives 3.5.
        sql.AppendLine("SET      Qt_Venda = Isnull((SELECT   B.Qt_Unidade / NullIf(Qt_DiasVenda,0)")
        sql.AppendLine("                            FROM     #Venda B")
        sql.AppendLine("                            WHERE    B.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And B.Cd_Produto = Produto.Cd_Produto),0)")
        sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Drops #Venda again at the end of the batch; this existence test looks up tempdb's
        ' SysObjects by name prefix instead of using OBJECT_ID.
        sql.AppendLine("If EXISTS( SELECT * from Tempdb ..SysObjects Where Name Like '#Venda%')")
        sql.AppendLine("DROP TABLE #Venda")
        sql.AppendLine()
        Return sql.ToString
    End Function

    Friend Shared Function _precoNegociadoProdutoSQL(IcExigirIdentificacaoDoClienteNoAbastecimento As Boolean)
        Dim sql As New Text.StringBuilder
        sql.AppendLine("--1) Declaração das variaveis ")
        ' Money keeps four decimal places, so intermediate prices carry that precision until the
        ' Round to three places below.
        sql.AppendLine("DECLARE @Vl_PrecoAbastecimento As Money")
        sql.AppendLine("DECLARE @Vl_PrecoAtualProduto As Money")
        sql.AppendLine("DECLARE @Vl_UnitTabela As Money")
        sql.AppendLine()
        sql.AppendLine("--2) Obtém o preço de tabela do combustível")
        ' A SELECT that assigns a variable leaves it unchanged when no row matches. Since the
        ' variable was just declared, it stays NULL, and the fallback in step 4 depends on that.
        sql.AppendLine("SELECT @Vl_PrecoAbastecimento = Vl_UnitTabela")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Abastecimento = @CdAbastecimento")
        sql.AppendLine()
        sql.AppendLine("--3) Obtém o preço do PrecoProduto")
        sql.AppendLine("SELECT @Vl_PrecoAtualProduto = Vl_Preco")
        sql.AppendLine("FROM   PrecoProduto")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @CdProduto")
        sql.AppendLine()
        sql.AppendLine("--4) Obtém o preço de tabela, se o 'preço Do abastecimento' é nulo, pega o 'preço Do PrecoProduto'")
        ' This is the base price for the negotiation formulas: the Abastecimento table price if
        ' present, otherwise the product's current price. If both are NULL, every percentage and
        ' value formula below gives NULL; only codes 30 and 31 and the Else branch still return a
        ' number.
        sql.AppendLine("SELECT @Vl_UnitTabela = IsNull(@Vl_PrecoAbastecimento,@Vl_PrecoAtualProduto)")
        sql.AppendLine()
        sql.AppendLine("--5) Obtém o preço de venda")
        ' The outer query returns one row per matching Produto, so a product not found for the
        ' user returns no rows at all. Each negotiated column is NULL when no active negotiation
        ' of its kind matches.
        sql.AppendLine("SELECT  @Vl_PrecoAtualProduto As Vl_Preco,")
        ' Reads Vl_Preco from the same Abastecimento row as step 2; it is NULL when
        ' @CdAbastecimento does not exist for this user.
        sql.AppendLine("       (SELECT Abastecimento.Vl_Preco")
        sql.AppendLine("        FROM   Abastecimento")
        sql.AppendLine("        WHERE  Abastecimento.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("               And Abastecimento.Cd_Abastecimento = @CdAbastecimento) As Vl_PrecoBico, -- Parametro")
        ' Each negotiation code maps to a formula on the base price, rounded to three decimals.
        ' With base 5.000, a percentage of 10 gives 4.500 under code 11 and 5.500 under code 21.
        ' An amount of 0.15 gives 4.850 under code 12 and 5.150 under code 22. Code 30 uses the
        ' amount itself as the price, and an unlisted code yields 0.
        sql.AppendLine("       (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        sql.AppendLine("                    When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        sql.AppendLine("                    When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        sql.AppendLine("                    When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        sql.AppendLine("                    When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        sql.AppendLine("                    When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        ' Code 31 takes Produto.Vl_CustoMedio rounded to three decimals, whatever the base price
        ' is.
        sql.AppendLine("                    When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        sql.AppendLine("                Else 0")
        sql.AppendLine("                End")
        sql.AppendLine("        FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("               INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        sql.AppendLine("                          And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        sql.AppendLine("        WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("               And NegociacaoDePreco.Ic_Ativo <> 0")
        sql.AppendLine("               And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        ' Audience 1 matches on sale type alone. Each of these subqueries is used as a single
        ' value, so two active matching negotiations for the same product make SQL Server stop the
        ' batch with an error.
        sql.AppendLine("               And NegociacaoDePreco.No_PublicoAlvo = 1 -- TipoVenda")
        ' The identification requirement is chosen while the text is built. IsNull reads a NULL
        ' setting as 0, so such negotiations count as not requiring identification.
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        sql.AppendLine("               And NegociacaoDePreco.Cd_TipoVenda = @CdTipoVenda) As Vl_PrecoTipoVenda1, -- Parametro")
        sql.AppendLine("       (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        sql.AppendLine("                    When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        sql.AppendLine("                    When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        sql.AppendLine("                    When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        sql.AppendLine("                    When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        sql.AppendLine("                    When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        sql.AppendLine("                    When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        sql.AppendLine("                Else 0")
        sql.AppendLine("                End")
        sql.AppendLine("         FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("                INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        sql.AppendLine("                                              And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        sql.AppendLine("          WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                 And NegociacaoDePreco.Ic_Ativo <> 0")
        sql.AppendLine("                 And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        ' Audience 2 matches on Cliente group alone, through @CdGrupoCliente.
        sql.AppendLine("                 And NegociacaoDePreco.No_PublicoAlvo = 2 -- Grupo de Clientes")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        sql.AppendLine("                 And NegociacaoDePreco.Cd_GrupoCliente = @CdGrupoCliente) As Vl_PrecoTipoVenda2, -- Parametro")
        sql.AppendLine("          (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        sql.AppendLine("                       When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        sql.AppendLine("                       When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        sql.AppendLine("                       When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        sql.AppendLine("                       When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        sql.AppendLine("                       When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        sql.AppendLine("                       When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        sql.AppendLine("                  Else 0")
        sql.AppendLine("                  End As Vl_PrecoNegociado")
        sql.AppendLine("           FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("                  INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        sql.AppendLine("           WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria =Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NegociacaoDePreco.Ic_Ativo <> 0")
        sql.AppendLine("                  And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        ' Audience 4 needs both sale type and Cliente group to match, which makes it narrower than
        ' audiences 1 and 2, each of which checks only one of them.
        sql.AppendLine("                  And NegociacaoDePreco.No_PublicoAlvo = 4 -- TipoVenda e Grupo de Clientes")
        sql.AppendLine("                  And NegociacaoDePreco.Cd_TipoVenda = @CdTipoVenda -- Parametro")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        sql.AppendLine("                  And NegociacaoDePreco.Cd_GrupoCliente = @CdGrupoCliente) As Vl_PrecoTipoVenda3, -- Parametro")
        sql.AppendLine("         (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        sql.AppendLine("                      When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        sql.AppendLine("                      When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        sql.AppendLine("                      When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        sql.AppendLine("                      When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        sql.AppendLine("                      When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        sql.AppendLine("                      When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        sql.AppendLine("                      Else 0")
        sql.AppendLine("                      End As Vl_PrecoNegociado")
        sql.AppendLine("          FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("                 INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        sql.AppendLine("                                              And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        sql.AppendLine("          WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria =Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                 And NegociacaoDePreco.Ic_Ativo <> 0")
        sql.AppendLine("                 And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        ' Audience 3 matches one specific Cliente through @CdCliente.
        sql.AppendLine("                 And NegociacaoDePreco.No_PublicoAlvo = 3 -- Cliente")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            sql.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        sql.AppendLine("                 And NegociacaoDePreco.Cd_Cliente = @CdCliente) As Vl_PrecoTipoVenda4, -- Parametro")
        sql.AppendLine("           (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        sql.AppendLine("                         When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        sql.AppendLine("                         When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        sql.AppendLine("                         When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        sql.AppendLine("                         When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        sql.AppendLine("                         When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        sql.AppendLine("                         When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        sql.AppendLine("                   Else 0")
        sql.AppendLine("                   End As Vl_PrecoNegociado")
        sql.AppendLine("            FROM   NegociacaoDePrecoProduto")
        sql.AppendLine("                   INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        sql.AppendLine("                                                And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        sql.AppendLine("            WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria =Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                   And NegociacaoDePreco.Ic_Ativo <> 0")
        sql.AppendLine("                   And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        ' Audience 5 needs both sale type and the specific Cliente to match.
        sql.AppendLine("                   And NegociacaoDePreco.No_PublicoAlvo = 5 -- TipoVenda e Cliente")
        sql.AppendLine("                   And NegociacaoDePreco.Cd_TipoVenda = @CdTipoVenda -- Parametro")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            sql.AppendLine("                   And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            sql.AppendLine("                   And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        sql.AppendLine("                   And NegociacaoDePreco.Cd_Cliente = @CdCliente) As Vl_PrecoTipoVenda5 -- Parametro")
        ' The outer query supplies the Produto row that each correlated subquery refers to. The
        ' variable-based columns do not depend on it, but they appear only if this product exists
        ' for the user.
        sql.AppendLine("FROM   Produto")
        sql.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("       And Produto.Cd_Produto = @CdProduto -- Parametro")
        sql.AppendLine()
        Return sql.ToString
    End Function

    Friend Shared Function _gestaoEstoqueSQL() As String
        Dim sql As New Text.StringBuilder
        ' The temp tables are dropped first so the batch can run again on the same connection
        ' without a "table already exists" error. Temp table names are stored in tempdb with a
        ' suffix, hence OBJECT_ID with the tempdb prefix.
        sql.AppendLine("If OBJECT_ID('tempdb..#TempProdutos') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempProdutos")
        sql.AppendLine()
        sql.AppendLine("If OBJECT_ID('tempdb..#VendaPeriodo') IS NOT NULL")
        sql.AppendLine("DROP TABLE #VendaPeriodo")
        sql.AppendLine()
        sql.AppendLine("-- Identificar quais produtos serão incluídos na relação de compra")
        ' Candidates are the user's products in @CdGrupoProduto, or in any group when it is 0.
        ' They must also appear on a NotaEntrada from @CdFornecedor, unless @CdFornecedor is 0.
        ' The INNER JOIN drops products whose group has no GrupoProduto row. Only Cd_Produto is
        ' kept, so the final join relies on its own Cd_PessoaUsuaria filter to stay within one
        ' user.
        sql.AppendLine("SELECT  Cd_Produto")
        sql.AppendLine("INTO    #TempProdutos")
        sql.AppendLine("FROM    Produto")
        sql.AppendLine("        INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE   Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("        And (Produto.Cd_GrupoProduto = @CdGrupoProduto Or 0 = @CdGrupoProduto) -- Parametro")
        sql.AppendLine("        And (Produto.Cd_Produto In (SELECT Distinct")
        sql.AppendLine("                                           ItemNotaEntrada.Cd_ProdutoItem")
        sql.AppendLine("                                    FROM   ItemNotaEntrada")
        sql.AppendLine("                                           INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                                                      And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        sql.AppendLine("                                    WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("                                           And (NotaEntrada.Cd_Fornecedor = @CdFornecedor))-- Parametro")
        sql.AppendLine("       Or 0 = @CdFornecedor) -- Parametro")
        sql.AppendLine()
        sql.AppendLine("CREATE TABLE #VendaPeriodo(")
        sql.AppendLine("       Cd_PessoaUsuaria int NOT NULL,")
        sql.AppendLine("       Cd_Produto int NOT NULL,")
        sql.AppendLine("       Qt_Unidade float NULL,")
        sql.AppendLine("       Dt_PrimeiraVenda datetime NULL,")
        sql.AppendLine("       Qt_DiasVenda int NULL)")
        sql.AppendLine()
        ' Same staging as _calcularVendaMediaDeProdutosNoPeriodoSQL, except that Kardex is
        ' filtered by No_Tipo = 20 and dated by Dt_Emissao instead of Cd_TipoMovimentoKardex and
        ' Dt_Movimento.
        sql.AppendLine("INSERT INTO #VendaPeriodo")
        sql.AppendLine("SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_Produto,")
        sql.AppendLine("         Sum(Qt_Unidade) As Qt_Unidade,")
        sql.AppendLine("         Null,")
        sql.AppendLine("         0")
        sql.AppendLine("FROM     Kardex")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("         And No_Tipo = 20")
        sql.AppendLine("         And Dt_Emissao Between @DtInicial And @DtFinal -- Parametro")
        sql.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_Produto")
        sql.AppendLine()
        ' The first date is again taken over all time by Dt_Emissao, not limited to the period.
        sql.AppendLine("UPDATE   #VendaPeriodo")
        sql.AppendLine("SET      Dt_PrimeiraVenda = (SELECT   MIN(B.Dt_Emissao)")
        sql.AppendLine("                             FROM     Kardex B")
        sql.AppendLine("                             WHERE    B.Cd_PessoaUsuaria = #VendaPeriodo.Cd_PessoaUsuaria")
        sql.AppendLine("                                      And No_Tipo = 20")
        sql.AppendLine("                                      And B.Cd_Produto = #VendaPeriodo.Cd_Produto)")
        sql.AppendLine()
        sql.AppendLine("UPDATE   #VendaPeriodo")
        ' Counts days to @DtFinal rather than to the current date. Example: in a 30-day period, a
        ' product first moved 12 days before @DtFinal gets 12, while one first moved long before
        ' @DtInicial is brought down to 30 by the next update.
        sql.AppendLine("SET      Qt_DiasVenda = (SELECT   DATEDIFF(DAY,Dt_PrimeiraVenda,@DtFinal) -- Parametro")
        sql.AppendLine("                         FROM     #VendaPeriodo B")
        sql.AppendLine("                         WHERE    B.Cd_PessoaUsuaria = #VendaPeriodo.Cd_PessoaUsuaria")
        sql.AppendLine("                                  And B.Cd_Produto = #VendaPeriodo.Cd_Produto)")
        sql.AppendLine()
        ' Caps the day count at the period length, so long-standing products are averaged over the
        ' whole period.
        sql.AppendLine("UPDATE   #VendaPeriodo")
        sql.AppendLine("Set      Qt_DiasVenda = DATEDIFF(DAY,@DtInicial,@DtFinal) -- Parametro")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("         And Qt_DiasVenda > DATEDIFF(DAY,@DtInicial,@DtFinal) -- Parametro")
        sql.AppendLine()
        ' Sets to 0 only the rows whose Qt_Venda is currently nonzero, before the recomputation
        ' below writes every row again.
        sql.AppendLine("Update   Produto")
        sql.AppendLine("SET      Qt_Venda = 0")
        sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("         And Produto.Qt_Venda <> 0")
        sql.AppendLine()
        ' This update rewrites Qt_Venda on every Produto row of @CdPessoaUsuaria. Products absent
        ' from #VendaPeriodo get 0.
        sql.AppendLine("Update   Produto")
        ' A day count of 0, when the first movement falls on @DtFinal's day, becomes NULL through
        ' NullIf and ends as 0 through IsNull instead of failing on division.
        sql.AppendLine("SET      Qt_Venda = Isnull((SELECT   B.Qt_Unidade / NullIf(Qt_DiasVenda,0)")
        sql.AppendLine("                            FROM     #VendaPeriodo B")
        sql.AppendLine("                            WHERE    B.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And B.Cd_Produto = Produto.Cd_Produto),0)")
        sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine()
        ' The suggestion is expected quantity over @QtDiasSugestaoDeCompra days minus stock, with
        ' negative stock counted as 0. Example: 4 a day over 15 days with 35 in stock gives 60 -
        ' 35 = 25. With 80 in stock it gives -20, and with stock -10 it gives 60. Only rows with
        ' Ic_Ativo equal to @IcAtivo are rewritten; the others keep their earlier suggestion.
        sql.AppendLine("Update Produto")
        sql.AppendLine("Set    Qt_SugestaoDeCompra = IsNull(((Qt_Venda * @QtDiasSugestaoDeCompra) - (Case When Qt_Estoque < 0 Then 0 Else Qt_Estoque End)), 0)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("       And Ic_Ativo = @IcAtivo -- Parametro")
        sql.AppendLine()
        ' The label depends on the suggestion rounded to whole units. 25 gives 'COMPRAR', while
        ' 0.4 rounds to 0 and gives 'NÃO COMPRAR' even though the raw value is positive.
        sql.AppendLine("SELECT   Case When Round(Produto.Qt_SugestaoDeCompra,0) > 0 Then 'COMPRAR'")
        sql.AppendLine("              Else 'NÃO COMPRAR'")
        sql.AppendLine("		 End Ds_Comprar,")
        sql.AppendLine("         GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         Produto.Cd_Produto,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         Produto.Qt_Venda As Qt_VendaDia,")
        ' Adding the non-negative stock back to the suggestion gives the expected quantity over
        ' @QtDiasSugestaoDeCompra days: 35 + 25 = 60 in the example above, shown with two
        ' decimals.
        sql.AppendLine("         Convert(Decimal(15,2),(Case When Produto.Qt_Estoque < 0 Then 0 Else Produto.Qt_Estoque End) + Produto.Qt_SugestaoDeCompra) As Qt_VendaPeriodo,")
        sql.AppendLine("         (Case When Produto.Qt_Estoque < 0 Then 0 Else Produto.Qt_Estoque End) As Qt_Estoque,")
        sql.AppendLine("		 Case When Round(Produto.Qt_SugestaoDeCompra,0) > 0 Then Round(Produto.Qt_SugestaoDeCompra,0) ")
        sql.AppendLine("		      Else 0")
        sql.AppendLine("		 End As Qt_SugestaoDeCompra,")
        ' Days of stock at the current daily average: 35 units at 4 a day gives Round(8.75) = 9.
        ' The final WHERE keeps only Qt_Venda > 0, so the Else 0 branch is not reached for
        ' returned rows.
        sql.AppendLine("		 Case When Produto.Qt_Venda > 0 Then Round((Case When Produto.Qt_Estoque < 0 Then 0 Else Produto.Qt_Estoque End) / Produto.Qt_Venda,0)")
        sql.AppendLine("		      Else 0")
        sql.AppendLine("		 End As Qt_EstoqueDiasVenda,")
        ' Reports surplus stock as a positive number when the rounded suggestion is zero or
        ' negative. A suggestion of -20 reports 20, and a positive suggestion reports 0.
        sql.AppendLine("		 Case When Round(Produto.Qt_SugestaoDeCompra,0) <= 0 Then Round(Produto.Qt_SugestaoDeCompra,0) * -1")
        sql.AppendLine("		      Else 0")
        sql.AppendLine("		 End As Qt_EstoqueAMais,")
        sql.AppendLine("         Produto.Vl_CustoMedio,")
        ' Takes the latest unit value of a No_Tipo 10 Kardex movement by Dt_Emissao, as
        ' decimal(12,3). There is no IsNull here, so a product without such a movement shows NULL.
        sql.AppendLine("         (SELECT   TOP 1 Convert(Decimal(12,3), Vl_Unitario)")
        sql.AppendLine("          FROM     Kardex")
        sql.AppendLine("          WHERE    Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("                   And No_Tipo = 10")
        sql.AppendLine("          ORDER BY Dt_Emissao desc) As Vl_UltimoCusto")
        sql.AppendLine("FROM     Produto")
        sql.AppendLine("         INNER JOIN GrupoProduto ON Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        ' Joining #TempProdutos limits the list to the candidates. Qt_Venda > 0 drops products
        ' with no movement in the period, and Ic_Ativo = @IcAtivo keeps the rows whose suggestion
        ' was just refreshed.
        sql.AppendLine("         INNER JOIN #TempProdutos On #TempProdutos.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        sql.AppendLine("         And Produto.Qt_Venda > 0")
        sql.AppendLine("		 And Produto.Ic_Ativo = @IcAtivo -- Parametro")
        sql.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds a batch that decides whether one product may be sold to one Cliente, based on that
    ''' Cliente's No_RestricaoDeVenda mode, 1 to 4. Unlike the other builders, it writes the
    ''' argument values into the text as variable assignments, so the caller binds no parameters.
    ''' Each mode has its own SELECT, and the SELECTs are joined by UNION. A Cliente with a mode
    ''' outside 1 to 4, or an unknown Cliente, returns no row.
    ''' </summary>
    Friend Shared Function _vereficarSeEPermitidoVendaDoItemSQL(CdPessoaUsuaria As Int32, CdCliente As Int32, CdProduto As Int32, IdEmpenho As String, CdVeiculo As String, CdCentroDeCustoCliente As Integer) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Declare @CdPessoaUsuaria Int")
        sql.AppendLine("Declare @CdCliente Int")
        sql.AppendLine("Declare @CdProduto Int")
        sql.AppendLine("Declare @IdEmpenho Varchar(18)")
        sql.AppendLine("Declare @CdVeiculo Varchar(8)")
        sql.AppendLine("Declare @CdCentroDeCustoCliente Int")
        sql.AppendLine("")
        ' Integers are appended as decimal text, for example Set @CdPessoaUsuaria =7. The empty
        ' AppendLine after each Set keeps every statement on its own line.
        sql.Append("Set @CdPessoaUsuaria =").Append(CdPessoaUsuaria)
        sql.AppendLine("")
        sql.Append("Set @CdCliente = ").Append(CdCliente)
        sql.AppendLine("")
        sql.Append("Set @CdProduto = ").Append(CdProduto)
        sql.AppendLine("")
        ' Single quotes inside the value are doubled before the value is wrapped in quotes, so
        ' AB'12 becomes 'AB''12'. The variables are Varchar(18) and Varchar(8), and SQL Server
        ' cuts a longer assigned value to that length without error.
        sql.Append("Set @IdEmpenho = '").Append(Replace(IdEmpenho, "'", "''")).Append("'")
        sql.AppendLine("")
        sql.Append("Set @CdVeiculo = '").Append(Replace(CdVeiculo, "'", "''")).Append("'")
        sql.AppendLine("")
        sql.Append("Set @CdCentroDeCustoCliente =").Append(CdCentroDeCustoCliente)
        sql.AppendLine("")
        ' Mode 1 allows the product when the Cliente has no RestricaoDeVenda row for it, or has
        ' one whose No_PermitirVenda is 1 or NULL. The product sits in the LEFT JOIN condition, so
        ' a Cliente without a row still matches, and IsNull supplies the defaults. Allowed rows
        ' report No_Permitido 1 with no quantity control.
        sql.AppendLine("--1 = TODOS ITENS, DESDE QUE NÃO CONSTE PROIBIÇÃO DE VENDA")
        sql.AppendLine("SELECT 1 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        sql.AppendLine("	   0 As Ic_ControlarQuantidade,")
        sql.AppendLine("	   0 As Qt_UnidadeDisponivel")
        sql.AppendLine("FROM   Cliente")
        sql.AppendLine("       LEFT JOIN  RestricaoDeVenda ON RestricaoDeVenda.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("	              And RestricaoDeVenda.Cd_Cliente = Cliente.Cd_Cliente")
        sql.AppendLine("	              And RestricaoDeVenda.Cd_Produto = @CdProduto")
        sql.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        sql.AppendLine("	   And Cliente.No_RestricaoDeVenda = 1")
        sql.AppendLine("	   And IsNull(RestricaoDeVenda.Cd_Produto,@CdProduto) = @CdProduto")
        sql.AppendLine("	   And IsNull(RestricaoDeVenda.No_PermitirVenda,1) = 1")
        sql.AppendLine("")
        ' UNION removes duplicate rows, so several identical matches within one branch come back
        ' as a single row.
        sql.AppendLine("UNION")
        sql.AppendLine("")
        ' Mode 2 allows only products with an explicit RestricaoDeVenda row whose No_PermitirVenda
        ' is 1. A missing row, or a NULL flag read as 0, gives no row.
        sql.AppendLine("--2 = SOMENTE ITENS QUE CONSTE LIBERAÇÃO DE VENDA")
        sql.AppendLine("SELECT 1 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        sql.AppendLine("	   0 As Ic_ControlarQuantidade,")
        sql.AppendLine("	   0 As Qt_UnidadeDisponivel")
        sql.AppendLine("FROM   Cliente")
        sql.AppendLine("       INNER JOIN RestricaoDeVenda ON RestricaoDeVenda.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("	              And RestricaoDeVenda.Cd_Cliente = Cliente.Cd_Cliente")
        sql.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        sql.AppendLine("	   And Cliente.No_RestricaoDeVenda = 2 --SOMENTE ITENS QUE CONSTE LIBERAÇÃO DE VENDA")
        sql.AppendLine("	   And RestricaoDeVenda.Cd_Produto = @CdProduto")
        sql.AppendLine("	   And IsNull(RestricaoDeVenda.No_PermitirVenda,0) = 1")
        sql.AppendLine("	  ")
        sql.AppendLine("UNION")
        sql.AppendLine("")
        ' Mode 3 returns a row for the Cliente with No_Permitido 2 and quantity control on. The
        ' available quantity is the Empenho quantity minus what was already sold against
        ' @IdEmpenho. Example: 1000 units in the Empenho, 600 sold in CupomFiscal and 150 in
        ' NotaSaida leave 250. The value goes negative when sales exceed the Empenho.
        sql.AppendLine("--3 = ATRAVÉS DE EMPENHO")
        sql.AppendLine("SELECT 2 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        sql.AppendLine("	   1 As Ic_ControlarQuantidade,")
        sql.AppendLine("	   IsNull((SELECT Sum(ItemEmpenho.Qt_Unidade) --Soma da quantidade disponível em empenho")
        sql.AppendLine("               FROM   ItemEmpenho")
        sql.AppendLine("                      INNER JOIN Empenho On ItemEmpenho.Cd_PessoaUsuaria = Empenho.Cd_PessoaUsuaria")
        sql.AppendLine("                                         And ItemEmpenho.Cd_Cliente = Empenho.Cd_Cliente")
        sql.AppendLine("                                         And ItemEmpenho.Id_Empenho = Empenho.Id_Empenho")
        sql.AppendLine("               WHERE  ItemEmpenho.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                      And ItemEmpenho.Id_Empenho = @IdEmpenho")
        sql.AppendLine("                      And ItemEmpenho.Cd_Cliente = Cliente.Cd_Cliente")
        sql.AppendLine("                      And ItemEmpenho.Cd_Produto = @CdProduto")
        ' Only Empenho rows with No_Situacao = 1 count. Each sum defaults to 0 when it has no
        ' rows, so one empty source does not turn the whole difference into NULL.
        sql.AppendLine("                      And Empenho.No_Situacao = 1),0) -")
        sql.AppendLine("	   IsNull((SELECT   Sum(ItemCupomFiscal.Qt_Unidade) -- Soma da quantidade vendida em cupom fiscal")
        sql.AppendLine("               FROM     ItemCupomFiscal")
        sql.AppendLine("                        INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("                                               And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                                               And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("               WHERE    CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                        And CupomFiscal.Cd_Cliente = Cliente.Cd_Cliente")
        ' Only Cd_TipoVenda 10 to 19 counts, and only where neither the item nor the CupomFiscal
        ' is flagged as excluded.
        sql.AppendLine("                        And CupomFiscal.Cd_TipoVenda Between 10 And 19")
        sql.AppendLine("                        And ItemCupomFiscal.Cd_Produto = @CdProduto")
        sql.AppendLine("                        And CupomFiscal.Id_Empenho = @IdEmpenho")
        sql.AppendLine("                        And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("                        And CupomFiscal.Ic_Excluido = 0),0) -")
        sql.AppendLine("	   IsNull((SELECT   Sum(ItemNotaSaida.Qt_Unidade) -- Soma da quantidade vendida em nota fiscal")
        sql.AppendLine("               FROM     ItemNotaSaida")
        sql.AppendLine("                        INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                        And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        sql.AppendLine("                        And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sql.AppendLine("                        And ItemNotaSaida.Cd_Produto = @CdProduto")
        sql.AppendLine("                        And NotaSaida.Id_Empenho = @IdEmpenho")
        ' NotaSaida rows with No_StatusNFe 2, 3 or 5 are left out of the sold quantity.
        sql.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN(2,3,5)),0) As Qt_UnidadeDisponivel")
        sql.AppendLine("FROM   Cliente")
        sql.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        sql.AppendLine("	   And Cliente.No_RestricaoDeVenda = 3 --ATRAVÉS DE EMPENHO")
        sql.AppendLine("")
        sql.AppendLine("UNION")
        sql.AppendLine("")
        ' Mode 4 gives the quantity allowed for the product in the CentroDeCustoCliente of vehicle
        ' @CdVeiculo, minus this calendar month's sales to vehicles of @CdCentroDeCustoCliente.
        ' The allowance follows the vehicle's own centre, while consumption follows the argument.
        ' Both must name the same centre for the result to be a remaining balance.
        sql.AppendLine("--4 = ATRAVÉS DE CENTRO DE CUSTO")
        sql.AppendLine("SELECT 2 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        sql.AppendLine("	   1 As Ic_ControlarQuantidade,")
        ' Although the joins are LEFT, the WHERE on
        ' ProdutoPermitidoCentroDeCustoCliente.Cd_Produto drops rows without an allowance. An
        ' unknown vehicle, or a product with no allowance, contributes 0 here.
        sql.AppendLine("       IsNull((SELECT   IsNull(ProdutoPermitidoCentroDeCustoCliente.Qt_Unidade,0) -- Quantidade permitida para o centro de custo")
        sql.AppendLine("               FROM     Veiculo")
        sql.AppendLine("                        LEFT JOIN CentroDeCustoCliente ON CentroDeCustoCliente.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sql.AppendLine("                                  And CentroDeCustoCliente.Cd_Cliente = Veiculo.Cd_Cliente")
        sql.AppendLine("                                  And CentroDeCustoCliente.Cd_CentroDeCustoCliente = Veiculo.Cd_CentroDeCustoCliente")
        sql.AppendLine("                        LEFT JOIN ProdutoPermitidoCentroDeCustoCliente ON ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sql.AppendLine("                                  And ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente = Veiculo.Cd_Cliente")
        sql.AppendLine("                                  And ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente = Veiculo.Cd_CentroDeCustoCliente")
        sql.AppendLine("               WHERE    Veiculo.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Veiculo.Cd_Cliente = Cliente.Cd_Cliente")
        sql.AppendLine("                        And Veiculo.Cd_Veiculo = @CdVeiculo")
        sql.AppendLine("                        And ProdutoPermitidoCentroDeCustoCliente.Cd_Produto = @CdProduto),0) -")
        sql.AppendLine("	   IsNull((SELECT   Sum(ItemCupomFiscal.Qt_Unidade) -- Soma da quantidade vendida em cupom fiscal")
        sql.AppendLine("               FROM     ItemCupomFiscal")
        sql.AppendLine("                        INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("                                               And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                                               And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("                        INNER JOIN Veiculo ON Veiculo.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                                              And Veiculo.Cd_Veiculo = CupomFiscal.Cd_Veiculo")
        sql.AppendLine("               WHERE    CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                        And CupomFiscal.Cd_Cliente = Cliente.Cd_Cliente")
        sql.AppendLine("                        And CupomFiscal.Cd_TipoVenda Between 10 And 19")
        sql.AppendLine("						And Veiculo.Cd_CentroDeCustoCliente = @CdCentroDeCustoCliente")
        ' The month window uses GETDATE() on the database server and compares month and year
        ' separately, so the consumed quantity restarts at the first day of each month.
        sql.AppendLine("						And Month(CupomFiscal.Dt_Emissao) = Month(GetDate())")
        sql.AppendLine("						And Year(CupomFiscal.Dt_Emissao) = Year(GetDate())")
        sql.AppendLine("                        And ItemCupomFiscal.Cd_Produto = @CdProduto")
        sql.AppendLine("                        And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("                        And CupomFiscal.Ic_Excluido = 0),0) -")
        sql.AppendLine("	   IsNull((SELECT   Sum(ItemNotaSaida.Qt_Unidade) -- Soma da quantidade vendida em nota fiscal")
        sql.AppendLine("               FROM     ItemNotaSaida")
        sql.AppendLine("                        INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("                        INNER JOIN Veiculo ON Veiculo.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                              And Veiculo.Cd_Veiculo = NotaSaida.Cd_Veiculo")
        sql.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                        And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        sql.AppendLine("                        And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sql.AppendLine("                        And ItemNotaSaida.Cd_Produto = @CdProduto")
        sql.AppendLine("						And Veiculo.Cd_CentroDeCustoCliente = @CdCentroDeCustoCliente")
        sql.AppendLine("						And Month(NotaSaida.Dt_Emissao) = Month(GetDate())")
        sql.AppendLine("						And Year(NotaSaida.Dt_Emissao) = Year(GetDate())")
        sql.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN(2,3,5)),0) As Qt_UnidadeDisponivel")
        sql.AppendLine("FROM   Cliente")
        sql.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        sql.AppendLine("	   And Cliente.No_RestricaoDeVenda = 4 --ATRAVÉS DE CENTRO DE CUSTO")

        Return sql.ToString
    End Function

    Friend Shared Function _obterPrecoDoProdutoSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Select IsNull(Vl_Preco,0) As Vl_Preco")
        sql.AppendLine("From   PrecoProduto")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @CdProduto")

        Return sql.ToString
    End Function


    Friend Shared Function _obterPrecoDoProdutoDoBicoSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT IsNull(PrecoProduto.Vl_Preco, 0) As Vl_Preco")
        sql.AppendLine("FROM   PrecoProduto")
        sql.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = PrecoProduto.Cd_PessoaUsuaria")
        sql.AppendLine("	                     AND Bico.Cd_Produto  = PrecoProduto.Cd_Produto")
        sql.AppendLine("WHERE  Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Bico.Cd_Bico = @CdBico")
        sql.AppendLine("")
        Return sql.ToString
    End Function

End Class
