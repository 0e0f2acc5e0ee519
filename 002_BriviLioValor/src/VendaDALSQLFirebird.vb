''' <summary>
''' Builds SQL text that reads sales-coupon items and writes rows of a VENDAS table, returning
''' strings with @-named placeholders and running nothing itself. _consultarSQL joins coupons, their
''' items and related lookup tables and shapes each item as one row whose aliases follow VENDAS
''' column names, narrowed only by the filters its arguments switch on. _consultarSQLInsert,
''' _consultarSQLUpdate and _consultarSQLDelete write to VENDAS; the last two find a row by
''' CODVENDAS, NROPEDIDO and NROITEM. The methods keep no state and can be called in any order. The
''' caller binds the parameter values and executes the text.
''' </summary>
Friend Class VendaDALSQLFirebird

#Region "Métodos Estáticos"
    Friend Shared Function _consultarSQL(ByRef CdPessoaUsuaria As Integer,
                                         ByRef DtEmissao As Date,
                                         ByRef NoCupomFiscal As Integer,
                                         ByRef NoImpressora As Byte,
                                         ByVal CdTipoKardex As Integer) As String

        Dim ls_SQL As New Text.StringBuilder

        ' NROPEDIDO is built as text: the printer number left-padded with '0' to two characters,
        ' then the emission date in convert style 3 (dd/mm/yy) without slashes, then Hr_Emissao
        ' without colons. For printer 3, Len gives 1, so one '0' is prepended to give '03'. A time
        ' of 14:05:30 contributes '140530'. A two-digit printer number gets no padding.
        ls_SQL.AppendLine("SELECT  REPLICATE('0', 2 - Len(Convert(Varchar,ItemCupomFiscal.No_Impressora))) + Convert(Varchar,ItemCupomFiscal.No_Impressora) +")
        ls_SQL.AppendLine("        REPLACE(Convert(Varchar,ItemCupomFiscal.Dt_Emissao,3),'/','') +")
        ls_SQL.AppendLine("        REPLACE(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO")
        ls_SQL.AppendLine("       ,ECF.No_Serie As NROSERIE")
        ls_SQL.AppendLine("       ,CupomFiscal.No_CupomFiscal As NROCUPOM")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.Cd_Produto As CODPRODUTO")
        ls_SQL.AppendLine("       ,ParametroIntegracao.Id_Empresa")
        ' Cost comes from the LEFT JOINed Estoque row, so VRCUSTO is NULL when no stock movement
        ' matches the product, date and kardex type.
        ls_SQL.AppendLine("       ,Estoque.Vl_CustoMedioInicial As VRCUSTO ")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.Vl_UnitVenda As VRVENDA")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.Qt_Unidade As QTDE")
        ' Fixed literals like this one, and the NULL and 0 columns further down, give every row
        ' the same value in that column.
        ls_SQL.AppendLine("       ,'N' As PROMOCAO")
        ls_SQL.AppendLine("       ,Produto.Nm_Produto As DESCRICAO")
        ls_SQL.AppendLine("       ,Produto.Cd_Unidade As UNIDADE")
        ' The first WHEN that matches wins. Situations '060', '040' and '041' take precedence over
        ' any rate match. Otherwise Tx_Icms is compared with the printer's slots Al_T01 to Al_T20
        ' in ascending order. With Tx_Icms 18 and only Al_T03 equal to 18, the result is 'T03'. If
        ' two slots hold the same rate, the lower-numbered one is returned.
        ls_SQL.AppendLine("	   ,Case When ItemCupomFiscal.No_SitTributaria = '060' Then 'STB'")
        ls_SQL.AppendLine("	         When ItemCupomFiscal.No_SitTributaria = '040' Then 'IST'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.No_SitTributaria = '041' Then 'NTB'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T01 Then 'T01'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T02 Then 'T02'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T03 Then 'T03'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T04 Then 'T04'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T05 Then 'T05'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T06 Then 'T06'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T07 Then 'T07'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T08 Then 'T08'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T09 Then 'T09'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T10 Then 'T10'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T11 Then 'T11'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T12 Then 'T12'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T13 Then 'T13'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T14 Then 'T14'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T15 Then 'T15'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T16 Then 'T16'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T17 Then 'T17'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T18 Then 'T18'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T19 Then 'T19'")
        ls_SQL.AppendLine("			 When ItemCupomFiscal.Tx_Icms = ECF.Al_T20 Then 'T20'")
        ' A rate that matches none of the twenty slots and none of the three situations yields
        ' NULL.
        ls_SQL.AppendLine("	         Else NULL")
        ls_SQL.AppendLine("	    End As ALIQUOTA")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.Tx_Icms As ALIQUOTA")
        ls_SQL.AppendLine("       ,CupomFiscal.Dt_Conclusao As DTVENDA")
        ls_SQL.AppendLine("       ,CupomFiscal.Cd_Caixa")
        ls_SQL.AppendLine("       ,Caixa.Cd_Funcionario As OPERADOR")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.No_Item As NROITEM")
        ls_SQL.AppendLine("       ,NULL As CODDPTO")
        ls_SQL.AppendLine("       ,NULL As CODGRUPO")
        ls_SQL.AppendLine("       ,NULL As CODSUBGRUPO")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.Vl_ComissaoVendedor As COMISSAO")
        ls_SQL.AppendLine("       ,CupomFiscal.Cd_Vendedor As CODVENDEDOR")
        ls_SQL.AppendLine("       ,0 As DESC_ACRE ")
        ' Only output CST values 1, 2 and 3 from the product's PIS group give 'S'. Every other
        ' value, including NULL, gives 'N'.
        ls_SQL.AppendLine("       ,Case When GrupoTributacaoPIS.No_CstSaida IN(1,2,3) Then 'S'")
        ls_SQL.AppendLine("             Else 'N'")
        ls_SQL.AppendLine("        End As PIS")
        ls_SQL.AppendLine("       ,PessoaIntegracao.Cd_PessoaIntegracao As CODPARCEIRO")
        ls_SQL.AppendLine("       ,'N' As STATE")
        ls_SQL.AppendLine("       ,CupomFiscal.No_ContadorCupomFiscal As CCF")
        ' This CASE has no ELSE, so an item flag other than 1 or 0 (NULL included) leaves
        ' CANCELADO NULL.
        ls_SQL.AppendLine("       ,Case ItemCupomFiscal.Ic_Excluido When 1 Then 'S'")
        ls_SQL.AppendLine("                                         When 0 Then 'N'")
        ls_SQL.AppendLine("        End  As CANCELADO")
        ' IsNull treats missing flags as 0. A live coupon with a deleted item gives 'I'. A deleted
        ' coupon gives 'C' whatever the item flag. Anything else gives an empty string rather than
        ' NULL.
        ls_SQL.AppendLine("       ,Case When IsNull(CupomFiscal.Ic_Excluido,0) = 0 And IsNull(ItemCupomFiscal.Ic_Excluido,0) <> 0 Then 'I' ")
        ls_SQL.AppendLine("             When IsNull(CupomFiscal.Ic_Excluido,0) <> 0 Then 'C'")
        ls_SQL.AppendLine("       	 Else ''")
        ls_SQL.AppendLine("        End As TIPOCANC")
        ls_SQL.AppendLine("       ,Pessoa.Nm_Pessoa As RAZAO")
        ls_SQL.AppendLine("       ,NULL As IDPISCOFINS ")
        ls_SQL.AppendLine("       ,NULL As MARGEM_COMISSAO")
        ls_SQL.AppendLine("       ,NULL As QTDELIBAMBEV")
        ls_SQL.AppendLine("       ,NULL As DESCLIBAMBEV")
        ' Strips dots, hyphens and slashes from the document number so only the remaining
        ' characters are exported. It is NULL when the coupon has no client row in Pessoa.
        ls_SQL.AppendLine("       ,Replace(Replace(Replace(Pessoa.Cd_CgcCpf,'.',''),'-',''),'/','') As CNPJ_CPF")
        ls_SQL.AppendLine("       ,NULL As NROCOMANDA")
        ls_SQL.AppendLine("       ,NULL As ID_CUPOM")
        ls_SQL.AppendLine("       ,NULL As ID_CUPOM_PROD")
        ls_SQL.AppendLine("       ,NULL As VRCUSTOREP")
        ls_SQL.AppendLine("       ,'A' As IAT")
        ls_SQL.AppendLine("       ,0 As DESC_ACRE_MEDIO")
        ls_SQL.AppendLine("       ,ItemCupomFiscal.Vl_TotalAltFinalCupom As DESC_ACRE_ITEM")
        ls_SQL.AppendLine("       ,'S' As VENDA_NFC")
        ls_SQL.AppendLine("       ,NULL As CHAVE")
        ' The INNER JOINs drop any coupon that lacks a parameter row, a printer row, items, a
        ' product or a PIS group. The LEFT JOINs only let their columns come out NULL.
        ls_SQL.AppendLine("FROM   CupomFiscal")
        ls_SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        ls_SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("		          And ECF.No_Impressora = CupomFiscal.No_Impressora")
        ' The items are matched to their coupon on all four of user, printer, coupon number and
        ' emission date. Without this join there would be no per-item rows.
        ls_SQL.AppendLine("	   INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("		          And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        ls_SQL.AppendLine("				  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        ls_SQL.AppendLine("				  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        ls_SQL.AppendLine("	   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("		          And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' The join goes through the product's PIS group. A product whose group code has no row in
        ' GrupoTributacaoPIS removes its item from the result.
        ls_SQL.AppendLine("	   INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' The cashier row is optional. When it is missing, OPERADOR is NULL while Cd_Caixa still
        ' comes from the coupon.
        ls_SQL.AppendLine("	   LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("		          And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        ' Matches stock by product, the item's emission date as movement date, and the kardex type
        ' parameter, so cost reflects that single day and type.
        ls_SQL.AppendLine("	   LEFT  JOIN Estoque ON Estoque.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("		          And Estoque.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ls_SQL.AppendLine("				  And Estoque.Dt_Movimento = ItemCupomFiscal.Dt_Emissao")
        ls_SQL.AppendLine("				  And Estoque.Cd_TipoKardex = @CdTipoKardex")
        ' CODPARCEIRO is taken from this join on the coupon's client and is NULL when the client
        ' has no integration row.
        ls_SQL.AppendLine("	   LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        ls_SQL.AppendLine("	   LEFT JOIN  PessoaIntegracao As Funcionario ON Funcionario.Cd_Pessoa = CupomFiscal.Cd_Vendedor ")
        ls_SQL.AppendLine("	   LEFT JOIN  ProdutoIntegracao ON ProdutoIntegracao.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        ls_SQL.AppendLine("	              And ProdutoIntegracao.Cd_Produto  = ItemCupomFiscal.Cd_Produto")


        ' Starts False, so the first active filter writes WHERE and each later one writes And. The
        ' order of the four blocks below fixes the order of the conditions.
        Dim lb_ExisteClausulaWhere As Boolean
        ' For example, CdPessoaUsuaria 5, NoCupomFiscal 120 and the others at default produce
        ' WHERE, the user condition, And, then the coupon-number condition, each on its own line.
        If CdPessoaUsuaria <> Nothing Then

            If lb_ExisteClausulaWhere = False Then

                ls_SQL.AppendLine("WHERE    ")
                lb_ExisteClausulaWhere = True
            Else
                ls_SQL.AppendLine("         And ")
            End If

            ls_SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' Comparing a Date with Nothing compares it with Date's default value, so only a real date
        ' adds the emission filter.
        If DtEmissao <> Nothing Then

            If lb_ExisteClausulaWhere = False Then

                ls_SQL.AppendLine("WHERE    ")
                lb_ExisteClausulaWhere = True
            Else
                ls_SQL.AppendLine("         And ")
            End If

            ls_SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")

        End If

        ' A coupon number of 0 is treated as "no filter", so coupon 0 cannot be selected on its
        ' own.
        If NoCupomFiscal <> Nothing Then

            If lb_ExisteClausulaWhere = False Then

                ls_SQL.AppendLine("WHERE    ")
                lb_ExisteClausulaWhere = True
            Else
                ls_SQL.AppendLine("         And ")
            End If

            ls_SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")

        End If

        ' NoImpressora is a Byte; printer 0 likewise means no printer filter.
        If NoImpressora <> Nothing Then

            If lb_ExisteClausulaWhere = False Then

                ls_SQL.AppendLine("WHERE    ")
                lb_ExisteClausulaWhere = True
            Else
                ls_SQL.AppendLine("         And ")
            End If

            ls_SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")

        End If

        ' Every filter value is referenced as a placeholder and never concatenated into the text,
        ' so the caller must bind each parameter named in the returned string.
        Return ls_SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the insert for one VENDAS row, with each of the 41 columns mapped to a parameter of
    ''' the same name prefixed with @. Every placeholder must be bound, with a null value where the
    ''' column should be empty.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim ls_SQL As New Text.StringBuilder

        ' The column list and the VALUES list must stay in the same order and the same count;
        ' adding a column means editing both.
        ls_SQL.AppendLine("INSERT INTO VENDAS")
        ls_SQL.AppendLine("        (CODVENDAS,")
        ls_SQL.AppendLine("         NROPEDIDO,")
        ls_SQL.AppendLine("         NROSERIE,")
        ls_SQL.AppendLine("         NROCUPOM,")
        ls_SQL.AppendLine("         CODPRODUTO,")
        ls_SQL.AppendLine("         IDEMPRESA,")
        ls_SQL.AppendLine("         VRCUSTO,")
        ls_SQL.AppendLine("         VRVENDA,")
        ls_SQL.AppendLine("         QTDE,")
        ls_SQL.AppendLine("         PROMOCAO,")
        ls_SQL.AppendLine("         DESCRICAO,")
        ls_SQL.AppendLine("         UNIDADE,")
        ls_SQL.AppendLine("         ALIQUOTA,")
        ls_SQL.AppendLine("         DTVENDA,")
        ls_SQL.AppendLine("         OPERADOR,")
        ls_SQL.AppendLine("         NROITEM,")
        ls_SQL.AppendLine("         CODDPTO,")
        ls_SQL.AppendLine("         CODGRUPO,")
        ls_SQL.AppendLine("         CODSUBGRUPO,")
        ls_SQL.AppendLine("         COMISSAO,")
        ls_SQL.AppendLine("         CODVENDEDOR,")
        ls_SQL.AppendLine("         DESC_ACRE,")
        ls_SQL.AppendLine("         PIS,")
        ls_SQL.AppendLine("         CODPARCEIRO,")
        ls_SQL.AppendLine("         STATE,")
        ls_SQL.AppendLine("         CCF,")
        ls_SQL.AppendLine("         CANCELADO,")
        ls_SQL.AppendLine("         TIPOCANC,")
        ls_SQL.AppendLine("         RAZAO,")
        ls_SQL.AppendLine("         IDPISCOFINS,")
        ls_SQL.AppendLine("         MARGEM_COMISSAO,")
        ls_SQL.AppendLine("         QTDELIBAMBEV,")
        ls_SQL.AppendLine("         DESCLIBAMBEV,")
        ls_SQL.AppendLine("         CNPJ_CPF,")
        ls_SQL.AppendLine("         NROCOMANDA,")
        ls_SQL.AppendLine("         VRCUSTOREP,")
        ls_SQL.AppendLine("         IAT,")
        ls_SQL.AppendLine("         DESC_ACRE_MEDIO,")
        ls_SQL.AppendLine("         DESC_ACRE_ITEM,")
        ls_SQL.AppendLine("         VENDA_NFC,")
        ls_SQL.AppendLine("         CHAVE)")
        ls_SQL.AppendLine("VALUES")
        ' CODVENDAS has no counterpart among the aliases of _consultarSQL, and that query names
        ' the company column Id_Empresa rather than IDEMPRESA, so those two values have to be
        ' mapped or supplied before binding.
        ls_SQL.AppendLine("        (@CODVENDAS,")
        ls_SQL.AppendLine("         @NROPEDIDO,")
        ls_SQL.AppendLine("         @NROSERIE,")
        ls_SQL.AppendLine("         @NROCUPOM,")
        ls_SQL.AppendLine("         @CODPRODUTO,")
        ls_SQL.AppendLine("         @IDEMPRESA,")
        ls_SQL.AppendLine("         @VRCUSTO,")
        ls_SQL.AppendLine("         @VRVENDA,")
        ls_SQL.AppendLine("         @QTDE,")
        ls_SQL.AppendLine("         @PROMOCAO,")
        ls_SQL.AppendLine("         @DESCRICAO,")
        ls_SQL.AppendLine("         @UNIDADE,")
        ls_SQL.AppendLine("         @ALIQUOTA,")
        ls_SQL.AppendLine("         @DTVENDA,")
        ls_SQL.AppendLine("         @OPERADOR,")
        ls_SQL.AppendLine("         @NROITEM,")
        ls_SQL.AppendLine("         @CODDPTO,")
        ls_SQL.AppendLine("         @CODGRUPO,")
        ls_SQL.AppendLine("         @CODSUBGRUPO,")
        ls_SQL.AppendLine("         @COMISSAO,")
        ls_SQL.AppendLine("         @CODVENDEDOR,")
        ls_SQL.AppendLine("         @DESC_ACRE,")
        ls_SQL.AppendLine("         @PIS,")
        ls_SQL.AppendLine("         @CODPARCEIRO,")
        ls_SQL.AppendLine("         @STATE,")
        ls_SQL.AppendLine("         @CCF,")
        ls_SQL.AppendLine("         @CANCELADO,")
        ls_SQL.AppendLine("         @TIPOCANC,")
        ls_SQL.AppendLine("         @RAZAO,")
        ls_SQL.AppendLine("         @IDPISCOFINS,")
        ls_SQL.AppendLine("         @MARGEM_COMISSAO,")
        ls_SQL.AppendLine("         @QTDELIBAMBEV,")
        ls_SQL.AppendLine("         @DESCLIBAMBEV,")
        ls_SQL.AppendLine("         @CNPJ_CPF,")
        ls_SQL.AppendLine("         @NROCOMANDA,")
        ls_SQL.AppendLine("         @VRCUSTOREP,")
        ls_SQL.AppendLine("         @IAT,")
        ls_SQL.AppendLine("         @DESC_ACRE_MEDIO,")
        ls_SQL.AppendLine("         @DESC_ACRE_ITEM,")
        ls_SQL.AppendLine("         @VENDA_NFC,")
        ls_SQL.AppendLine("         @CHAVE)")

        Return ls_SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns an update that rewrites every non-key column of the matched VENDAS row at once.
    ''' Every parameter must be bound even when its value has not changed, or that column is
    ''' overwritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim ls_SQL As New Text.StringBuilder

        ls_SQL.AppendLine("UPDATE VENDAS")
        ' The key columns CODVENDAS, NROPEDIDO and NROITEM are left out of SET and used only in
        ' WHERE, so this statement cannot change a row's key.
        ls_SQL.AppendLine("SET    NROSERIE = @NROSERIE,")
        ls_SQL.AppendLine("       NROCUPOM = @NROCUPOM,")
        ls_SQL.AppendLine("       CODPRODUTO = @CODPRODUTO,")
        ls_SQL.AppendLine("       IDEMPRESA = @IDEMPRESA,")
        ls_SQL.AppendLine("       VRCUSTO = @VRCUSTO,")
        ls_SQL.AppendLine("       VRVENDA = @VRVENDA,")
        ls_SQL.AppendLine("       QTDE = @QTDE,")
        ls_SQL.AppendLine("       PROMOCAO = @PROMOCAO,")
        ls_SQL.AppendLine("       DESCRICAO = @DESCRICAO,")
        ls_SQL.AppendLine("       UNIDADE = @UNIDADE,")
        ls_SQL.AppendLine("       ALIQUOTA = @ALIQUOTA,")
        ls_SQL.AppendLine("       DTVENDA = @DTVENDA,")
        ls_SQL.AppendLine("       OPERADOR = @OPERADOR,")
        ls_SQL.AppendLine("       CODDPTO = @CODDPTO,")
        ls_SQL.AppendLine("       CODGRUPO = @CODGRUPO,")
        ls_SQL.AppendLine("       CODSUBGRUPO = @CODSUBGRUPO,")
        ls_SQL.AppendLine("       COMISSAO = @COMISSAO,")
        ls_SQL.AppendLine("       CODVENDEDOR = @CODVENDEDOR,")
        ls_SQL.AppendLine("       DESC_ACRE = @DESC_ACRE,")
        ls_SQL.AppendLine("       PIS = @PIS,")
        ls_SQL.AppendLine("       CODPARCEIRO = @CODPARCEIRO,")
        ls_SQL.AppendLine("       STATE = @STATE,")
        ls_SQL.AppendLine("       CCF = @CCF,")
        ls_SQL.AppendLine("       CANCELADO = @CANCELADO,")
        ls_SQL.AppendLine("       TIPOCANC = @TIPOCANC,")
        ls_SQL.AppendLine("       RAZAO = @RAZAO,")
        ls_SQL.AppendLine("       IDPISCOFINS = @IDPISCOFINS,")
        ls_SQL.AppendLine("       MARGEM_COMISSAO = @MARGEM_COMISSAO,")
        ls_SQL.AppendLine("       QTDELIBAMBEV = @QTDELIBAMBEV,")
        ls_SQL.AppendLine("       DESCLIBAMBEV = @DESCLIBAMBEV,")
        ls_SQL.AppendLine("       CNPJ_CPF = @CNPJ_CPF,")
        ls_SQL.AppendLine("       NROCOMANDA = @NROCOMANDA,")
        ls_SQL.AppendLine("       VRCUSTOREP = @VRCUSTOREP,")
        ls_SQL.AppendLine("       IAT = @IAT,")
        ls_SQL.AppendLine("       DESC_ACRE_MEDIO = @DESC_ACRE_MEDIO,")
        ls_SQL.AppendLine("       DESC_ACRE_ITEM = @DESC_ACRE_ITEM,")
        ls_SQL.AppendLine("       VENDA_NFC = @VENDA_NFC,")
        ls_SQL.AppendLine("       CHAVE = @CHAVE")
        ' The row is found by the three-part key. If no row matches, nothing is updated and no
        ' error is raised by the statement.
        ls_SQL.AppendLine("WHERE  CODVENDAS = @CODVENDAS")
        ls_SQL.AppendLine("       AND NROPEDIDO = @NROPEDIDO")
        ls_SQL.AppendLine("       AND NROITEM = @NROITEM")
        Return ls_SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns a delete that removes VENDAS rows matching the same three-part key used by the
    ''' update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim ls_SQL As New Text.StringBuilder

        ls_SQL.AppendLine("DELETE FROM  VENDAS")
        ' All three key parameters must be bound. Rows that share CODVENDAS and NROPEDIDO but
        ' differ in NROITEM are kept, so one item can be removed without touching the rest of the
        ' order.
        ls_SQL.AppendLine("WHERE  CODVENDAS = @CODVENDAS")
        ls_SQL.AppendLine("       AND NROPEDIDO = @NROPEDIDO")
        ls_SQL.AppendLine("       AND  NROITEM = @NROITEM")

        Return ls_SQL.ToString()

    End Function
#End Region
End Class
