Imports System.Text

Friend Class ProdutoDALSQL
    ''' <summary>
    ''' Returns two statements in one text: the SELECT that yields the next product code, then the
    ''' UPDATE that advances the Cd_Produto counter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim AoConexao As New StringBuilder
        ' The new code is the sequence number and No_BD written side by side as text, then read
        ' back as an integer. For example, No_Sequencial 123 and No_BD 4 give '1234', that is
        ' 1234. The joined digits must stay within the integer range of 2147483647, or the Convert
        ' fails. Parametro is cross joined, so this yields one row for each Parametro row.
        AoConexao.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        AoConexao.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        AoConexao.AppendLine("WHERE  Nm_Atributo = 'Cd_Produto'")

        ' The increment runs after the SELECT in the same batch. The value returned is the one
        ' before the increment, and the next call gets the following number.
        AoConexao.AppendLine("UPDATE SequenciadorGeral ")
        AoConexao.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        AoConexao.AppendLine("WHERE  Nm_Atributo = 'Cd_Produto'")

        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' Main product search. Every argument left at its default omits its filter, and the caller
    ''' binds only the @ parameters whose filters were written.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0, Optional CdGrupoProduto As Int32 = 0, Optional CdCodBarras As String = "", Optional NmProduto As String = "", Optional NoTipo As Integer = 0, Optional FlVendBomba As Int32 = -1, Optional IcAtivo As Int32 = -1, Optional DsGTIN As String = "", Optional IcProdutoParaRevenda As Boolean = False, Optional NmCampoParaOrdernar As String = "") As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("SELECT ")
        AoConexao.AppendLine("       Produto.Cd_PessoaUsuaria,")
        AoConexao.AppendLine("       Produto.Cd_Produto,")
        AoConexao.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        AoConexao.AppendLine("       Produto.Cd_GrupoNBM,")
        AoConexao.AppendLine("       Produto.Cd_GrupoProduto,")
        AoConexao.AppendLine("       Produto.Cd_GrupoTributacaoPIS,")
        AoConexao.AppendLine("       Produto.Cd_Natureza,")
        AoConexao.AppendLine("       Produto.Cd_Origem,")
        AoConexao.AppendLine("       Produto.Cd_ProdutoANP,")
        AoConexao.AppendLine("       Produto.Cd_ProdutoSEF,")
        AoConexao.AppendLine("       Produto.Cd_Unidade,")
        AoConexao.AppendLine("       Produto.Ds_CalculoValorTotal,")
        AoConexao.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        AoConexao.AppendLine("       Produto.Ds_SiglaProduto,")
        AoConexao.AppendLine("       Produto.Fl_Complemento,")
        AoConexao.AppendLine("       Produto.Fl_VendBomba,")
        AoConexao.AppendLine("       Produto.Ic_Ativo,")
        AoConexao.AppendLine("       Produto.Ic_PermitidoVenderFracaoDeUnidade,")
        AoConexao.AppendLine("       Produto.Ic_Sincronizado,")
        AoConexao.AppendLine("       Produto.Nm_Produto,")
        AoConexao.AppendLine("       Produto.No_CalculoValorTotal,")
        AoConexao.AppendLine("       Produto.No_ChecksumPAF,")
        AoConexao.AppendLine("       Produto.No_PresIcms,")
        AoConexao.AppendLine("       Produto.No_SitTributaria,")
        AoConexao.AppendLine("       Produto.No_Tipo,")
        AoConexao.AppendLine("       Produto.No_TipoProducao,")
        AoConexao.AppendLine("       Produto.No_TribIcms,")
        AoConexao.AppendLine("       Produto.Qt_DiferencaInventarioEstoque,")
        AoConexao.AppendLine("       Produto.Qt_Emitir,")
        AoConexao.AppendLine("       Produto.Qt_Estoque,")
        AoConexao.AppendLine("       Produto.Qt_EstoqueMinimo,")
        AoConexao.AppendLine("       Produto.Qt_SugestaoDeCompra,")
        AoConexao.AppendLine("       Produto.Qt_Venda,")
        AoConexao.AppendLine("       Produto.Tx_BaseCalculo,")
        AoConexao.AppendLine("       Produto.Tx_Icms,")
        AoConexao.AppendLine("       Produto.Tx_IcmsStAnterior,")
        AoConexao.AppendLine("       Produto.Tx_IcmsSub,")
        AoConexao.AppendLine("       Produto.Vl_BaseCalculoIcmsStAnterior,")
        AoConexao.AppendLine("       Produto.Vl_CredIcmsMedio,")
        AoConexao.AppendLine("       Produto.Vl_CredIcmsMedioInicial,")
        AoConexao.AppendLine("       Produto.Vl_CustoMedio,")
        AoConexao.AppendLine("       Produto.Vl_PresIcms,")
        AoConexao.AppendLine("       Produto.Cd_CEST,")
        AoConexao.AppendLine("       Produto.Ic_SemGTIN,")
        AoConexao.AppendLine("       Produto.Im_Produto,")
        ' The last cost is the newest type 10 Kardex movement for the product, and it is 0 when
        ' there is none. It is computed on every read, unlike the stored Vl_UltimoCusto that
        ' _existeSQLSelect and SelectObterProdutoSQL return.
        AoConexao.AppendLine("       IsNull((SELECT   TOP 1")
        AoConexao.AppendLine("                        KardexUltimoCusto.Vl_Unitario")
        AoConexao.AppendLine("               FROM     Kardex As KardexUltimoCusto")
        AoConexao.AppendLine("               Where    KardexUltimoCusto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("                        And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10")
        AoConexao.AppendLine("                        And KardexUltimoCusto.Cd_Produto = Produto.Cd_Produto")
        AoConexao.AppendLine("               ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0) As Vl_UltimoCusto,")
        AoConexao.AppendLine("       Produto.Qt_EstoqueInicial,")
        AoConexao.AppendLine("       Produto.Vl_CustoMedioInicial,")
        AoConexao.AppendLine("       Produto.Cd_GrupoProdutoTef,")
        AoConexao.AppendLine("       Case No_CalculoValorTotal When 1 Then 'ARREDONDAMENTO' When 2 Then 'TRUNCAMENTO' Else '' End As Ds_CalculoValorTotal,")
        AoConexao.AppendLine("       Case No_Tipo When 0 Then 'TIPO INDEFINO' When 1 Then 'TIPO PRODUTOS REVENDA' When 2 Then 'TIPO SERVIÇOS' When 3 Then 'TIPO PRODUTOS CONSUMO' When 4 Then 'INSUMO' When 5 Then 'INSUMO REVENDA' Else '' End As Ds_Tipo,")
        AoConexao.AppendLine("       Case No_TipoProducao When 1 Then 'PRODUÇÃO PROPRIA' When 2 Then 'PRODUÇÃO TERCEIRO' Else '' End As Ds_TipoProducao,")
        AoConexao.AppendLine("       Unidade.Ds_UnidadeMedida,")
        AoConexao.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        AoConexao.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        AoConexao.AppendLine("       ProdutoANP.Nm_ProdutoANP,")
        ' TOP 1 without ORDER BY picks any one of the product's barcodes when it has several.
        AoConexao.AppendLine("       (Select Top 1 Cd_CodBarras")
        AoConexao.AppendLine("        From EAN13")
        AoConexao.AppendLine("        Where EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("              And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        AoConexao.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
        AoConexao.AppendLine("       PrecoProduto.Vl_Preco,")
        ' A product without a loyalty-program row is reported as 'OUTRO'.
        AoConexao.AppendLine("       IsNULL(ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto,'OUTRO') As Ds_ModalidadeProduto,")
        ' BINARY_CHECKSUM(*) is taken over every column of every table in the FROM clause, not
        ' over the select list. A change to the price, group, unit or loyalty row therefore
        ' changes the value even when Produto itself is unchanged.
        AoConexao.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        AoConexao.AppendLine("FROM   Produto")
        AoConexao.AppendLine("       LEFT JOIN NaturezaProduto On NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        AoConexao.AppendLine("       LEFT JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        AoConexao.AppendLine("       LEFT JOIN Unidade On Unidade.Cd_Unidade = Produto.Cd_Unidade")
        AoConexao.AppendLine("       LEFT JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        AoConexao.AppendLine("       LEFT JOIN ProdutoANP On ProdutoANP.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        ' There is one result row per matching PrecoProduto row. A product with no price row still
        ' appears, with Vl_Preco null.
        AoConexao.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AoConexao.AppendLine("       LEFT JOIN ProdutoProgramaFidelidadeAdministradora On ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                                                    And ProdutoProgramaFidelidadeAdministradora.Cd_Produto = Produto.Cd_Produto")


        ' The EAN13 join is added only when a filter below refers to EAN13.Cd_CodBarras. Any new
        ' filter on EAN13 must be included in this condition, or the text names a table that is
        ' not in FROM.
        If DsGTIN <> String.Empty OrElse CdCodBarras <> String.Empty Then
            AoConexao.AppendLine("       LEFT JOIN EAN13 On EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            AoConexao.AppendLine("                       And EAN13.Cd_Produto = Produto.Cd_Produto")
        End If

        Dim IcAdicionarWhereEAnd As Boolean
        ' Each filter follows one pattern: the first one present writes WHERE, and later ones
        ' write And. If every argument is left at its default, the query returns all products of
        ' all Cd_PessoaUsuaria values.
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        If CdGrupoProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("GrupoProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If
        If CdCodBarras <> String.Empty Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("EAN13.Cd_CodBarras=@CdCodBarras")
        End If

        ' The name is compared with LIKE, so any % or _ in the bound value acts as a wildcard.
        If NmProduto <> String.Empty Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE       ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("          And")
            End If
            AoConexao.AppendLine("Produto.Nm_Produto Like @NmProduto")
        End If

        If NoTipo <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.No_Tipo =@NoTipo")
        End If

        ' FlVendBomba and IcAtivo use -1 for "no filter" because 0 is a real value for them. The
        ' integer codes use 0 instead.
        If FlVendBomba <> -1 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Fl_VendBomba =@FlVendBomba")
        End If

        If IcAtivo <> -1 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Ic_Ativo =@IcAtivo")
        End If

        If DsGTIN <> String.Empty Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("EAN13.Cd_CodBarras =@DsGTIN")
        End If

        ' Restricts to No_Tipo 1 and 5, the two types labelled as resale in the Ds_Tipo CASE. When
        ' NoTipo is also given, both conditions must hold.
        If IcProdutoParaRevenda = True Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.No_Tipo In (1,5)")
        End If

        If NmCampoParaOrdernar <> String.Empty Then
            ' The field name is copied into the text as it stands rather than bound. It must be a
            ' column or alias that is valid in this query. The name ends up on the line after
            ' "Order By".
            AoConexao.AppendLine("Order By ").Append(NmCampoParaOrdernar)
        End If

        Return AoConexao.ToString

    End Function

    ''' <summary>
    ''' Reads one product with the same columns and joins as _consultarSQLSelect. A 0 for either key
    ''' omits that condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String
        'Tabela Principal
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("SELECT ")
        AoConexao.AppendLine("       Produto.Cd_PessoaUsuaria,")
        AoConexao.AppendLine("       Produto.Cd_Produto,")
        AoConexao.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        AoConexao.AppendLine("       Produto.Cd_GrupoNBM,")
        AoConexao.AppendLine("       Produto.Cd_GrupoProduto,")
        AoConexao.AppendLine("       Produto.Cd_GrupoTributacaoPIS,")
        AoConexao.AppendLine("       Produto.Cd_Natureza,")
        AoConexao.AppendLine("       Produto.Cd_Origem,")
        AoConexao.AppendLine("       Produto.Cd_ProdutoANP,")
        AoConexao.AppendLine("       Produto.Cd_ProdutoSEF,")
        AoConexao.AppendLine("       Produto.Cd_Unidade,")
        AoConexao.AppendLine("       Produto.Ds_CalculoValorTotal,")
        AoConexao.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        AoConexao.AppendLine("       Produto.Ds_SiglaProduto,")
        AoConexao.AppendLine("       Produto.Fl_Complemento,")
        AoConexao.AppendLine("       Produto.Fl_VendBomba,")
        AoConexao.AppendLine("       Produto.Ic_Ativo,")
        AoConexao.AppendLine("       Produto.Ic_PermitidoVenderFracaoDeUnidade,")
        AoConexao.AppendLine("       Produto.Ic_Sincronizado,")
        AoConexao.AppendLine("       Produto.Nm_Produto,")
        AoConexao.AppendLine("       Produto.No_CalculoValorTotal,")
        AoConexao.AppendLine("       Produto.No_ChecksumPAF,")
        AoConexao.AppendLine("       Produto.No_PresIcms,")
        AoConexao.AppendLine("       Produto.No_SitTributaria,")
        AoConexao.AppendLine("       Produto.No_Tipo,")
        AoConexao.AppendLine("       Produto.No_TipoProducao,")
        AoConexao.AppendLine("       Produto.No_TribIcms,")
        AoConexao.AppendLine("       Produto.Qt_DiferencaInventarioEstoque,")
        AoConexao.AppendLine("       Produto.Qt_Emitir,")
        AoConexao.AppendLine("       Produto.Qt_Estoque,")
        AoConexao.AppendLine("       Produto.Qt_EstoqueMinimo,")
        AoConexao.AppendLine("       Produto.Qt_SugestaoDeCompra,")
        AoConexao.AppendLine("       Produto.Qt_Venda,")
        AoConexao.AppendLine("       Produto.Tx_BaseCalculo,")
        AoConexao.AppendLine("       Produto.Tx_Icms,")
        AoConexao.AppendLine("       Produto.Tx_IcmsStAnterior,")
        AoConexao.AppendLine("       Produto.Tx_IcmsSub,")
        AoConexao.AppendLine("       Produto.Vl_BaseCalculoIcmsStAnterior,")
        AoConexao.AppendLine("       Produto.Vl_CredIcmsMedio,")
        AoConexao.AppendLine("       Produto.Vl_CredIcmsMedioInicial,")
        AoConexao.AppendLine("       Produto.Vl_CustoMedio,")
        AoConexao.AppendLine("       Produto.Vl_PresIcms,")
        AoConexao.AppendLine("       Produto.Cd_CEST,")
        AoConexao.AppendLine("       Produto.Ic_SemGTIN,")
        AoConexao.AppendLine("       Produto.Im_Produto,")
        AoConexao.AppendLine("       IsNull((SELECT   TOP 1")
        AoConexao.AppendLine("                        KardexUltimoCusto.Vl_Unitario")
        AoConexao.AppendLine("               FROM     Kardex As KardexUltimoCusto")
        AoConexao.AppendLine("               Where    KardexUltimoCusto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("                        And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10")
        AoConexao.AppendLine("                        And KardexUltimoCusto.Cd_Produto = Produto.Cd_Produto")
        AoConexao.AppendLine("               ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0) As Vl_UltimoCusto,")
        AoConexao.AppendLine("       Produto.Qt_EstoqueInicial,")
        AoConexao.AppendLine("       Produto.Vl_CustoMedioInicial,")
        AoConexao.AppendLine("       Produto.Cd_GrupoProdutoTef,")
        AoConexao.AppendLine("       Case No_CalculoValorTotal When 1 Then 'ARREDONDAMENTO' When 2 Then 'TRUNCAMENTO' Else '' End As Ds_CalculoValorTotal,")
        AoConexao.AppendLine("       Case No_Tipo When 0 Then 'TIPO INDEFINO' When 1 Then 'TIPO PRODUTOS REVENDA' When 2 Then 'TIPO SERVIÇOS' When 3 Then 'TIPO PRODUTOS CONSUMO' When 4 Then 'INSUMO' When 5 Then 'INSUMO REVENDA' Else '' End As Ds_Tipo,")
        AoConexao.AppendLine("       Case No_TipoProducao When 1 Then 'PRODUÇÃO PROPRIA' When 2 Then 'PRODUÇÃO TERCEIRO' Else '' End As Ds_TipoProducao,")
        AoConexao.AppendLine("       Unidade.Ds_UnidadeMedida,")
        AoConexao.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        AoConexao.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        AoConexao.AppendLine("       ProdutoANP.Nm_ProdutoANP,")
        AoConexao.AppendLine("       (Select Top 1 Cd_CodBarras")
        AoConexao.AppendLine("        From EAN13")
        AoConexao.AppendLine("        Where EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("              And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        AoConexao.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
        AoConexao.AppendLine("       PrecoProduto.Vl_Preco,")
        AoConexao.AppendLine("       IsNULL(ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto,'OUTRO') As Ds_ModalidadeProduto,")
        AoConexao.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        AoConexao.AppendLine("FROM   Produto")
        AoConexao.AppendLine("       LEFT JOIN NaturezaProduto On NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        AoConexao.AppendLine("       LEFT JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        AoConexao.AppendLine("       LEFT JOIN Unidade On Unidade.Cd_Unidade = Produto.Cd_Unidade")
        AoConexao.AppendLine("       LEFT JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        AoConexao.AppendLine("       LEFT JOIN ProdutoANP On ProdutoANP.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        AoConexao.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AoConexao.AppendLine("       LEFT JOIN ProdutoProgramaFidelidadeAdministradora On ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                                                    And ProdutoProgramaFidelidadeAdministradora.Cd_Produto = Produto.Cd_Produto")
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' Reads Produto alone with no joins, so it shows a product even when its group, unit or price
    ''' rows are missing. Vl_UltimoCusto here is the stored column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("SELECT ")
        AoConexao.AppendLine("       Produto.Cd_PessoaUsuaria,")
        AoConexao.AppendLine("       Produto.Cd_CEST,")
        AoConexao.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        AoConexao.AppendLine("       Produto.Cd_GrupoNBM,")
        AoConexao.AppendLine("       Produto.Cd_GrupoProduto,")
        AoConexao.AppendLine("       Produto.Cd_GrupoTributacaoPIS,")
        AoConexao.AppendLine("       Produto.Cd_Natureza,")
        AoConexao.AppendLine("       Produto.Cd_Origem,")
        AoConexao.AppendLine("       Produto.Cd_Produto,")
        AoConexao.AppendLine("       Produto.Cd_ProdutoANP,")
        AoConexao.AppendLine("       Produto.Cd_ProdutoSEF,")
        AoConexao.AppendLine("       Produto.Cd_Unidade,")
        AoConexao.AppendLine("       Produto.Ds_CalculoValorTotal,")
        AoConexao.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        AoConexao.AppendLine("       Produto.Ds_SiglaProduto,")
        AoConexao.AppendLine("       Produto.Fl_Complemento,")
        AoConexao.AppendLine("       Produto.Fl_VendBomba,")
        AoConexao.AppendLine("       Produto.Ic_Ativo,")
        AoConexao.AppendLine("       Produto.Ic_PermitidoVenderFracaoDeUnidade,")
        AoConexao.AppendLine("       Produto.Ic_Sincronizado,")
        AoConexao.AppendLine("       Produto.Nm_Produto,")
        AoConexao.AppendLine("       Produto.No_CalculoValorTotal,")
        AoConexao.AppendLine("       Produto.No_ChecksumPAF,")
        AoConexao.AppendLine("       Produto.No_PresIcms,")
        AoConexao.AppendLine("       Produto.No_SitTributaria,")
        AoConexao.AppendLine("       Produto.No_Tipo,")
        AoConexao.AppendLine("       Produto.No_TipoProducao,")
        AoConexao.AppendLine("       Produto.No_TribIcms,")
        AoConexao.AppendLine("       Produto.Qt_DiferencaInventarioEstoque,")
        AoConexao.AppendLine("       Produto.Qt_Emitir,")
        AoConexao.AppendLine("       Produto.Qt_Estoque,")
        AoConexao.AppendLine("       Produto.Qt_EstoqueMinimo,")
        AoConexao.AppendLine("       Produto.Qt_SugestaoDeCompra,")
        AoConexao.AppendLine("       Produto.Qt_Venda,")
        AoConexao.AppendLine("       Produto.Tx_BaseCalculo,")
        AoConexao.AppendLine("       Produto.Tx_Icms,")
        AoConexao.AppendLine("       Produto.Tx_IcmsStAnterior,")
        AoConexao.AppendLine("       Produto.Tx_IcmsSub,")
        AoConexao.AppendLine("       Produto.Vl_BaseCalculoIcmsStAnterior,")
        AoConexao.AppendLine("       Produto.Vl_CredIcmsMedio,")
        AoConexao.AppendLine("       Produto.Vl_CredIcmsMedioInicial,")
        AoConexao.AppendLine("       Produto.Vl_CustoMedio,")
        AoConexao.AppendLine("       Produto.Vl_PresIcms,")
        AoConexao.AppendLine("       Produto.Ic_SemGTIN,")
        AoConexao.AppendLine("       Produto.Im_Produto,")
        ' This is the value stored in Produto, not the one derived from Kardex that the other
        ' selects return under the same name.
        AoConexao.AppendLine("       Produto.Vl_UltimoCusto,")
        AoConexao.AppendLine("       Produto.Qt_EstoqueInicial,")
        AoConexao.AppendLine("       Produto.Vl_CustoMedioInicial,")
        AoConexao.AppendLine("       Produto.Cd_GrupoProdutoTef")
        AoConexao.AppendLine("FROM   Produto")
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum for one product. Compare it with the No_CheckSum read earlier
    ''' to see whether the product or its joined rows changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As String
        'Tabela Principal
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("SELECT ")
        ' This join list repeats the one in _consultarSQLSelect and _obterSQLSelect because
        ' BINARY_CHECKSUM(*) depends on every joined table. A join added to or dropped from only
        ' one of them makes the values differ for an unchanged product.
        AoConexao.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        AoConexao.AppendLine("FROM   Produto")
        AoConexao.AppendLine("       LEFT JOIN NaturezaProduto On NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        AoConexao.AppendLine("       LEFT JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        AoConexao.AppendLine("       LEFT JOIN Unidade On Unidade.Cd_Unidade = Produto.Cd_Unidade")
        AoConexao.AppendLine("       LEFT JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        AoConexao.AppendLine("       LEFT JOIN ProdutoANP On ProdutoANP.Cd_ProdutoANP = Produto.Cd_ProdutoANP")
        AoConexao.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AoConexao.AppendLine("       LEFT JOIN ProdutoProgramaFidelidadeAdministradora On ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                                                    And ProdutoProgramaFidelidadeAdministradora.Cd_Produto = Produto.Cd_Produto")
        Dim IcAdicionarWhereEAnd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If

        Return AoConexao.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("INSERT INTO Produto")
        AoConexao.AppendLine("      (Cd_PessoaUsuaria")
        AoConexao.AppendLine("      ,Cd_Produto")
        AoConexao.AppendLine("      ,Cd_CEST")
        AoConexao.AppendLine("      ,Cd_ContaMargemContribuicao")
        AoConexao.AppendLine("      ,Cd_GrupoNBM")
        AoConexao.AppendLine("      ,Cd_GrupoProduto")
        AoConexao.AppendLine("      ,Cd_GrupoTributacaoPIS")
        AoConexao.AppendLine("      ,Cd_Natureza")
        AoConexao.AppendLine("      ,Cd_Origem")
        AoConexao.AppendLine("      ,Cd_ProdutoANP")
        AoConexao.AppendLine("      ,Cd_ProdutoSEF")
        AoConexao.AppendLine("      ,Cd_Unidade")
        AoConexao.AppendLine("      ,Ds_CalculoValorTotal")
        AoConexao.AppendLine("      ,Ds_ClassificacaoFiscal")
        AoConexao.AppendLine("      ,Ds_SiglaProduto")
        AoConexao.AppendLine("      ,Fl_Complemento")
        AoConexao.AppendLine("      ,Fl_VendBomba")
        AoConexao.AppendLine("      ,Ic_Ativo")
        AoConexao.AppendLine("      ,Ic_PermitidoVenderFracaoDeUnidade")
        AoConexao.AppendLine("      ,Ic_Sincronizado")
        AoConexao.AppendLine("      ,Nm_Produto")
        AoConexao.AppendLine("      ,No_CalculoValorTotal")
        AoConexao.AppendLine("      ,No_ChecksumPAF")
        AoConexao.AppendLine("      ,No_PresIcms")
        AoConexao.AppendLine("      ,No_SitTributaria")
        AoConexao.AppendLine("      ,No_Tipo")
        AoConexao.AppendLine("      ,No_TipoProducao")
        AoConexao.AppendLine("      ,No_TribIcms ")
        AoConexao.AppendLine("      ,Qt_DiferencaInventarioEstoque")
        AoConexao.AppendLine("      ,Qt_Emitir")
        AoConexao.AppendLine("      ,Qt_Estoque")
        AoConexao.AppendLine("      ,Qt_EstoqueMinimo")
        AoConexao.AppendLine("      ,Qt_SugestaoDeCompra")
        AoConexao.AppendLine("      ,Qt_Venda")
        AoConexao.AppendLine("      ,Tx_BaseCalculo")
        AoConexao.AppendLine("      ,Tx_Icms")
        AoConexao.AppendLine("      ,Tx_IcmsStAnterior")
        AoConexao.AppendLine("      ,Tx_IcmsSub")
        AoConexao.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        AoConexao.AppendLine("      ,Vl_CredIcmsMedio")
        AoConexao.AppendLine("      ,Vl_CredIcmsMedioInicial")
        AoConexao.AppendLine("      ,Vl_CustoMedio")
        AoConexao.AppendLine("      ,Vl_PresIcms")
        AoConexao.AppendLine("      ,Ic_SemGTIN")
        AoConexao.AppendLine("      ,Im_Produto")
        AoConexao.AppendLine("      ,Vl_UltimoCusto")
        AoConexao.AppendLine("      ,Qt_EstoqueInicial")
        AoConexao.AppendLine("      ,Vl_CustoMedioInicial")
        AoConexao.AppendLine("      ,Cd_GrupoProdutoTef)")
        AoConexao.AppendLine("VALUES")
        AoConexao.AppendLine("      (@Cd_PessoaUsuaria")
        AoConexao.AppendLine("      ,@Cd_Produto")
        AoConexao.AppendLine("      ,@Cd_CEST")
        AoConexao.AppendLine("      ,@Cd_ContaMargemContribuicao")
        AoConexao.AppendLine("      ,@Cd_GrupoNBM")
        AoConexao.AppendLine("      ,@Cd_GrupoProduto")
        AoConexao.AppendLine("      ,@Cd_GrupoTributacaoPIS")
        AoConexao.AppendLine("      ,@Cd_Natureza")
        AoConexao.AppendLine("      ,@Cd_Origem")
        AoConexao.AppendLine("      ,@Cd_ProdutoANP")
        AoConexao.AppendLine("      ,@Cd_ProdutoSEF")
        AoConexao.AppendLine("      ,@Cd_Unidade")
        AoConexao.AppendLine("      ,@Ds_CalculoValorTotal")
        AoConexao.AppendLine("      ,@Ds_ClassificacaoFiscal")
        AoConexao.AppendLine("      ,@Ds_SiglaProduto")
        AoConexao.AppendLine("      ,@Fl_Complemento")
        AoConexao.AppendLine("      ,@Fl_VendBomba")
        AoConexao.AppendLine("      ,@Ic_Ativo")
        AoConexao.AppendLine("      ,@Ic_PermitidoVenderFracaoDeUnidade")
        AoConexao.AppendLine("      ,@Ic_Sincronizado")
        AoConexao.AppendLine("      ,@Nm_Produto")
        AoConexao.AppendLine("      ,@No_CalculoValorTotal")
        AoConexao.AppendLine("      ,@No_ChecksumPAF")
        AoConexao.AppendLine("      ,@No_PresIcms")
        AoConexao.AppendLine("      ,@No_SitTributaria")
        AoConexao.AppendLine("      ,@No_Tipo")
        AoConexao.AppendLine("      ,@No_TipoProducao")
        AoConexao.AppendLine("      ,@No_TribIcms ")
        AoConexao.AppendLine("      ,@Qt_DiferencaInventarioEstoque")
        AoConexao.AppendLine("      ,@Qt_Emitir")
        AoConexao.AppendLine("      ,@Qt_Estoque")
        AoConexao.AppendLine("      ,@Qt_EstoqueMinimo")
        AoConexao.AppendLine("      ,@Qt_SugestaoDeCompra")
        AoConexao.AppendLine("      ,@Qt_Venda")
        AoConexao.AppendLine("      ,@Tx_BaseCalculo")
        AoConexao.AppendLine("      ,@Tx_Icms")
        AoConexao.AppendLine("      ,@Tx_IcmsStAnterior")
        AoConexao.AppendLine("      ,@Tx_IcmsSub")
        AoConexao.AppendLine("      ,@Vl_BaseCalculoIcmsStAnterior")
        AoConexao.AppendLine("      ,@Vl_CredIcmsMedio")
        AoConexao.AppendLine("      ,@Vl_CredIcmsMedioInicial")
        AoConexao.AppendLine("      ,@Vl_CustoMedio")
        AoConexao.AppendLine("      ,@Vl_PresIcms")
        AoConexao.AppendLine("      ,@Ic_SemGTIN")
        AoConexao.AppendLine("      ,@Im_Produto")
        AoConexao.AppendLine("      ,@Vl_UltimoCusto")
        AoConexao.AppendLine("      ,@Qt_EstoqueInicial")
        AoConexao.AppendLine("      ,@Vl_CustoMedioInicial")
        AoConexao.AppendLine("      ,@Cd_GrupoProdutoTef)")
        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' Every non-key column is overwritten, so the caller must bind all of them, including
    ''' unchanged values. The two keys appear only in the WHERE and cannot be changed here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("Update Produto")
        AoConexao.AppendLine("SET    Cd_CEST = @Cd_CEST")
        AoConexao.AppendLine("      ,Cd_ContaMargemContribuicao = @Cd_ContaMargemContribuicao")
        AoConexao.AppendLine("      ,Cd_GrupoNBM = @Cd_GrupoNBM")
        AoConexao.AppendLine("      ,Cd_GrupoProduto = @Cd_GrupoProduto")
        AoConexao.AppendLine("      ,Cd_GrupoTributacaoPIS = @Cd_GrupoTributacaoPIS")
        AoConexao.AppendLine("      ,Cd_Natureza = @Cd_Natureza")
        AoConexao.AppendLine("      ,Cd_Origem = @Cd_Origem")
        AoConexao.AppendLine("      ,Cd_ProdutoANP = @Cd_ProdutoANP")
        AoConexao.AppendLine("      ,Cd_ProdutoSEF = @Cd_ProdutoSEF")
        AoConexao.AppendLine("      ,Cd_Unidade = @Cd_Unidade")
        AoConexao.AppendLine("      ,Ds_CalculoValorTotal = @Ds_CalculoValorTotal")
        AoConexao.AppendLine("      ,Ds_ClassificacaoFiscal = @Ds_ClassificacaoFiscal")
        AoConexao.AppendLine("      ,Ds_SiglaProduto = @Ds_SiglaProduto")
        AoConexao.AppendLine("      ,Fl_Complemento = @Fl_Complemento")
        AoConexao.AppendLine("      ,Fl_VendBomba = @Fl_VendBomba")
        AoConexao.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        AoConexao.AppendLine("      ,Ic_PermitidoVenderFracaoDeUnidade = @Ic_PermitidoVenderFracaoDeUnidade")
        AoConexao.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        AoConexao.AppendLine("      ,Nm_Produto = @Nm_Produto")
        AoConexao.AppendLine("      ,No_CalculoValorTotal = @No_CalculoValorTotal")
        AoConexao.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        AoConexao.AppendLine("      ,No_PresIcms = @No_PresIcms")
        AoConexao.AppendLine("      ,No_SitTributaria = @No_SitTributaria")
        AoConexao.AppendLine("      ,No_Tipo = @No_Tipo")
        AoConexao.AppendLine("      ,No_TipoProducao = @No_TipoProducao")
        AoConexao.AppendLine("      ,No_TribIcms = @No_TribIcms")
        AoConexao.AppendLine("      ,Qt_DiferencaInventarioEstoque = @Qt_DiferencaInventarioEstoque")
        AoConexao.AppendLine("      ,Qt_Emitir = @Qt_Emitir")
        AoConexao.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        AoConexao.AppendLine("      ,Qt_EstoqueMinimo = @Qt_EstoqueMinimo")
        AoConexao.AppendLine("      ,Qt_SugestaoDeCompra = @Qt_SugestaoDeCompra")
        AoConexao.AppendLine("      ,Qt_Venda = @Qt_Venda")
        AoConexao.AppendLine("      ,Tx_BaseCalculo = @Tx_BaseCalculo")
        AoConexao.AppendLine("      ,Tx_Icms = @Tx_Icms")
        AoConexao.AppendLine("      ,Tx_IcmsStAnterior = @Tx_IcmsStAnterior")
        AoConexao.AppendLine("      ,Tx_IcmsSub = @Tx_IcmsSub")
        AoConexao.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior = @Vl_BaseCalculoIcmsStAnterior")
        AoConexao.AppendLine("      ,Vl_CredIcmsMedio = @Vl_CredIcmsMedio")
        AoConexao.AppendLine("      ,Vl_CredIcmsMedioInicial = @Vl_CredIcmsMedioInicial")
        AoConexao.AppendLine("      ,Vl_CustoMedio = @Vl_CustoMedio")
        AoConexao.AppendLine("      ,Vl_PresIcms = @Vl_PresIcms")
        AoConexao.AppendLine("      ,Ic_SemGTIN = @Ic_SemGTIN")
        AoConexao.AppendLine("      ,Im_Produto = @Im_Produto")
        AoConexao.AppendLine("      ,Vl_UltimoCusto =@Vl_UltimoCusto")
        AoConexao.AppendLine("      ,Qt_EstoqueInicial =@Qt_EstoqueInicial")
        AoConexao.AppendLine("      ,Vl_CustoMedioInicial =@Vl_CustoMedioInicial")
        AoConexao.AppendLine("      ,Cd_GrupoProdutoTef =@Cd_GrupoProdutoTef")
        AoConexao.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        AoConexao.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' Deletes at most one product, matched by both keys. Related PrecoProduto, EAN13 and Kardex
    ''' rows are not touched by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("DELETE ")
        AoConexao.AppendLine("FROM   Produto")
        AoConexao.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        AoConexao.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' Reads from Produto alone. Vl_UltimoCusto is the stored column and Qt_EstoqueMinimo is not
    ''' part of the list.
    ''' </summary>
    Friend Shared Function SelectObterProdutoSQL(Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0, Optional CdCodBarras As Int32 = 0, Optional IcRestaurarDefaulSeNaoEcontrarRegistro As Boolean = False, Optional IcConsultaUltimoCusto As Boolean = True) As String

        Dim AuConexao As New Text.StringBuilder
        AuConexao.AppendLine("SELECT ")
        AuConexao.AppendLine("       A.Cd_PessoaUsuaria,")
        AuConexao.AppendLine("       A.Cd_Produto,")
        AuConexao.AppendLine("       A.Cd_ContaMargemContribuicao,")
        AuConexao.AppendLine("       A.Cd_GrupoNBM,")
        AuConexao.AppendLine("       A.Cd_GrupoProduto,")
        AuConexao.AppendLine("       A.Cd_GrupoTributacaoPIS,")
        AuConexao.AppendLine("       A.Cd_Natureza,")
        AuConexao.AppendLine("       A.Cd_Origem,")
        AuConexao.AppendLine("       A.Cd_ProdutoANP,")
        AuConexao.AppendLine("       A.Cd_ProdutoSEF,")
        AuConexao.AppendLine("       A.Cd_Unidade,")
        AuConexao.AppendLine("       A.Ds_CalculoValorTotal,")
        AuConexao.AppendLine("       A.Ds_ClassificacaoFiscal,")
        AuConexao.AppendLine("       A.Ds_SiglaProduto,")
        AuConexao.AppendLine("       A.Fl_Complemento,")
        AuConexao.AppendLine("       A.Fl_VendBomba,")
        AuConexao.AppendLine("       A.Ic_Ativo,")
        AuConexao.AppendLine("       A.Ic_PermitidoVenderFracaoDeUnidade,")
        AuConexao.AppendLine("       A.Ic_Sincronizado,")
        AuConexao.AppendLine("       A.Nm_Produto,")
        AuConexao.AppendLine("       A.No_CalculoValorTotal,")
        AuConexao.AppendLine("       A.No_ChecksumPAF,")
        AuConexao.AppendLine("       A.No_PresIcms,")
        AuConexao.AppendLine("       A.No_SitTributaria,")
        AuConexao.AppendLine("       A.No_Tipo,")
        AuConexao.AppendLine("       A.No_TipoProducao,")
        AuConexao.AppendLine("       A.No_TribIcms,")
        AuConexao.AppendLine("       A.Qt_DiferencaInventarioEstoque,")
        AuConexao.AppendLine("       A.Qt_Emitir,")
        AuConexao.AppendLine("       A.Qt_Estoque,")
        AuConexao.AppendLine("       A.Qt_SugestaoDeCompra,")
        AuConexao.AppendLine("       A.Qt_Venda,")
        AuConexao.AppendLine("       A.Tx_BaseCalculo,")
        AuConexao.AppendLine("       A.Tx_Icms,")
        AuConexao.AppendLine("       A.Tx_IcmsStAnterior,")
        AuConexao.AppendLine("       A.Tx_IcmsSub,")
        AuConexao.AppendLine("       A.Vl_BaseCalculoIcmsStAnterior,")
        AuConexao.AppendLine("       A.Vl_CredIcmsMedio,")
        AuConexao.AppendLine("       A.Vl_CredIcmsMedioInicial,")
        AuConexao.AppendLine("       A.Vl_CustoMedio,")
        AuConexao.AppendLine("       A.Vl_PresIcms,")
        AuConexao.AppendLine("       A.Im_Produto,")
        AuConexao.AppendLine("       A.Vl_UltimoCusto,")
        AuConexao.AppendLine("       A.Qt_EstoqueInicial,")
        AuConexao.AppendLine("       A.Vl_CustoMedioInicial,")
        AuConexao.AppendLine("       A.Cd_GrupoProdutoTef")
        AuConexao.AppendLine("FROM  Produto A")
        Dim IcAcescentaraClausulaWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                AuConexao.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                AuConexao.AppendLine("         And ")
            End If
            AuConexao.AppendLine("A.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                AuConexao.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                AuConexao.AppendLine("         And ")
            End If
            AuConexao.AppendLine("A.Cd_Produto=@CdProduto")
        End If

        If CdCodBarras <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                AuConexao.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                AuConexao.AppendLine("         And ")
            End If
            AuConexao.AppendLine("Upper(A.Cd_CodBarras) Like @CdCodBarras")
        End If

        If IcRestaurarDefaulSeNaoEcontrarRegistro AndAlso CdCodBarras <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                AuConexao.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                AuConexao.AppendLine("         And ")
            End If
            AuConexao.AppendLine("Upper(A.Cd_CodBarras) Like @CdCodBarras")
        End If

        If IcConsultaUltimoCusto AndAlso CdCodBarras <> 0 Then
            If IcAcescentaraClausulaWhere = False Then
                AuConexao.AppendLine("WHERE    ")
                IcAcescentaraClausulaWhere = True
            Else
                AuConexao.AppendLine("         And ")
            End If
            AuConexao.AppendLine("Upper(A.Cd_CodBarras) Like @CdCodBarras")
        End If

        Return AuConexao.ToString()

    End Function

    ''' <summary>
    ''' This must run after every insert or update of the product. Otherwise
    ''' _selectValidarCheckSumDeRegistroPAFSQL reports a difference for that row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("Update Produto")
        ' The checksum covers a constant first argument followed by eight product columns, in this
        ' order. _selectValidarCheckSumDeRegistroPAFSQL recomputes it with exactly the same
        ' arguments. Any change to the constant, the column list or its order must be made in both
        ' places, or every stored No_CheckSumPAF stops matching.
        AoConexao.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Produto,Cd_Unidade,Nm_Produto,No_CalculoValorTotal,No_Tipo,No_TipoProducao,No_TribIcms,Tx_Icms)")
        AoConexao.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        AoConexao.AppendLine("       And Produto.Cd_Produto = @Cd_Produto")
        Return AoConexao.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("UPDATE CheckSumTabela")
        ' The table checksum is just the number of Produto rows across all Cd_PessoaUsuaria
        ' values. It must be refreshed after every insert or delete. If no 'Produto' row exists in
        ' CheckSumTabela, nothing is updated.
        AoConexao.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Produto),0) FROM Produto)")
        AoConexao.AppendLine("WHERE  Nm_Tabela = 'Produto'")
        Return AoConexao.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim AoConexao As New StringBuilder
        ' The result is the current row count minus the stored count. For example, 120 rows
        ' against a stored 118 gives 2. Without a 'Produto' row in CheckSumTabela the stored side
        ' counts as 0, and the result equals the full count.
        AoConexao.AppendLine("SELECT ABS(IsNull(Count(Cd_Produto),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        AoConexao.AppendLine("                                                      FROM   CheckSumTabela")
        AoConexao.AppendLine("                                                      WHERE  CheckSumTabela.Nm_Tabela = 'Produto'),0)) As Qt_DiferencaCheckSum")
        AoConexao.AppendLine("FROM Produto")

        Return AoConexao.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim AoConexao As New StringBuilder
        ' The result is 0 when the stored No_ChecksumPAF matches a fresh BINARY_CHECKSUM over the
        ' same arguments. Any edit to one of those eight columns that is not followed by
        ' _selectUpDateCheckSumDeRegistroPAFSQL makes it nonzero. Both sides go through ABS, so a
        ' stored -5 against a computed 5 also gives 0. A null stored value counts as 0, which
        ' gives minus the absolute checksum.
        AoConexao.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Produto,Cd_Unidade,Nm_Produto,No_CalculoValorTotal,No_Tipo,No_TipoProducao,No_TribIcms,Tx_Icms)) As Qt_DiferencaCheckSum")
        AoConexao.AppendLine("FROM   Produto")
        AoConexao.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        AoConexao.AppendLine("       And Produto.Cd_Produto = @Cd_Produto")
        Return AoConexao.ToString
    End Function

    ''' <summary>
    ''' A lighter product list with only code, name and current price. A 0 argument, or -1 for
    ''' IcAtivo, leaves that filter out.
    ''' </summary>
    Friend Shared Function _consultarProdutoSQLSelect(ByVal CdPessoaUsuaria As Int32, ByVal CdProduto As Int32, ByVal CdGrupoProduto As Int32, ByVal IcAtivo As Int32) As String
        Dim AoConexao As New StringBuilder
        AoConexao.AppendLine("SELECT ")
        AoConexao.AppendLine("       Produto.Cd_PessoaUsuaria,")
        AoConexao.AppendLine("       Produto.Cd_Produto,")
        AoConexao.AppendLine("       Produto.Nm_Produto,")
        AoConexao.AppendLine("       PrecoProduto.Vl_Preco")
        AoConexao.AppendLine("FROM   Produto")
        AoConexao.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AoConexao.AppendLine("	                          And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AoConexao.AppendLine("Where  Produto.Ic_Ativo = 1")
        ' The flag starts as True because the fixed Ic_Ativo = 1 condition has already opened the
        ' WHERE. Every optional filter must therefore add And. That fixed condition also stays in
        ' force whatever @IcAtivo is.
        Dim IcAdicionarWhereEAnd As Boolean = True
        If CdPessoaUsuaria <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_Produto=@CdProduto")
        End If
        If CdGrupoProduto <> 0 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Cd_GrupoProduto=@CdGrupoProduto")
        End If
        If IcAtivo <> -1 Then
            If IcAdicionarWhereEAnd = False Then
                AoConexao.AppendLine("WHERE    ")
                IcAdicionarWhereEAnd = True
            Else
                AoConexao.AppendLine("         And ")
            End If
            AoConexao.AppendLine("Produto.Ic_Ativo = @IcAtivo")
        End If
        Return AoConexao.ToString
    End Function

    Friend Shared Function _calcularVendaMediaDeProdutosNoPeriodoSQL() As String

        Dim AuConexao As New Text.StringBuilder
        ' The DROP at the start lets the batch run repeatedly on one connection. The DROP at the
        ' end removes the table once Qt_Venda is written.
        AuConexao.AppendLine("If OBJECT_ID('tempdb..#Venda') IS NOT NULL")
        AuConexao.AppendLine("DROP TABLE #Venda")
        AuConexao.AppendLine()
        AuConexao.AppendLine("CREATE TABLE #Venda(")
        AuConexao.AppendLine("       Cd_PessoaUsuaria int NOT NULL,")
        AuConexao.AppendLine("       Cd_Produto int NOT NULL,")
        AuConexao.AppendLine("       Qt_Unidade float NULL,")
        AuConexao.AppendLine("       Dt_PrimeiraVenda datetime NULL,")
        AuConexao.AppendLine("       Qt_DiasVenda int NULL)")
        AuConexao.AppendLine()
        AuConexao.AppendLine("INSERT INTO #Venda")
        AuConexao.AppendLine("SELECT   Cd_PessoaUsuaria,")
        AuConexao.AppendLine("         Cd_Produto,")
        AuConexao.AppendLine("         Sum(Qt_Unidade) As Qt_Unidade,")
        AuConexao.AppendLine("         Null,")
        AuConexao.AppendLine("         0")
        AuConexao.AppendLine("FROM     Kardex")
        AuConexao.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("         And Cd_TipoMovimentoKardex = 20")
        AuConexao.AppendLine("         And Dt_Movimento Between @DtInicial And @DtFinal")
        AuConexao.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        AuConexao.AppendLine("         Cd_Produto")
        AuConexao.AppendLine()
        AuConexao.AppendLine("UPDATE   #Venda")
        ' Like the gestaoEstoque version, the first sale is the earliest type 20 movement ever,
        ' not the earliest within the period.
        AuConexao.AppendLine("SET      Dt_PrimeiraVenda = (SELECT   MIN(B.Dt_Movimento)")
        AuConexao.AppendLine("                             FROM     Kardex B")
        AuConexao.AppendLine("                             WHERE    B.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                      And Cd_TipoMovimentoKardex = 20")
        AuConexao.AppendLine("                                      And B.Cd_Produto = #Venda.Cd_Produto)")
        AuConexao.AppendLine()
        AuConexao.AppendLine("UPDATE   #Venda")
        ' The day count here runs from the first sale up to the server's current date, not up to
        ' @DtFinal.
        AuConexao.AppendLine("SET      Qt_DiasVenda = (SELECT   DATEDIFF(DAY,Dt_PrimeiraVenda,GETDATE())")
        AuConexao.AppendLine("                         FROM     #Venda B")
        AuConexao.AppendLine("                         WHERE    B.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                  And B.Cd_Produto = #Venda.Cd_Produto)")
        AuConexao.AppendLine()
        AuConexao.AppendLine("UPDATE   #Venda")
        ' The day count is capped at the length of the period. For example, with 1 to 31 as the
        ' period (30 days) and a first sale 200 days ago, 600 units give 600 / 30 = 20 a day.
        AuConexao.AppendLine("Set      Qt_DiasVenda = DateDiff(d,@DtInicial,@DtFinal)")
        AuConexao.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("         And Qt_DiasVenda > DateDiff(d,@DtInicial,@DtFinal)")
        AuConexao.AppendLine()
        ' This update rewrites every Produto row of @CdPessoaUsuaria. Products with no type 20
        ' movement in the period get 0.
        AuConexao.AppendLine("Update   Produto")
        AuConexao.AppendLine("SET      Qt_Venda = Isnull((SELECT   B.Qt_Unidade / NullIf(Qt_DiasVenda,0)")
        AuConexao.AppendLine("                            FROM     #Venda B")
        AuConexao.AppendLine("                            WHERE    B.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                     And B.Cd_Produto = Produto.Cd_Produto),0)")
        AuConexao.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("If EXISTS( SELECT * from Tempdb ..SysObjects Where Name Like '#Venda%')")
        AuConexao.AppendLine("DROP TABLE #Venda")
        AuConexao.AppendLine()
        Return AuConexao.ToString
    End Function

    Friend Shared Function _precoNegociadoProdutoSQL(IcExigirIdentificacaoDoClienteNoAbastecimento As Boolean)
        Dim AuConexao As New Text.StringBuilder
        AuConexao.AppendLine("--1) Declaração das variaveis ")
        AuConexao.AppendLine("DECLARE @Vl_PrecoAbastecimento As Money")
        AuConexao.AppendLine("DECLARE @Vl_PrecoAtualProduto As Money")
        AuConexao.AppendLine("DECLARE @Vl_UnitTabela As Money")
        AuConexao.AppendLine()
        AuConexao.AppendLine("--2) Obtém o preço de tabela do combustível")
        ' If no row matches, the variable keeps its null from the DECLARE. It is not reset to 0,
        ' and step 4 depends on that null.
        AuConexao.AppendLine("SELECT @Vl_PrecoAbastecimento = Vl_UnitTabela")
        AuConexao.AppendLine("FROM   Abastecimento")
        AuConexao.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cd_Abastecimento = @CdAbastecimento")
        AuConexao.AppendLine()
        AuConexao.AppendLine("--3) Obtém o preço do PrecoProduto")
        AuConexao.AppendLine("SELECT @Vl_PrecoAtualProduto = Vl_Preco")
        AuConexao.AppendLine("FROM   PrecoProduto")
        AuConexao.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cd_Produto = @CdProduto")
        AuConexao.AppendLine()
        AuConexao.AppendLine("--4) Obtém o preço de tabela, se o 'preço Do abastecimento' é nulo, pega o 'preço Do PrecoProduto'")
        ' The price of the fueling (Abastecimento.Vl_UnitTabela) takes priority.
        ' PrecoProduto.Vl_Preco is used only when that is null or when no Abastecimento row
        ' matches @CdAbastecimento. If both are missing, every percentage and value case below
        ' yields null.
        AuConexao.AppendLine("SELECT @Vl_UnitTabela = IsNull(@Vl_PrecoAbastecimento,@Vl_PrecoAtualProduto)")
        AuConexao.AppendLine()
        AuConexao.AppendLine("--5) Obtém o preço de venda")
        AuConexao.AppendLine("SELECT  @Vl_PrecoAtualProduto As Vl_Preco,")
        ' This is the Vl_Preco of the Abastecimento row itself, which is distinct from its
        ' Vl_UnitTabela used in step 2. It is null when @CdAbastecimento matches nothing.
        AuConexao.AppendLine("       (SELECT Abastecimento.Vl_Preco")
        AuConexao.AppendLine("        FROM   Abastecimento")
        AuConexao.AppendLine("        WHERE  Abastecimento.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("               And Abastecimento.Cd_Abastecimento = @CdAbastecimento) As Vl_PrecoBico, -- Parametro")
        ' Every price column applies the same CASE to @Vl_UnitTabela. With a table price of 5.000
        ' and Vl_Negociacao 10: type 11 gives 4.500, 21 gives 5.500, 12 gives -5.000 and 22 gives
        ' 15.000. With Vl_Negociacao 0.20, type 12 gives 4.800 and 22 gives 5.200. Type 30 returns
        ' Vl_Negociacao itself, 31 returns Produto.Vl_CustoMedio, and any other type returns 0.
        ' Results are rounded to 3 decimals.
        AuConexao.AppendLine("       (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        AuConexao.AppendLine("                    When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        AuConexao.AppendLine("                    When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        AuConexao.AppendLine("                    When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        AuConexao.AppendLine("                    When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        AuConexao.AppendLine("                    When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        AuConexao.AppendLine("                    When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        AuConexao.AppendLine("                Else 0")
        AuConexao.AppendLine("                End")
        ' Each price column is a scalar subquery. At most one active negotiation may match a
        ' product for a given audience, key and identification flag. Two matches make the whole
        ' statement fail, and none leaves the column null.
        AuConexao.AppendLine("        FROM   NegociacaoDePrecoProduto")
        AuConexao.AppendLine("               INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                          And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        AuConexao.AppendLine("        WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("               And NegociacaoDePreco.Ic_Ativo <> 0")
        AuConexao.AppendLine("               And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("               And NegociacaoDePreco.No_PublicoAlvo = 1 -- TipoVenda")
        ' When the flag is set, only negotiations that require customer identification count. When
        ' it is not set, only those that do not require it count, and a null flag is taken as 0.
        ' The same choice is repeated in every price column.
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        AuConexao.AppendLine("               And NegociacaoDePreco.Cd_TipoVenda = @CdTipoVenda) As Vl_PrecoTipoVenda1, -- Parametro")
        AuConexao.AppendLine("       (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        AuConexao.AppendLine("                    When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        AuConexao.AppendLine("                    When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        AuConexao.AppendLine("                    When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        AuConexao.AppendLine("                    When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        AuConexao.AppendLine("                    When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        AuConexao.AppendLine("                    When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        AuConexao.AppendLine("                Else 0")
        AuConexao.AppendLine("                End")
        AuConexao.AppendLine("         FROM   NegociacaoDePrecoProduto")
        AuConexao.AppendLine("                INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                              And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        AuConexao.AppendLine("          WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                 And NegociacaoDePreco.Ic_Ativo <> 0")
        AuConexao.AppendLine("                 And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("                 And NegociacaoDePreco.No_PublicoAlvo = 2 -- Grupo de Clientes")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        AuConexao.AppendLine("                 And NegociacaoDePreco.Cd_GrupoCliente = @CdGrupoCliente) As Vl_PrecoTipoVenda2, -- Parametro")
        ' This column, Vl_PrecoTipoVenda3, reads No_PublicoAlvo 4, which is sale type plus
        ' customer group.
        AuConexao.AppendLine("          (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        AuConexao.AppendLine("                       When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        AuConexao.AppendLine("                       When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        AuConexao.AppendLine("                       When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        AuConexao.AppendLine("                       When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        AuConexao.AppendLine("                       When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        AuConexao.AppendLine("                       When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        AuConexao.AppendLine("                  Else 0")
        AuConexao.AppendLine("                  End As Vl_PrecoNegociado")
        AuConexao.AppendLine("           FROM   NegociacaoDePrecoProduto")
        AuConexao.AppendLine("                  INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                               And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        AuConexao.AppendLine("           WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria =Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                  And NegociacaoDePreco.Ic_Ativo <> 0")
        AuConexao.AppendLine("                  And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("                  And NegociacaoDePreco.No_PublicoAlvo = 4 -- TipoVenda e Grupo de Clientes")
        AuConexao.AppendLine("                  And NegociacaoDePreco.Cd_TipoVenda = @CdTipoVenda -- Parametro")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        AuConexao.AppendLine("                  And NegociacaoDePreco.Cd_GrupoCliente = @CdGrupoCliente) As Vl_PrecoTipoVenda3, -- Parametro")
        ' This column, Vl_PrecoTipoVenda4, reads No_PublicoAlvo 3, which is a single customer.
        ' Audience numbers and column suffixes line up only for 1, 2 and 5.
        AuConexao.AppendLine("         (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        AuConexao.AppendLine("                      When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        AuConexao.AppendLine("                      When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        AuConexao.AppendLine("                      When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        AuConexao.AppendLine("                      When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        AuConexao.AppendLine("                      When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        AuConexao.AppendLine("                      When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        AuConexao.AppendLine("                      Else 0")
        AuConexao.AppendLine("                      End As Vl_PrecoNegociado")
        AuConexao.AppendLine("          FROM   NegociacaoDePrecoProduto")
        AuConexao.AppendLine("                 INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                              And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        AuConexao.AppendLine("          WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria =Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                 And NegociacaoDePreco.Ic_Ativo <> 0")
        AuConexao.AppendLine("                 And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("                 And NegociacaoDePreco.No_PublicoAlvo = 3 -- Cliente")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            AuConexao.AppendLine("                  And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        AuConexao.AppendLine("                 And NegociacaoDePreco.Cd_Cliente = @CdCliente) As Vl_PrecoTipoVenda4, -- Parametro")
        AuConexao.AppendLine("           (SELECT Case NegociacaoDePrecoProduto.No_TipoNegociacao")
        AuConexao.AppendLine("                         When 11 Then Round(@Vl_UnitTabela - (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Desconto Percentual")
        AuConexao.AppendLine("                         When 12 Then Round(@Vl_UnitTabela -  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Desconto Valor")
        AuConexao.AppendLine("                         When 21 Then Round(@Vl_UnitTabela + (@Vl_UnitTabela * NegociacaoDePrecoProduto.Vl_Negociacao / 100),3) -- Acrescimo Percentual")
        AuConexao.AppendLine("                         When 22 Then Round(@Vl_UnitTabela +  NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Acrescimo Valor")
        AuConexao.AppendLine("                         When 30 Then Round(NegociacaoDePrecoProduto.Vl_Negociacao ,3) -- Preço Fixo")
        AuConexao.AppendLine("                         When 31 Then Round(Produto.Vl_CustoMedio ,3) -- Último Custo")
        AuConexao.AppendLine("                   Else 0")
        AuConexao.AppendLine("                   End As Vl_PrecoNegociado")
        AuConexao.AppendLine("            FROM   NegociacaoDePrecoProduto")
        AuConexao.AppendLine("                   INNER JOIN NegociacaoDePreco ON NegociacaoDePreco.Cd_PessoaUsuaria = NegociacaoDePrecoProduto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                                And NegociacaoDePreco.Cd_NegociacaoDePreco = NegociacaoDePrecoProduto.Cd_NegociacaoDePreco")
        AuConexao.AppendLine("            WHERE  NegociacaoDePrecoProduto.Cd_PessoaUsuaria =Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                   And NegociacaoDePreco.Ic_Ativo <> 0")
        AuConexao.AppendLine("                   And NegociacaoDePrecoProduto.Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("                   And NegociacaoDePreco.No_PublicoAlvo = 5 -- TipoVenda e Cliente")
        AuConexao.AppendLine("                   And NegociacaoDePreco.Cd_TipoVenda = @CdTipoVenda -- Parametro")
        If IcExigirIdentificacaoDoClienteNoAbastecimento Then
            AuConexao.AppendLine("                   And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 1")
        Else
            AuConexao.AppendLine("                   And IsNull(NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,0) = 0")
        End If
        AuConexao.AppendLine("                   And NegociacaoDePreco.Cd_Cliente = @CdCliente) As Vl_PrecoTipoVenda5 -- Parametro")
        AuConexao.AppendLine("FROM   Produto")
        AuConexao.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("       And Produto.Cd_Produto = @CdProduto -- Parametro")
        AuConexao.AppendLine()
        Return AuConexao.ToString
    End Function

    ''' <summary>
    ''' This batch recomputes Qt_Venda and Qt_SugestaoDeCompra in Produto before it returns the
    ''' purchase list. Running it is a write, not only a read.
    ''' </summary>
    Friend Shared Function _gestaoEstoqueSQL() As String
        Dim AuConexao As New Text.StringBuilder
        ' The temp tables are dropped first so the batch can run again on the same connection
        ' without a "table already exists" error. Temp table names are stored in tempdb with a
        ' suffix, hence OBJECT_ID with the tempdb prefix.
        AuConexao.AppendLine("If OBJECT_ID('tempdb..#TempProdutos') IS NOT NULL")
        AuConexao.AppendLine("DROP TABLE #TempProdutos")
        AuConexao.AppendLine()
        AuConexao.AppendLine("If OBJECT_ID('tempdb..#VendaPeriodo') IS NOT NULL")
        AuConexao.AppendLine("DROP TABLE #VendaPeriodo")
        AuConexao.AppendLine()
        AuConexao.AppendLine("-- Identificar quais produtos serão incluídos na relação de compra")
        AuConexao.AppendLine("SELECT  Cd_Produto")
        AuConexao.AppendLine("INTO    #TempProdutos")
        AuConexao.AppendLine("FROM    Produto")
        ' The INNER JOIN drops products whose group code has no GrupoProduto row. The same holds
        ' for the final SELECT.
        AuConexao.AppendLine("        INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        AuConexao.AppendLine("WHERE   Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("        And (Produto.Cd_GrupoProduto = @CdGrupoProduto Or 0 = @CdGrupoProduto) -- Parametro")
        ' A @CdFornecedor of 0 keeps every product of the group. Any other value keeps only
        ' products that appear on at least one entry note from that supplier, whenever it was
        ' issued. A @CdGrupoProduto of 0 likewise means all groups.
        AuConexao.AppendLine("        And (Produto.Cd_Produto In (SELECT Distinct")
        AuConexao.AppendLine("                                           ItemNotaEntrada.Cd_ProdutoItem")
        AuConexao.AppendLine("                                    FROM   ItemNotaEntrada")
        AuConexao.AppendLine("                                           INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                                      And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        AuConexao.AppendLine("                                    WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("                                           And (NotaEntrada.Cd_Fornecedor = @CdFornecedor))-- Parametro")
        AuConexao.AppendLine("       Or 0 = @CdFornecedor) -- Parametro")
        AuConexao.AppendLine()
        AuConexao.AppendLine("CREATE TABLE #VendaPeriodo(")
        AuConexao.AppendLine("       Cd_PessoaUsuaria int NOT NULL,")
        AuConexao.AppendLine("       Cd_Produto int NOT NULL,")
        AuConexao.AppendLine("       Qt_Unidade float NULL,")
        AuConexao.AppendLine("       Dt_PrimeiraVenda datetime NULL,")
        AuConexao.AppendLine("       Qt_DiasVenda int NULL)")
        AuConexao.AppendLine()
        AuConexao.AppendLine("INSERT INTO #VendaPeriodo")
        AuConexao.AppendLine("SELECT   Cd_PessoaUsuaria,")
        AuConexao.AppendLine("         Cd_Produto,")
        AuConexao.AppendLine("         Sum(Qt_Unidade) As Qt_Unidade,")
        AuConexao.AppendLine("         Null,")
        AuConexao.AppendLine("         0")
        AuConexao.AppendLine("FROM     Kardex")
        AuConexao.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("         And No_Tipo = 20")
        AuConexao.AppendLine("         And Dt_Emissao Between @DtInicial And @DtFinal -- Parametro")
        AuConexao.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        AuConexao.AppendLine("         Cd_Produto")
        AuConexao.AppendLine()
        AuConexao.AppendLine("UPDATE   #VendaPeriodo")
        ' The first sale is the earliest type 20 movement ever recorded, not the earliest within
        ' @DtInicial to @DtFinal.
        AuConexao.AppendLine("SET      Dt_PrimeiraVenda = (SELECT   MIN(B.Dt_Emissao)")
        AuConexao.AppendLine("                             FROM     Kardex B")
        AuConexao.AppendLine("                             WHERE    B.Cd_PessoaUsuaria = #VendaPeriodo.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                      And No_Tipo = 20")
        AuConexao.AppendLine("                                      And B.Cd_Produto = #VendaPeriodo.Cd_Produto)")
        AuConexao.AppendLine()
        AuConexao.AppendLine("UPDATE   #VendaPeriodo")
        ' The days on sale are counted from the first sale up to @DtFinal. A product first sold 90
        ' days before @DtFinal gets 90.
        AuConexao.AppendLine("SET      Qt_DiasVenda = (SELECT   DATEDIFF(DAY,Dt_PrimeiraVenda,@DtFinal) -- Parametro")
        AuConexao.AppendLine("                         FROM     #VendaPeriodo B")
        AuConexao.AppendLine("                         WHERE    B.Cd_PessoaUsuaria = #VendaPeriodo.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                  And B.Cd_Produto = #VendaPeriodo.Cd_Produto)")
        AuConexao.AppendLine()
        ' The day count is capped at the length of the period, so the rate uses whichever is
        ' shorter. For example, with a 30-day period, 300 units and a first sale 90 days back, the
        ' rate is 300 / 30 = 10 a day. A product first sold 10 days back gets 300 / 10 = 30.
        AuConexao.AppendLine("UPDATE   #VendaPeriodo")
        AuConexao.AppendLine("Set      Qt_DiasVenda = DATEDIFF(DAY,@DtInicial,@DtFinal) -- Parametro")
        AuConexao.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("         And Qt_DiasVenda > DATEDIFF(DAY,@DtInicial,@DtFinal) -- Parametro")
        AuConexao.AppendLine()
        ' Clearing first means that a product with no sale in the period ends at 0 instead of
        ' keeping an earlier rate.
        AuConexao.AppendLine("Update   Produto")
        AuConexao.AppendLine("SET      Qt_Venda = 0")
        AuConexao.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("         And Produto.Qt_Venda <> 0")
        AuConexao.AppendLine()
        ' This update rewrites Qt_Venda on every Produto row of @CdPessoaUsuaria. Products absent
        ' from #VendaPeriodo get 0.
        AuConexao.AppendLine("Update   Produto")
        AuConexao.AppendLine("SET      Qt_Venda = Isnull((SELECT   B.Qt_Unidade / NullIf(Qt_DiasVenda,0)")
        AuConexao.AppendLine("                            FROM     #VendaPeriodo B")
        AuConexao.AppendLine("                            WHERE    B.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                     And B.Cd_Produto = Produto.Cd_Produto),0)")
        AuConexao.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine()
        AuConexao.AppendLine("Update Produto")
        ' The suggestion is the forecast demand over @QtDiasSugestaoDeCompra days minus the stock,
        ' with negative stock treated as 0. For example, 10 units a day for 15 days with 40 in
        ' stock gives 110. 2 a day for 15 days with 50 in stock gives -20, which is a surplus.
        AuConexao.AppendLine("Set    Qt_SugestaoDeCompra = IsNull(((Qt_Venda * @QtDiasSugestaoDeCompra) - (Case When Qt_Estoque < 0 Then 0 Else Qt_Estoque End)), 0)")
        AuConexao.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        AuConexao.AppendLine("       And Ic_Ativo = @IcAtivo -- Parametro")
        AuConexao.AppendLine()
        ' The suggestion is rounded before the test, so 0.4 becomes 0 and is shown as 'NÃO
        ' COMPRAR'.
        AuConexao.AppendLine("SELECT   Case When Round(Produto.Qt_SugestaoDeCompra,0) > 0 Then 'COMPRAR'")
        AuConexao.AppendLine("              Else 'NÃO COMPRAR'")
        AuConexao.AppendLine("		 End Ds_Comprar,")
        AuConexao.AppendLine("         GrupoProduto.Nm_GrupoProduto,")
        AuConexao.AppendLine("         Produto.Cd_Produto,")
        AuConexao.AppendLine("         Produto.Nm_Produto,")
        AuConexao.AppendLine("         Produto.Qt_Venda As Qt_VendaDia,")
        ' Stock plus suggestion gives back the forecast demand for the period, for example 40 +
        ' 110 = 150 = 10 × 15. Negative stock counts as 0 here too.
        AuConexao.AppendLine("         Convert(Decimal(15,2),(Case When Produto.Qt_Estoque < 0 Then 0 Else Produto.Qt_Estoque End) + Produto.Qt_SugestaoDeCompra) As Qt_VendaPeriodo,")
        AuConexao.AppendLine("         (Case When Produto.Qt_Estoque < 0 Then 0 Else Produto.Qt_Estoque End) As Qt_Estoque,")
        AuConexao.AppendLine("		 Case When Round(Produto.Qt_SugestaoDeCompra,0) > 0 Then Round(Produto.Qt_SugestaoDeCompra,0) ")
        AuConexao.AppendLine("		      Else 0")
        AuConexao.AppendLine("		 End As Qt_SugestaoDeCompra,")
        ' This is the number of days the current stock lasts at the daily rate, for example 40 /
        ' 10 = 4. The Qt_Venda > 0 guard avoids dividing by zero.
        AuConexao.AppendLine("		 Case When Produto.Qt_Venda > 0 Then Round((Case When Produto.Qt_Estoque < 0 Then 0 Else Produto.Qt_Estoque End) / Produto.Qt_Venda,0)")
        AuConexao.AppendLine("		      Else 0")
        AuConexao.AppendLine("		 End As Qt_EstoqueDiasVenda,")
        ' A non-positive rounded suggestion is shown as the surplus with its sign flipped, so -20
        ' becomes 20. A positive suggestion leaves 0.
        AuConexao.AppendLine("		 Case When Round(Produto.Qt_SugestaoDeCompra,0) <= 0 Then Round(Produto.Qt_SugestaoDeCompra,0) * -1")
        AuConexao.AppendLine("		      Else 0")
        AuConexao.AppendLine("		 End As Qt_EstoqueAMais,")
        AuConexao.AppendLine("         Produto.Vl_CustoMedio,")
        AuConexao.AppendLine("         (SELECT   TOP 1 Convert(Decimal(12,3), Vl_Unitario)")
        AuConexao.AppendLine("          FROM     Kardex")
        AuConexao.AppendLine("          WHERE    Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                   And Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("                   And No_Tipo = 10")
        ' No IsNull is applied here, so a product with no type 10 Kardex row shows a null last
        ' cost, not 0.
        AuConexao.AppendLine("          ORDER BY Dt_Emissao desc) As Vl_UltimoCusto")
        AuConexao.AppendLine("FROM     Produto")
        AuConexao.AppendLine("         INNER JOIN GrupoProduto ON Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        AuConexao.AppendLine("         INNER JOIN #TempProdutos On #TempProdutos.Cd_Produto = Produto.Cd_Produto")
        AuConexao.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria -- Parametro")
        ' Only products that sold in the period and match @IcAtivo are listed. A product with
        ' stock but no sales never appears, even though its suggestion was computed.
        AuConexao.AppendLine("         And Produto.Qt_Venda > 0")
        AuConexao.AppendLine("		 And Produto.Ic_Ativo = @IcAtivo -- Parametro")
        AuConexao.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        AuConexao.AppendLine("         Produto.Nm_Produto")

        Return AuConexao.ToString
    End Function

    ''' <summary>
    ''' Builds a batch with no bound parameters, because every input is embedded by the code below.
    ''' No_Permitido 1 means the item may be sold. 2 means the caller must check
    ''' Qt_UnidadeDisponivel.
    ''' </summary>
    Friend Shared Function _vereficarSeEPermitidoVendaDoItemSQL(CdPessoaUsuaria As Int32, CdCliente As Int32, CdProduto As Int32, IdEmpenho As String, CdVeiculo As String, CdCentroDeCustoCliente As Integer) As String
        Dim AuConexao As New Text.StringBuilder
        AuConexao.AppendLine("Declare @CdPessoaUsuaria Int")
        AuConexao.AppendLine("Declare @CdCliente Int")
        AuConexao.AppendLine("Declare @CdProduto Int")
        ' The variables are declared as Varchar(18) and Varchar(8). A longer IdEmpenho or
        ' CdVeiculo is cut to that length on SET, and the matching below runs on the shortened
        ' value.
        AuConexao.AppendLine("Declare @IdEmpenho Varchar(18)")
        AuConexao.AppendLine("Declare @CdVeiculo Varchar(8)")
        AuConexao.AppendLine("Declare @CdCentroDeCustoCliente Int")
        AuConexao.AppendLine("")
        ' These values are written into the SQL text as literals, not bound as parameters.
        ' Integers go in as digits, and each single quote in the two strings is doubled so the
        ' literal stays closed.
        AuConexao.Append("Set @CdPessoaUsuaria =").Append(CdPessoaUsuaria)
        AuConexao.AppendLine("")
        AuConexao.Append("Set @CdCliente = ").Append(CdCliente)
        AuConexao.AppendLine("")
        AuConexao.Append("Set @CdProduto = ").Append(CdProduto)
        AuConexao.AppendLine("")
        AuConexao.Append("Set @IdEmpenho = '").Append(Replace(IdEmpenho, "'", "''")).Append("'")
        AuConexao.AppendLine("")
        AuConexao.Append("Set @CdVeiculo = '").Append(Replace(CdVeiculo, "'", "''")).Append("'")
        AuConexao.AppendLine("")
        AuConexao.Append("Set @CdCentroDeCustoCliente =").Append(CdCentroDeCustoCliente)
        AuConexao.AppendLine("")
        AuConexao.AppendLine("--1 = TODOS ITENS, DESDE QUE NÃO CONSTE PROIBIÇÃO DE VENDA")
        AuConexao.AppendLine("SELECT 1 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        AuConexao.AppendLine("	   0 As Ic_ControlarQuantidade,")
        AuConexao.AppendLine("	   0 As Qt_UnidadeDisponivel")
        AuConexao.AppendLine("FROM   Cliente")
        AuConexao.AppendLine("       LEFT JOIN  RestricaoDeVenda ON RestricaoDeVenda.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("	              And RestricaoDeVenda.Cd_Cliente = Cliente.Cd_Cliente")
        AuConexao.AppendLine("	              And RestricaoDeVenda.Cd_Produto = @CdProduto")
        AuConexao.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        AuConexao.AppendLine("	   And Cliente.No_RestricaoDeVenda = 1")
        ' A client with no RestricaoDeVenda rows passes through the LEFT JOIN with nulls. Null
        ' Cd_Produto and null No_PermitirVenda both count as a match, so such a client may buy the
        ' item.
        AuConexao.AppendLine("	   And IsNull(RestricaoDeVenda.Cd_Produto,@CdProduto) = @CdProduto")
        AuConexao.AppendLine("	   And IsNull(RestricaoDeVenda.No_PermitirVenda,1) = 1")
        AuConexao.AppendLine("")
        ' UNION, unlike UNION ALL, collapses the identical (1, 0, 0) rows that branch 1 can
        ' produce for several restriction rows into one. Only the branch matching the client's
        ' No_RestricaoDeVenda can return rows. A client whose mode is none of 1 to 4, or whose
        ' branch finds nothing, yields an empty result.
        AuConexao.AppendLine("UNION")
        AuConexao.AppendLine("")
        AuConexao.AppendLine("--2 = SOMENTE ITENS QUE CONSTE LIBERAÇÃO DE VENDA")
        AuConexao.AppendLine("SELECT 1 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        AuConexao.AppendLine("	   0 As Ic_ControlarQuantidade,")
        AuConexao.AppendLine("	   0 As Qt_UnidadeDisponivel")
        AuConexao.AppendLine("FROM   Cliente")
        AuConexao.AppendLine("       INNER JOIN RestricaoDeVenda ON RestricaoDeVenda.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("	              And RestricaoDeVenda.Cd_Cliente = Cliente.Cd_Cliente")
        AuConexao.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        AuConexao.AppendLine("	   And Cliente.No_RestricaoDeVenda = 2 --SOMENTE ITENS QUE CONSTE LIBERAÇÃO DE VENDA")
        AuConexao.AppendLine("	   And RestricaoDeVenda.Cd_Produto = @CdProduto")
        ' In mode 2 the product must have its own restriction row with No_PermitirVenda = 1. A
        ' missing row or a null value means no row is returned.
        AuConexao.AppendLine("	   And IsNull(RestricaoDeVenda.No_PermitirVenda,0) = 1")
        AuConexao.AppendLine("	  ")
        AuConexao.AppendLine("UNION")
        AuConexao.AppendLine("")
        AuConexao.AppendLine("--3 = ATRAVÉS DE EMPENHO")
        AuConexao.AppendLine("SELECT 2 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        AuConexao.AppendLine("	   1 As Ic_ControlarQuantidade,")
        ' Available quantity = committed in the open commitment (No_Situacao 1) − sold on tax
        ' coupons − sold on invoices under that commitment. For example, 1000 − 300 − 200 = 500.
        ' The result can go below 0 once sales exceed the commitment.
        AuConexao.AppendLine("	   IsNull((SELECT Sum(ItemEmpenho.Qt_Unidade) --Soma da quantidade disponível em empenho")
        AuConexao.AppendLine("               FROM   ItemEmpenho")
        AuConexao.AppendLine("                      INNER JOIN Empenho On ItemEmpenho.Cd_PessoaUsuaria = Empenho.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                         And ItemEmpenho.Cd_Cliente = Empenho.Cd_Cliente")
        AuConexao.AppendLine("                                         And ItemEmpenho.Id_Empenho = Empenho.Id_Empenho")
        AuConexao.AppendLine("               WHERE  ItemEmpenho.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                      And ItemEmpenho.Id_Empenho = @IdEmpenho")
        AuConexao.AppendLine("                      And ItemEmpenho.Cd_Cliente = Cliente.Cd_Cliente")
        AuConexao.AppendLine("                      And ItemEmpenho.Cd_Produto = @CdProduto")
        AuConexao.AppendLine("                      And Empenho.No_Situacao = 1),0) -")
        AuConexao.AppendLine("	   IsNull((SELECT   Sum(ItemCupomFiscal.Qt_Unidade) -- Soma da quantidade vendida em cupom fiscal")
        AuConexao.AppendLine("               FROM     ItemCupomFiscal")
        AuConexao.AppendLine("                        INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                               And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        AuConexao.AppendLine("                                               And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        AuConexao.AppendLine("                                               And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        AuConexao.AppendLine("               WHERE    CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                        And CupomFiscal.Cd_Cliente = Cliente.Cd_Cliente")
        ' Only sale types 10 to 19 count against the limit. The same range is used in the invoice
        ' and cost-center subqueries.
        AuConexao.AppendLine("                        And CupomFiscal.Cd_TipoVenda Between 10 And 19")
        AuConexao.AppendLine("                        And ItemCupomFiscal.Cd_Produto = @CdProduto")
        AuConexao.AppendLine("                        And CupomFiscal.Id_Empenho = @IdEmpenho")
        AuConexao.AppendLine("                        And ItemCupomFiscal.Ic_Excluido = 0")
        AuConexao.AppendLine("                        And CupomFiscal.Ic_Excluido = 0),0) -")
        AuConexao.AppendLine("	   IsNull((SELECT   Sum(ItemNotaSaida.Qt_Unidade) -- Soma da quantidade vendida em nota fiscal")
        AuConexao.AppendLine("               FROM     ItemNotaSaida")
        AuConexao.AppendLine("                        INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        AuConexao.AppendLine("                                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        AuConexao.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                        And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        AuConexao.AppendLine("                        And NotaSaida.Cd_TipoVenda Between 10 And 19")
        AuConexao.AppendLine("                        And ItemNotaSaida.Cd_Produto = @CdProduto")
        AuConexao.AppendLine("                        And NotaSaida.Id_Empenho = @IdEmpenho")
        ' Invoices with No_StatusNFe 2, 3 or 5 are not subtracted. Tax coupons are excluded
        ' instead through Ic_Excluido on both the item and the header.
        AuConexao.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN(2,3,5)),0) As Qt_UnidadeDisponivel")
        AuConexao.AppendLine("FROM   Cliente")
        AuConexao.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        AuConexao.AppendLine("	   And Cliente.No_RestricaoDeVenda = 3 --ATRAVÉS DE EMPENHO")
        AuConexao.AppendLine("")
        AuConexao.AppendLine("UNION")
        AuConexao.AppendLine("")
        AuConexao.AppendLine("--4 = ATRAVÉS DE CENTRO DE CUSTO")
        AuConexao.AppendLine("SELECT 2 As No_Permitido, -- [1=Sim | 2=Verificar Quantidade ou Valor]")
        AuConexao.AppendLine("	   1 As Ic_ControlarQuantidade,")
        ' The allowance follows the cost center stored on the vehicle @CdVeiculo. The sales
        ' subtracted below follow @CdCentroDeCustoCliente. This is a scalar subquery, so it needs
        ' at most one allowed-product row per cost center and product.
        AuConexao.AppendLine("       IsNull((SELECT   IsNull(ProdutoPermitidoCentroDeCustoCliente.Qt_Unidade,0) -- Quantidade permitida para o centro de custo")
        AuConexao.AppendLine("               FROM     Veiculo")
        AuConexao.AppendLine("                        LEFT JOIN CentroDeCustoCliente ON CentroDeCustoCliente.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                  And CentroDeCustoCliente.Cd_Cliente = Veiculo.Cd_Cliente")
        AuConexao.AppendLine("                                  And CentroDeCustoCliente.Cd_CentroDeCustoCliente = Veiculo.Cd_CentroDeCustoCliente")
        AuConexao.AppendLine("                        LEFT JOIN ProdutoPermitidoCentroDeCustoCliente ON ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                  And ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente = Veiculo.Cd_Cliente")
        AuConexao.AppendLine("                                  And ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente = Veiculo.Cd_CentroDeCustoCliente")
        AuConexao.AppendLine("               WHERE    Veiculo.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                        And Veiculo.Cd_Cliente = Cliente.Cd_Cliente")
        AuConexao.AppendLine("                        And Veiculo.Cd_Veiculo = @CdVeiculo")
        ' The WHERE condition on ProdutoPermitidoCentroDeCustoCliente.Cd_Produto drops the rows
        ' the LEFT JOIN left null. A vehicle without an allowance for the product gives 0 through
        ' the outer IsNull.
        AuConexao.AppendLine("                        And ProdutoPermitidoCentroDeCustoCliente.Cd_Produto = @CdProduto),0) -")
        AuConexao.AppendLine("	   IsNull((SELECT   Sum(ItemCupomFiscal.Qt_Unidade) -- Soma da quantidade vendida em cupom fiscal")
        AuConexao.AppendLine("               FROM     ItemCupomFiscal")
        AuConexao.AppendLine("                        INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                               And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        AuConexao.AppendLine("                                               And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        AuConexao.AppendLine("                                               And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        AuConexao.AppendLine("                        INNER JOIN Veiculo ON Veiculo.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                              And Veiculo.Cd_Veiculo = CupomFiscal.Cd_Veiculo")
        AuConexao.AppendLine("               WHERE    CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                        And CupomFiscal.Cd_Cliente = Cliente.Cd_Cliente")
        AuConexao.AppendLine("                        And CupomFiscal.Cd_TipoVenda Between 10 And 19")
        AuConexao.AppendLine("						And Veiculo.Cd_CentroDeCustoCliente = @CdCentroDeCustoCliente")
        ' Only sales in the current calendar month of the server clock are subtracted, so the
        ' allowance starts again each month. For example, an allowance of 500 with 120 on coupons
        ' and 80 on invoices this month leaves 300.
        AuConexao.AppendLine("						And Month(CupomFiscal.Dt_Emissao) = Month(GetDate())")
        AuConexao.AppendLine("						And Year(CupomFiscal.Dt_Emissao) = Year(GetDate())")
        AuConexao.AppendLine("                        And ItemCupomFiscal.Cd_Produto = @CdProduto")
        AuConexao.AppendLine("                        And ItemCupomFiscal.Ic_Excluido = 0")
        AuConexao.AppendLine("                        And CupomFiscal.Ic_Excluido = 0),0) -")
        AuConexao.AppendLine("	   IsNull((SELECT   Sum(ItemNotaSaida.Qt_Unidade) -- Soma da quantidade vendida em nota fiscal")
        AuConexao.AppendLine("               FROM     ItemNotaSaida")
        AuConexao.AppendLine("                        INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        AuConexao.AppendLine("                                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        AuConexao.AppendLine("                        INNER JOIN Veiculo ON Veiculo.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                                              And Veiculo.Cd_Veiculo = NotaSaida.Cd_Veiculo")
        AuConexao.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        AuConexao.AppendLine("                        And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        AuConexao.AppendLine("                        And NotaSaida.Cd_TipoVenda Between 10 And 19")
        AuConexao.AppendLine("                        And ItemNotaSaida.Cd_Produto = @CdProduto")
        AuConexao.AppendLine("						And Veiculo.Cd_CentroDeCustoCliente = @CdCentroDeCustoCliente")
        AuConexao.AppendLine("						And Month(NotaSaida.Dt_Emissao) = Month(GetDate())")
        AuConexao.AppendLine("						And Year(NotaSaida.Dt_Emissao) = Year(GetDate())")
        AuConexao.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN(2,3,5)),0) As Qt_UnidadeDisponivel")
        AuConexao.AppendLine("FROM   Cliente")
        AuConexao.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        AuConexao.AppendLine("	   And Cliente.No_RestricaoDeVenda = 4 --ATRAVÉS DE CENTRO DE CUSTO")

        Return AuConexao.ToString
    End Function

    Friend Shared Function _obterPrecoDoProdutoSQL() As String
        Dim AuConexao As New Text.StringBuilder
        ' IsNull only covers a row whose price is null. When no PrecoProduto row exists, the
        ' result is empty rather than a row with 0.
        AuConexao.AppendLine("Select IsNull(Vl_Preco,0) As Vl_Preco")
        AuConexao.AppendLine("From   PrecoProduto")
        AuConexao.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Cd_Produto = @CdProduto")

        Return AuConexao.ToString
    End Function


    Friend Shared Function _obterPrecoDoProdutoDoBicoSQL() As String
        Dim AuConexao As New Text.StringBuilder
        ' When no nozzle matches @CdBico, or its product has no PrecoProduto row, the inner join
        ' returns no row rather than 0.
        AuConexao.AppendLine("SELECT IsNull(PrecoProduto.Vl_Preco, 0) As Vl_Preco")
        AuConexao.AppendLine("FROM   PrecoProduto")
        AuConexao.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = PrecoProduto.Cd_PessoaUsuaria")
        AuConexao.AppendLine("	                     AND Bico.Cd_Produto  = PrecoProduto.Cd_Produto")
        AuConexao.AppendLine("WHERE  Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        AuConexao.AppendLine("       And Bico.Cd_Bico = @CdBico")
        AuConexao.AppendLine("")
        Return AuConexao.ToString
    End Function

End Class
