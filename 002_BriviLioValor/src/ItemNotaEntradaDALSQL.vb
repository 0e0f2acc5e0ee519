Friend Class ItemNotaEntradaDALSQL

#Region "SQL faltante - CRUD"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder()

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing _
              , Optional CdProdutoItem As Integer = Nothing _
              , Optional NoEntrada As Integer = Nothing _
              , Optional NoItem As Integer = Nothing) As String

        Dim SQL As New System.Text.StringBuilder()
        ' FlWhere starts False, so the first filter that is present writes WHERE and each later
        ' one writes And. For example, CdPessoaUsuaria = 3, CdProdutoItem = 0, NoEntrada = 15 and
        ' NoItem = 0 give "WHERE Cd_PessoaUsuaria=@CdPessoaUsuaria And No_Entrada=@NoEntrada".
        Dim FlWhere As Boolean



        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemNotaEntrada.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Cfop,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_CfopItem,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Kardex,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Operacao,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_ProdutoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Ic_Sincronizado,")
        SQL.AppendLine("       ItemNotaEntrada.No_CstPisCofins,")
        SQL.AppendLine("       ItemNotaEntrada.No_Entrada,")
        SQL.AppendLine("       ItemNotaEntrada.No_Item,")
        SQL.AppendLine("       ItemNotaEntrada.No_NaturezaReceita,")
        SQL.AppendLine("       ItemNotaEntrada.No_SitTributaria,")
        SQL.AppendLine("       ItemNotaEntrada.Qt_UnidadeItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_Icms,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IPI,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsSt,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCCofins,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCPis,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_CredIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Despesas,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DespesaTotal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Frete,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IpiItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IsentasOuNaoTributadaRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioAcrescimoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioDescontoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_TotalItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitFinal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitNota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCFCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DiferencaAliquotaIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasDiferencaAliquota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS,")
        ' Turns the numeric operation code into a fixed label; any code not listed, such as 99,
        ' falls to Else and yields an empty string rather than NULL. This list also has labels for
        ' 0 and 12, which the shorter CASE lists further down do not.
        SQL.AppendLine("       Case Cd_Operacao When 0 Then 'OPERAÇÃO ENTRADA INDEFINIDA' When 10 Then 'OPERAÇÃO ENTRADA COMPRA PARA COMERCIALIZAÇÃO' When 12 Then 'OPERAÇÃO TRANSFERENCIA ENTRE FILIAL' When 20 Then 'OPERAÇÃO ENTRADA BONIFICAÇÃO DOAÇÃO BRINDE' When 21 Then 'OPERAÇÃO REMESSA BEM POR COMODATO' When 32 Then 'OPERAÇÃO ENTRADA MERCADORIA PARA DEMONSTRAÇÃO' When 40 Then 'OPERAÇÃO ENTRADA COMPRA PARA CONSUMO' When 41 Then 'OPERAÇÃO ENTRADA COMPRA ATIVO IMOBILIZADO' When 50 Then 'OPERAÇÃO ENTRADA TROCAS EMEMISSÃO NF DEVOLUCAO ANTERIOR' When 90 Then 'OPERAÇÃO ENTRADA MATERIAL PARA PROMOÇÃO VENDA' When 93 Then 'OPERAÇÃO ENTRADA RETORNO REMESSA CONSERTO' Else '' End As Ds_Operacao,")
        SQL.AppendLine("       Produto.Nm_Produto As Nm_ProdutoItem,")
        SQL.AppendLine("       Produto.Fl_VendBomba,")
        SQL.AppendLine("       Produto.Cd_Unidade,")
        SQL.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        ' No_CstSaida comes through a LEFT JOIN, so it is NULL when the product has no
        ' GrupoTributacaoPIS row. A NULL never matches IN (1,2,3), so the six PIS and COFINS
        ' columns below all become 0 for such products.
        SQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
        ' When the output CST is 1, 2 or 3, the PIS base is quantity times note unit price rounded
        ' to 2 places, for example 4 × 50.00 = 200.00; otherwise it is 0. The COFINS base below
        ' repeats the same expression, so both bases are always equal.
        SQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) Else 0 End As Vl_BaseCalculoPIS,")
        SQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  EmpresaUsuaria.Tx_Pis Else 0 End As Tx_AliquotaPIS,")
        ' The PIS value rounds the base first and then rounds the product with the company rate
        ' taken as a percentage: with a base of 200.00 and Tx_Pis 1.65 this is Round(200.00 ×
        ' 0.0165, 2) = 3.30. Both the rate and the value come from EmpresaUsuaria, not from
        ' columns stored on the item.
        SQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) * (EmpresaUsuaria.Tx_Pis / 100),2) Else 0 End As Vl_PIS,")
        SQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then  Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) Else 0 End As Vl_BaseCalculoCofins,")
        SQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then EmpresaUsuaria.Tx_Cofins Else 0 End As Tx_AliquotaCofins,")
        ' COFINS repeats the PIS pattern with EmpresaUsuaria.Tx_Cofins: with a base of 10.00 and a
        ' rate of 7.6 the value is Round(10.00 × 0.076, 2) = 0.76.
        SQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) * (EmpresaUsuaria.Tx_Cofins / 100),2) Else 0 End As Vl_Cofins,")
        ' BINARY_CHECKSUM(*) is computed over the row source named in FROM with its joins.
        ' _obterNoCheckSumSQLSelect uses the same FROM and joins, so the two checksums can be
        ' compared; if the joins change here, they must change there too.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        ' These are inner joins, so an item whose Cd_PessoaUsuaria has no EmpresaUsuaria row, or
        ' whose Cd_ProdutoItem has no Produto row for the same Cd_PessoaUsuaria, is left out of
        ' the result. _existeSQLSelect has no joins and would still find such an item.
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")

        ' Comparing an Integer with Nothing compares it with 0, so this filter is written only for
        ' a nonzero code.
        If CdPessoaUsuaria <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The product filter exists only in this method; _obterSQLSelect builds the same select
        ' without it.
        If CdProdutoItem <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.Cd_ProdutoItem=@CdProdutoItem")
        End If

        If NoEntrada <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Entrada=@NoEntrada")
        End If

        ' This filter is written last, so it takes And whenever any earlier filter was present.
        If NoItem <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Item=@NoItem")
        End If


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds the same select list, joins and computed columns as _consultarSQLSelect, but filters
    ''' only on the item key triple. ByRef is used, yet the arguments are only read. A zero in any
    ''' position drops that condition, so passing 0 for NoItem returns every item of the entry
    ''' rather than one item.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer _
              , ByRef NoEntrada As Integer _
              , ByRef NoItem As Integer) As String

        Dim SQL As New System.Text.StringBuilder()
        Dim FlWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemNotaEntrada.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Cfop,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_CfopItem,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Kardex,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Operacao,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_ProdutoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Ic_Sincronizado,")
        SQL.AppendLine("       ItemNotaEntrada.No_CstPisCofins,")
        SQL.AppendLine("       ItemNotaEntrada.No_Entrada,")
        SQL.AppendLine("       ItemNotaEntrada.No_Item,")
        SQL.AppendLine("       ItemNotaEntrada.No_NaturezaReceita,")
        SQL.AppendLine("       ItemNotaEntrada.No_SitTributaria,")
        SQL.AppendLine("       ItemNotaEntrada.Qt_UnidadeItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_Icms,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IPI,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsSt,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCCofins,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCPis,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_CredIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Despesas,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DespesaTotal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Frete,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IpiItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IsentasOuNaoTributadaRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioAcrescimoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioDescontoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_TotalItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitFinal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitNota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCFCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DiferencaAliquotaIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasDiferencaAliquota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS,")
        SQL.AppendLine("       Case Cd_Operacao When 0 Then 'OPERAÇÃO ENTRADA INDEFINIDA' When 10 Then 'OPERAÇÃO ENTRADA COMPRA PARA COMERCIALIZAÇÃO' When 12 Then 'OPERAÇÃO TRANSFERENCIA ENTRE FILIAL' When 20 Then 'OPERAÇÃO ENTRADA BONIFICAÇÃO DOAÇÃO BRINDE' When 21 Then 'OPERAÇÃO REMESSA BEM POR COMODATO' When 32 Then 'OPERAÇÃO ENTRADA MERCADORIA PARA DEMONSTRAÇÃO' When 40 Then 'OPERAÇÃO ENTRADA COMPRA PARA CONSUMO' When 41 Then 'OPERAÇÃO ENTRADA COMPRA ATIVO IMOBILIZADO' When 50 Then 'OPERAÇÃO ENTRADA TROCAS EMEMISSÃO NF DEVOLUCAO ANTERIOR' When 90 Then 'OPERAÇÃO ENTRADA MATERIAL PARA PROMOÇÃO VENDA' When 93 Then 'OPERAÇÃO ENTRADA RETORNO REMESSA CONSERTO' Else '' End As Ds_Operacao,")
        SQL.AppendLine("       Produto.Nm_Produto As Nm_ProdutoItem,")
        SQL.AppendLine("       Produto.Fl_VendBomba,")
        SQL.AppendLine("       Produto.Cd_Unidade,")
        SQL.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
        SQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
        SQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) Else 0 End As Vl_BaseCalculoPIS,")
        SQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  EmpresaUsuaria.Tx_Pis Else 0 End As Tx_AliquotaPIS,")
        SQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) * (EmpresaUsuaria.Tx_Pis / 100),2) Else 0 End As Vl_PIS,")
        SQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then  Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) Else 0 End As Vl_BaseCalculoCofins,")
        SQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then EmpresaUsuaria.Tx_Cofins Else 0 End As Tx_AliquotaCofins,")
        SQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) * (EmpresaUsuaria.Tx_Cofins / 100),2) Else 0 End As Vl_Cofins,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")

        ' Uses the same FlWhere pattern: the first nonzero key writes WHERE and each later one
        ' writes And.
        If CdPessoaUsuaria <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoEntrada <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Entrada=@NoEntrada")
        End If

        If NoItem <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Item=@NoItem")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Selects only the stored ItemNotaEntrada columns, with no joins, no computed tax columns and
    ''' no checksum, so a row is found even when its Produto or EmpresaUsuaria row is missing. As in
    ''' the other builders, each zero argument leaves out its condition.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer _
             , ByRef NoEntrada As Integer _
             , ByRef NoItem As Integer) As String

        Dim SQL As New System.Text.StringBuilder()
        Dim FlWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemNotaEntrada.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Cfop,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_CfopItem,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Kardex,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Operacao,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_ProdutoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Ic_Sincronizado,")
        SQL.AppendLine("       ItemNotaEntrada.No_CstPisCofins,")
        SQL.AppendLine("       ItemNotaEntrada.No_Entrada,")
        SQL.AppendLine("       ItemNotaEntrada.No_Item,")
        SQL.AppendLine("       ItemNotaEntrada.No_NaturezaReceita,")
        SQL.AppendLine("       ItemNotaEntrada.No_SitTributaria,")
        SQL.AppendLine("       ItemNotaEntrada.Qt_UnidadeItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_Icms,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IPI,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsSt,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCCofins,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCPis,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_CredIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Despesas,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DespesaTotal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Frete,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IpiItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IsentasOuNaoTributadaRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioAcrescimoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioDescontoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_TotalItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitFinal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitNota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCFCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DiferencaAliquotaIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasDiferencaAliquota,")
        ' This final column has no trailing comma because it ends the select list directly before
        ' FROM.
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS")
        SQL.AppendLine("FROM   ItemNotaEntrada")

        If CdPessoaUsuaria <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoEntrada <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Entrada=@NoEntrada")
        End If

        If NoItem <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Item=@NoItem")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the row checksum for the key. The FROM and joins are copied from the full
    ''' select so the value matches the No_CheckSum column returned there; with an inner join
    ''' missing its row, no checksum row comes back at all.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer _
             , ByRef NoEntrada As Integer _
             , ByRef NoItem As Integer) As String

        Dim SQL As New System.Text.StringBuilder()
        Dim FlWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")

        ' Each zero argument drops its condition, as in the other select builders; with all three
        ' at 0 this returns one checksum per row in the whole joined set.
        If CdPessoaUsuaria <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoEntrada <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Entrada=@NoEntrada")
        End If

        If NoItem <> Nothing Then
            If Not FlWhere Then
                SQL.AppendLine("WHERE    ")
                FlWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ItemNotaEntrada.No_Item=@NoItem")
        End If

        Return SQL.ToString

    End Function

#End Region


    ''' <summary>
    ''' Builds a parameterized INSERT for one item. Parameter names are the column names with an @
    ''' prefix, and the VALUES list mirrors the column list in the same order, so a column added to
    ''' one list must be added to the other at the same position.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("INSERT INTO ItemNotaEntrada")
        SQL.AppendLine("           (Cd_Cfop")
        SQL.AppendLine("           ,Cd_CfopItem")
        SQL.AppendLine("           ,Cd_Kardex")
        SQL.AppendLine("           ,Cd_Operacao")
        ' Cd_PessoaUsuaria, No_Entrada and No_Item are all inserted as given. Nothing here assigns
        ' No_Item; _obterNoItemNotaEntradaSQl returns the next number to use.
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_ProdutoItem")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_CstPisCofins")
        SQL.AppendLine("           ,No_Entrada")
        SQL.AppendLine("           ,No_Item")
        SQL.AppendLine("           ,No_NaturezaReceita")
        SQL.AppendLine("           ,No_SitTributaria")
        SQL.AppendLine("           ,Qt_UnidadeItem")
        SQL.AppendLine("           ,Tx_DescontoItem")
        SQL.AppendLine("           ,Tx_Icms")
        SQL.AppendLine("           ,Tx_IcmsRegistroEntrada")
        SQL.AppendLine("           ,Tx_IPI")
        SQL.AppendLine("           ,Vl_BaseCalculoIcms")
        SQL.AppendLine("           ,Vl_BaseCalculoICMSRegistroEntrada")
        SQL.AppendLine("           ,Vl_BaseCalculoIcmsSt")
        SQL.AppendLine("           ,Vl_BaseCalculoIcmsStAnterior")
        SQL.AppendLine("           ,Vl_BCCofins")
        SQL.AppendLine("           ,Vl_BCPis")
        SQL.AppendLine("           ,Vl_CredIcms")
        SQL.AppendLine("           ,Vl_DescontoItem")
        SQL.AppendLine("           ,Vl_Despesas")
        SQL.AppendLine("           ,Vl_DespesaTotal")
        SQL.AppendLine("           ,Vl_Frete")
        SQL.AppendLine("           ,Vl_IcmsStAnterior")
        SQL.AppendLine("           ,Vl_IcmsSTItem")
        SQL.AppendLine("           ,Vl_IpiItem")
        SQL.AppendLine("           ,Vl_IsentasOuNaoTributadaRegistroEntrada")
        SQL.AppendLine("           ,Vl_OutrasRegistroEntrada")
        SQL.AppendLine("           ,Vl_RateioAcrescimoGeral")
        SQL.AppendLine("           ,Vl_RateioDescontoGeral")
        SQL.AppendLine("           ,Vl_TotalItem")
        SQL.AppendLine("           ,Vl_UnitFinal")
        SQL.AppendLine("           ,Vl_UnitNota")
        SQL.AppendLine("           ,Vl_BCFCPSTItem")
        SQL.AppendLine("           ,Tx_FCPSTItem")
        SQL.AppendLine("           ,Vl_FCPSTItem")
        SQL.AppendLine("           ,Tx_DiferencaAliquotaIcms")
        SQL.AppendLine("           ,Vl_OutrasDiferencaAliquota")
        SQL.AppendLine("           ,Vl_BaseCalculoDiferencaAliquotaICMS)")
        ' Uses the underscored parameter names (@Cd_Cfop, @No_Item and so on), unlike the select
        ' builders, which use @CdPessoaUsuaria-style names.
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Cfop")
        SQL.AppendLine("           ,@Cd_CfopItem")
        SQL.AppendLine("           ,@Cd_Kardex")
        SQL.AppendLine("           ,@Cd_Operacao")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_ProdutoItem")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_CstPisCofins")
        SQL.AppendLine("           ,@No_Entrada")
        SQL.AppendLine("           ,@No_Item")
        SQL.AppendLine("           ,@No_NaturezaReceita")
        SQL.AppendLine("           ,@No_SitTributaria")
        SQL.AppendLine("           ,@Qt_UnidadeItem")
        SQL.AppendLine("           ,@Tx_DescontoItem")
        SQL.AppendLine("           ,@Tx_Icms")
        SQL.AppendLine("           ,@Tx_IcmsRegistroEntrada")
        SQL.AppendLine("           ,@Tx_IPI")
        SQL.AppendLine("           ,@Vl_BaseCalculoIcms")
        SQL.AppendLine("           ,@Vl_BaseCalculoICMSRegistroEntrada")
        SQL.AppendLine("           ,@Vl_BaseCalculoIcmsSt")
        SQL.AppendLine("           ,@Vl_BaseCalculoIcmsStAnterior")
        SQL.AppendLine("           ,@Vl_BCCofins")
        SQL.AppendLine("           ,@Vl_BCPis")
        SQL.AppendLine("           ,@Vl_CredIcms")
        SQL.AppendLine("           ,@Vl_DescontoItem")
        SQL.AppendLine("           ,@Vl_Despesas")
        SQL.AppendLine("           ,@Vl_DespesaTotal")
        SQL.AppendLine("           ,@Vl_Frete")
        SQL.AppendLine("           ,@Vl_IcmsStAnterior")
        SQL.AppendLine("           ,@Vl_IcmsSTItem")
        SQL.AppendLine("           ,@Vl_IpiItem")
        SQL.AppendLine("           ,@Vl_IsentasOuNaoTributadaRegistroEntrada")
        SQL.AppendLine("           ,@Vl_OutrasRegistroEntrada")
        SQL.AppendLine("           ,@Vl_RateioAcrescimoGeral")
        SQL.AppendLine("           ,@Vl_RateioDescontoGeral")
        SQL.AppendLine("           ,@Vl_TotalItem")
        SQL.AppendLine("           ,@Vl_UnitFinal")
        SQL.AppendLine("           ,@Vl_UnitNota")
        SQL.AppendLine("           ,@Vl_BCFCPSTItem")
        SQL.AppendLine("           ,@Tx_FCPSTItem")
        SQL.AppendLine("           ,@Vl_FCPSTItem")
        SQL.AppendLine("           ,@Tx_DiferencaAliquotaIcms")
        SQL.AppendLine("           ,@Vl_OutrasDiferencaAliquota")
        SQL.AppendLine("           ,@Vl_BaseCalculoDiferencaAliquotaICMS)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a parameterized UPDATE that rewrites every stored column except the three key
    ''' columns. The key moves into the WHERE clause, so this statement cannot change an item's
    ''' number; renumbering goes through _corrigirNumeroDoItemSQL.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update ItemNotaEntrada")
        SQL.AppendLine("SET    Cd_Cfop = @Cd_Cfop")
        SQL.AppendLine("      ,Cd_CfopItem = @Cd_CfopItem")
        SQL.AppendLine("      ,Cd_Kardex = @Cd_Kardex")
        SQL.AppendLine("      ,Cd_Operacao = @Cd_Operacao")
        SQL.AppendLine("      ,Cd_ProdutoItem = @Cd_ProdutoItem")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_CstPisCofins = @No_CstPisCofins")
        SQL.AppendLine("      ,No_NaturezaReceita = @No_NaturezaReceita")
        SQL.AppendLine("      ,No_SitTributaria = @No_SitTributaria")
        SQL.AppendLine("      ,Qt_UnidadeItem = @Qt_UnidadeItem")
        SQL.AppendLine("      ,Tx_DescontoItem = @Tx_DescontoItem")
        SQL.AppendLine("      ,Tx_Icms = @Tx_Icms")
        SQL.AppendLine("      ,Tx_IcmsRegistroEntrada = @Tx_IcmsRegistroEntrada")
        SQL.AppendLine("      ,Tx_IPI = @Tx_IPI")
        SQL.AppendLine("      ,Vl_BaseCalculoIcms = @Vl_BaseCalculoIcms")
        SQL.AppendLine("      ,Vl_BaseCalculoICMSRegistroEntrada = @Vl_BaseCalculoICMSRegistroEntrada")
        SQL.AppendLine("      ,Vl_BaseCalculoIcmsSt = @Vl_BaseCalculoIcmsSt")
        SQL.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior = @Vl_BaseCalculoIcmsStAnterior")
        SQL.AppendLine("      ,Vl_BCCofins = @Vl_BCCofins")
        SQL.AppendLine("      ,Vl_BCPis = @Vl_BCPis")
        SQL.AppendLine("      ,Vl_CredIcms = @Vl_CredIcms")
        SQL.AppendLine("      ,Vl_DescontoItem = @Vl_DescontoItem")
        SQL.AppendLine("      ,Vl_Despesas = @Vl_Despesas")
        SQL.AppendLine("      ,Vl_DespesaTotal = @Vl_DespesaTotal")
        SQL.AppendLine("      ,Vl_Frete = @Vl_Frete")
        SQL.AppendLine("      ,Vl_IcmsStAnterior = @Vl_IcmsStAnterior")
        SQL.AppendLine("      ,Vl_IcmsSTItem = @Vl_IcmsSTItem")
        SQL.AppendLine("      ,Vl_IpiItem = @Vl_IpiItem")
        SQL.AppendLine("      ,Vl_IsentasOuNaoTributadaRegistroEntrada = @Vl_IsentasOuNaoTributadaRegistroEntrada")
        SQL.AppendLine("      ,Vl_OutrasRegistroEntrada = @Vl_OutrasRegistroEntrada")
        SQL.AppendLine("      ,Vl_RateioAcrescimoGeral = @Vl_RateioAcrescimoGeral")
        SQL.AppendLine("      ,Vl_RateioDescontoGeral = @Vl_RateioDescontoGeral")
        SQL.AppendLine("      ,Vl_TotalItem = @Vl_TotalItem")
        SQL.AppendLine("      ,Vl_UnitFinal = @Vl_UnitFinal")
        SQL.AppendLine("      ,Vl_UnitNota = @Vl_UnitNota")
        SQL.AppendLine("      ,Vl_BCFCPSTItem = @Vl_BCFCPSTItem")
        SQL.AppendLine("      ,Tx_FCPSTItem = @Tx_FCPSTItem")
        SQL.AppendLine("      ,Vl_FCPSTItem = @Vl_FCPSTItem")
        ' These last three assignments omit the space after the equals sign; SQL accepts this, and
        ' the meaning does not change.
        SQL.AppendLine("      ,Tx_DiferencaAliquotaIcms =@Tx_DiferencaAliquotaIcms")
        SQL.AppendLine("      ,Vl_OutrasDiferencaAliquota =@Vl_OutrasDiferencaAliquota")
        SQL.AppendLine("      ,Vl_BaseCalculoDiferencaAliquotaICMS =@Vl_BaseCalculoDiferencaAliquotaICMS")
        ' The WHERE clause uses the full key triple with underscored parameter names, so at most
        ' one row is affected when that triple is unique.
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @No_Entrada")
        SQL.AppendLine("       And No_Item = @No_Item")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a parameterized DELETE for one item, matched on the full key triple with underscored
    ''' parameter names.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @No_Entrada")
        SQL.AppendLine("       And No_Item = @No_Item")

        Return SQL.ToString

    End Function


    Friend Shared Function ConsultarKardexItemNotaEntradaSql(ByVal CdPessoaUsuaria As Integer _
                                     , ByVal NoEntrada As Integer _
                                     , ByVal NoItem As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        ' IsNull maps a missing Kardex link to 0, so the caller cannot tell an unlinked item from
        ' a Kardex code of 0. If the item does not exist, no row comes back at all.
        SQL.AppendLine("SELECT IsNull(Cd_Kardex,0) As Cd_Kardex")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @NoEntrada")
        SQL.AppendLine("       And No_Item = @NoItem")

        Return SQL.ToString

    End Function

    Friend Shared Function SelectItemNotaEntradaVlUnitNotaSql(ByVal CdPessoaUsuria As Integer _
                                                              , ByVal NoEntrada As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        ' Runs before the SELECT in the same batch, so the rows returned already carry the
        ' recomputed unit price. For example, Vl_TotalItem 150.00 with Qt_UnidadeItem 6 gives
        ' Vl_UnitNota 25.00.
        SQL.AppendLine("UPDATE   ItemNotaEntrada")
        SQL.AppendLine("SET      Vl_UnitNota = Vl_TotalItem / Qt_UnidadeItem")
        SQL.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("         And No_Entrada = @NoEntrada")
        ' ItemNotaEntrada.* returns every stored column, including any added later, unlike the
        ' explicit column lists in the other selects.
        SQL.AppendLine("SELECT   ItemNotaEntrada.*,")
        SQL.AppendLine("         Case When ItemNotaEntrada.Cd_Operacao = 10 Then 'COMPRA P/REVENDA'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 40 Then 'COMPRA P/CONSUMO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 20 Then 'BONIFICACAO DOACAO OU BRINDE'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 32 Then 'MERC.P/DEMONSTRAÇÃO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 90 Then 'MATERIAL P/ PROMOCAO VENDA'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 50 Then 'TROCA DE MERCADORIA(SEM NF DEV.ANT.)'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 93 Then 'RETORNO DE REMESSA CONSERTO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 41 Then 'COMPRA DE ATIVO IMOBILIZADO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 21 Then 'REMESSA DE BEM POR COMODATO'")
        ' This CASE has no ELSE, so codes not listed, such as 0 and 12, give a NULL Ds_Operacao
        ' here, while _consultarSQLSelect gives an empty string or a label for them.
        SQL.AppendLine("         End As Ds_Operacao,")
        SQL.AppendLine("         Produto.Nm_Produto As Nm_ProdutoItem,")
        SQL.AppendLine("         Produto.Fl_VendBomba,")
        SQL.AppendLine("         Produto.Ds_ClassificacaoFiscal")
        SQL.AppendLine("FROM     ItemNotaEntrada")
        ' The inner join on Produto drops items whose product is missing for the same
        ' Cd_PessoaUsuaria.
        SQL.AppendLine("         INNER JOIN Produto On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        SQL.AppendLine("                               AND ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        SQL.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("         And No_Entrada =@NoEntrada")
        SQL.AppendLine("ORDER BY No_Item")

        Return SQL.ToString

    End Function

    Friend Shared Function AtualizarPrecoFinalNoBancoSql(ByVal CdPessoaUsuaria As Integer _
                                                         , ByVal NoEntrada As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update ItemNotaEntrada")
        ' The final unit price is (total + IPI + ICMS ST − qty × overall discount share + qty ×
        ' overall surcharge share − item discount − total × discount rate / 100 + expenses) / qty.
        ' For example, with total 100, IPI 10, ST 5, qty 10, discount share 0.5, surcharge share
        ' 0.2, item discount 3, rate 2 and expenses 4: (100 + 10 + 5 − 5 + 2 − 3 − 2 + 4) / 10 =
        ' 11.1.
        SQL.AppendLine("SET    Vl_UnitFinal = (Vl_TotalItem + Vl_IpiItem + Vl_IcmsStItem - (Qt_UnidadeItem * Vl_RateioDescontoGeral) +")
        SQL.AppendLine("                 (Qt_UnidadeItem * Vl_RateioAcrescimoGeral) - Vl_DescontoItem - (Vl_TotalItem * Tx_DescontoItem / 100) + Vl_Despesas) / Qt_UnidadeItem")
        SQL.AppendLine("FROM ItemNotaEntrada")
        SQL.AppendLine("WHERE ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("               And ItemNotaEntrada.No_Entrada = @NoEntrada")
        ' Repeats the whole formula so that only rows whose stored value differs are written. Any
        ' change to the formula in SET must also be made here, or rows will be skipped or
        ' rewritten each time.
        SQL.AppendLine("              And Vl_UnitFinal <> (Vl_TotalItem + Vl_IpiItem + Vl_IcmsStItem - (Qt_UnidadeItem * Vl_RateioDescontoGeral) +")
        SQL.AppendLine("                                   (Qt_UnidadeItem * Vl_RateioAcrescimoGeral) - Vl_DescontoItem - (Vl_TotalItem * Tx_DescontoItem / 100) + Vl_Despesas) / Qt_UnidadeItem")

        ' Updates Kardex through a join on Cd_PessoaUsuaria and Cd_Kardex, so items with a NULL
        ' Cd_Kardex never match and keep their Kardex prices untouched.
        SQL.AppendLine("Update Kardex")
        ' The operation codes 20 and 32 are appended as numeric literals. AppendLine inserts a
        ' line break in the middle of the CASE expression, which SQL treats as whitespace. For
        ' those two codes the Kardex unit price becomes 0, and for every other code it becomes the
        ' item's new Vl_UnitFinal.
        SQL.AppendLine("SET    Vl_Unitario = (Case When Cd_Operacao = ").AppendLine(CStr(20)).Append(" Or Cd_Operacao = ").Append(32).Append(" Then 0")
        SQL.AppendLine("                      Else ItemNotaEntrada.Vl_UnitFinal")
        SQL.AppendLine("                      End)")
        SQL.AppendLine("FROM ItemNotaEntrada")
        SQL.AppendLine("INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                     And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        SQL.AppendLine("WHERE ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("                     And ItemNotaEntrada.No_Entrada = @NoEntrada")
        ' Repeats the same CASE as the SET clause, so only Kardex rows whose price would change
        ' are updated; both copies must stay identical.
        SQL.AppendLine("      And Kardex.Vl_Unitario <> (Case When Cd_Operacao = ").Append(20).Append(" Or Cd_Operacao = ").Append(32).Append(" Then 0")
        SQL.AppendLine("                                 Else ItemNotaEntrada.Vl_UnitFinal")
        SQL.AppendLine("                                 End)")

        ' Runs last so the checksum covers the Vl_Unitario just written. The WHERE condition again
        ' touches only the rows whose stored checksum differs from the recomputed one.
        SQL.AppendLine("Update Kardex")
        ' The first argument to BINARY_CHECKSUM is a fixed string literal, followed by five Kardex
        ' columns. The same literal and column list appear in the matching WHERE condition and
        ' must stay in step with it.
        SQL.AppendLine("SET    No_ChecksumPAF = BINARY_CHECKSUM('na67ca',Kardex.Cd_Kardex,Kardex.Dt_Movimento,Kardex.Qt_Unidade,Kardex.Vl_Unitario,Kardex.Cd_Produto)")
        SQL.AppendLine("FROM ItemNotaEntrada")
        SQL.AppendLine("INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        SQL.AppendLine("WHERE ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = @NoEntrada")
        SQL.AppendLine("And Kardex.No_ChecksumPAF <> BINARY_CHECKSUM('na67ca',Kardex.Cd_Kardex,Kardex.Dt_Movimento,Kardex.Qt_Unidade,Kardex.Vl_Unitario,Kardex.Cd_Produto)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds an UPDATE that stores a checksum for one item in No_CheckSumPAF, matched on the full
    ''' key with underscored parameter names. It should run after any write to the listed columns;
    ''' otherwise the validation query will report a difference for that row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update ItemNotaEntrada")
        ' The checksum covers a fixed string literal and a subset of columns. No_CstPisCofins,
        ' No_NaturezaReceita, the FCP and rate-difference columns, the registro-entrada columns,
        ' Vl_DespesaTotal and the key columns are not included, so changes to those columns are
        ' not detected. This list must match _selectValidarCheckSumDeRegistroPAFSQL exactly, in
        ' the same order.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Cfop")
        SQL.AppendLine("      ,Cd_CfopItem")
        SQL.AppendLine("      ,Cd_Kardex")
        SQL.AppendLine("      ,Cd_Operacao")
        SQL.AppendLine("      ,Cd_ProdutoItem")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_SitTributaria")
        SQL.AppendLine("      ,Qt_UnidadeItem")
        SQL.AppendLine("      ,Tx_DescontoItem")
        SQL.AppendLine("      ,Tx_Icms")
        SQL.AppendLine("      ,Tx_IPI")
        SQL.AppendLine("      ,Vl_BaseCalculoIcms")
        SQL.AppendLine("      ,Vl_BaseCalculoIcmsSt")
        SQL.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        SQL.AppendLine("      ,Vl_BCCofins")
        SQL.AppendLine("      ,Vl_BCPis")
        SQL.AppendLine("      ,Vl_CredIcms")
        SQL.AppendLine("      ,Vl_DescontoItem")
        SQL.AppendLine("      ,Vl_Despesas")
        SQL.AppendLine("      ,Vl_Frete")
        SQL.AppendLine("      ,Vl_IcmsStAnterior")
        SQL.AppendLine("      ,Vl_IcmsSTItem")
        SQL.AppendLine("      ,Vl_IpiItem")
        SQL.AppendLine("      ,Vl_RateioAcrescimoGeral")
        SQL.AppendLine("      ,Vl_RateioDescontoGeral")
        SQL.AppendLine("      ,Vl_TotalItem")
        SQL.AppendLine("      ,Vl_UnitFinal")
        SQL.AppendLine("      ,Vl_UnitNota)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @No_Entrada")
        SQL.AppendLine("       And No_Item = @No_Item")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds an UPDATE that stores the current ItemNotaEntrada row count, over all values of
    ''' Cd_PessoaUsuaria, in CheckSumTabela under the fixed table name. It needs no parameters, and
    ''' it changes nothing if that CheckSumTabela row does not exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) never returns NULL, so the stored value is the row count as is, for example
        ' 120.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ItemNotaEntrada)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ItemNotaEntrada'")


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count: 0 means they agree. For example, if 121
    ''' rows exist and 120 are stored, the result is 1. If no CheckSumTabela row exists, the
    ''' subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        ' This subtraction is meaningful only after _selectUpDateCheckSumDeTabelaPAFSQL has stored
        ' a count; each insert or delete changes the difference by one until the stored count is
        ' refreshed.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ItemNotaEntrada') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ItemNotaEntrada")


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the stored per-row checksum minus a freshly computed one for the key, so 0 means the
    ''' listed columns match their state at the last _selectUpDateCheckSumDeRegistroPAFSQL call. Any
    ''' nonzero value means one of them changed. If the item does not exist, no row is returned.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        ' The literal and the column order must be identical to those in
        ' _selectUpDateCheckSumDeRegistroPAFSQL; BINARY_CHECKSUM depends on argument order, so a
        ' reordered list gives a nonzero difference even when no data changed.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Cfop")
        SQL.AppendLine("      ,Cd_CfopItem")
        SQL.AppendLine("      ,Cd_Kardex")
        SQL.AppendLine("      ,Cd_Operacao")
        SQL.AppendLine("      ,Cd_ProdutoItem")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_SitTributaria")
        SQL.AppendLine("      ,Qt_UnidadeItem")
        SQL.AppendLine("      ,Tx_DescontoItem")
        SQL.AppendLine("      ,Tx_Icms")
        SQL.AppendLine("      ,Tx_IPI")
        SQL.AppendLine("      ,Vl_BaseCalculoIcms")
        SQL.AppendLine("      ,Vl_BaseCalculoIcmsSt")
        SQL.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        SQL.AppendLine("      ,Vl_BCCofins")
        SQL.AppendLine("      ,Vl_BCPis")
        SQL.AppendLine("      ,Vl_CredIcms")
        SQL.AppendLine("      ,Vl_DescontoItem")
        SQL.AppendLine("      ,Vl_Despesas")
        SQL.AppendLine("      ,Vl_Frete")
        SQL.AppendLine("      ,Vl_IcmsStAnterior")
        SQL.AppendLine("      ,Vl_IcmsSTItem")
        SQL.AppendLine("      ,Vl_IpiItem")
        SQL.AppendLine("      ,Vl_RateioAcrescimoGeral")
        SQL.AppendLine("      ,Vl_RateioDescontoGeral")
        SQL.AppendLine("      ,Vl_TotalItem")
        SQL.AppendLine("      ,Vl_UnitFinal")
        SQL.AppendLine("      ,Vl_UnitNota)")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @No_Entrada")
        SQL.AppendLine("       And No_Item = @No_Item")

        Return SQL.ToString

    End Function

    Friend Shared Function _obterNoItemNotaEntradaSQl() As String

        Dim SQL As New System.Text.StringBuilder()

        ' Returns the highest existing number plus one, so gaps are not reused: items 1, 2 and 5
        ' give 6. An entry with no items gives IsNull(NULL, 0) + 1 = 1. Two callers reading this
        ' before either inserts would get the same number.
        SQL.AppendLine("Select IsNull(Max(No_Item), 0) + 1")
        SQL.AppendLine("From   ItemNotaEntrada")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And No_Entrada =@NoEntrada")

        Return SQL.ToString
    End Function

    Friend Shared Function _itemNotaEntradaSemKardexSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ItemNotaEntrada.*, ")
        SQL.AppendLine("       NotaEntrada.Dt_Emissao, ")
        SQL.AppendLine("       NotaEntrada.Dt_Entrega, ")
        SQL.AppendLine("       NotaEntrada.No_Nota ")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN NotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        ' Only items whose Cd_Kardex is NULL qualify; once a Kardex code is stored, the item drops
        ' out of this list.
        SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_Kardex Is Null")
        SQL.AppendLine("       And NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' BETWEEN includes both ends, and the upper end is yesterday's date on the database
        ' server, so notes issued today are never returned. If @DtFechamento is later than
        ' yesterday, no rows come back.
        SQL.AppendLine("       And NotaEntrada.Dt_Emissao Between @DtFechamento And DateAdd(Day,-1,Convert(Date,Getdate()))")
        ' Only operation codes 10 and 20 are returned; items under every other code are left out
        ' even when they have no Kardex link.
        SQL.AppendLine("       And ItemNotaEntrada.Cd_Operacao In (10,20)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a query listing the product codes of an entry's items whose product has a nonzero
    ''' Fl_VendBomba. The caller can test whether any row comes back; a product appearing on several
    ''' items is listed once per item.
    ''' </summary>
    Friend Shared Function _notaEntradaTemCombustivelSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Select ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("From   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        ' This line begins with a tab character; SQL treats it as whitespace.
        SQL.AppendLine(vbTab & "              And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And  No_Entrada = @NoEntrada")
        SQL.AppendLine("        And Produto.Fl_VendBomba <> 0")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a query that totals item quantity per product for the entry, limited to products with
    ''' a nonzero Fl_VendBomba and items already linked to Kardex. For example, two items of product
    ''' 7 with quantities 100 and 50 come back as one row with Soma_QtUnidadeItem 150.
    ''' </summary>
    Friend Shared Function _itensAgrupadoPorCombustivelSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT Cd_ProdutoItem,")
        SQL.AppendLine("       Sum(Qt_UnidadeItem) As Soma_QtUnidadeItem")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        SQL.AppendLine("       And Produto.Fl_VendBomba <> 0 ")
        ' Items without a Kardex link are left out of the totals, so their quantities do not count
        ' until a Kardex code is stored.
        SQL.AppendLine("         And ItemNotaEntrada.Cd_Kardex IS NOT NULL")
        SQL.AppendLine("GROUP BY Cd_ProdutoItem")
        SQL.AppendLine("ORDER BY Cd_ProdutoItem")

        Return SQL.ToString

    End Function

    Friend Shared Function _itensSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("UPDATE   ItemNotaEntrada")
        SQL.AppendLine("SET      Vl_UnitNota = Vl_TotalItem / Qt_UnidadeItem")
        SQL.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And No_Entrada = @NoEntrada")
        ' Items with a zero or negative quantity are skipped, so the division never sees a zero
        ' divisor, and those items keep their stored Vl_UnitNota.
        SQL.AppendLine("         And Qt_UnidadeItem > 0")
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ItemNotaEntrada.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Cfop,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_CfopItem,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Kardex,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_Operacao,")
        SQL.AppendLine("       ItemNotaEntrada.Cd_ProdutoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Ic_Sincronizado,")
        SQL.AppendLine("       ItemNotaEntrada.No_CstPisCofins,")
        SQL.AppendLine("       ItemNotaEntrada.No_Entrada,")
        SQL.AppendLine("       ItemNotaEntrada.No_Item,")
        SQL.AppendLine("       ItemNotaEntrada.No_NaturezaReceita,")
        SQL.AppendLine("       ItemNotaEntrada.No_SitTributaria,")
        SQL.AppendLine("       ItemNotaEntrada.Qt_UnidadeItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_Icms,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_IPI,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsSt,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCCofins,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCPis,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_CredIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DescontoItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Despesas,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_DespesaTotal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_Frete,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsStAnterior,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IcmsSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IpiItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_IsentasOuNaoTributadaRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasRegistroEntrada,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioAcrescimoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_RateioDescontoGeral,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_TotalItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitFinal,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitNota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BCFCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_FCPSTItem,")
        SQL.AppendLine("       ItemNotaEntrada.Tx_DiferencaAliquotaIcms,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_OutrasDiferencaAliquota,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS,")
        ' This CASE matches the one in SelectItemNotaEntradaVlUnitNotaSql: codes not listed, such
        ' as 0 and 12, give NULL.
        SQL.AppendLine("         Case When ItemNotaEntrada.Cd_Operacao = 10 Then 'COMPRA P/REVENDA'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 40 Then 'COMPRA P/CONSUMO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 20 Then 'BONIFICACAO DOACAO OU BRINDE'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 32 Then 'MERC.P/DEMONSTRAÇÃO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 90 Then 'MATERIAL P/ PROMOCAO VENDA'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 50 Then 'TROCA DE MERCADORIA(SEM NF DEV.ANT.)'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 93 Then 'RETORNO DE REMESSA CONSERTO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 41 Then 'COMPRA DE ATIVO IMOBILIZADO'")
        SQL.AppendLine("              When ItemNotaEntrada.Cd_Operacao = 21 Then 'REMESSA DE BEM POR COMODATO'")
        SQL.AppendLine("         End As Ds_Operacao,")
        SQL.AppendLine("         Produto.Nm_Produto As Nm_ProdutoItem,")
        SQL.AppendLine("         Produto.Fl_VendBomba,")
        SQL.AppendLine("         Produto.Ds_ClassificacaoFiscal")
        SQL.AppendLine("FROM     ItemNotaEntrada")
        SQL.AppendLine("         INNER JOIN Produto On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        SQL.AppendLine("                               AND ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        SQL.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And No_Entrada = @NoEntrada")
        SQL.AppendLine("ORDER BY No_Item")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a count of an entry's items with a nonzero Vl_Frete. The result is 0 when none exist,
    ''' so any positive value means at least one item carries freight.
    ''' </summary>
    Friend Shared Function _existeRateioFreteCRTCNosItensSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT IsNull(Count(*),0) As Qt_Registros")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        SQL.AppendLine("       And ItemNotaEntrada.Vl_Frete <> 0")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function


    ''' <summary>
    ''' Builds a query returning the entry's highest item number and its number of items in a single
    ''' row. When numbering runs 1..n without gaps, the two values are equal; for example, items 1,
    ''' 2, 3 and 5 give a maximum of 5 and a count of 4.
    ''' </summary>
    Friend Shared Function _quantidadeItemENumeroItemSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        ' With no matching items, the aggregate still returns one row: IsNull turns the missing
        ' maximum into 0, and Count gives 0.
        SQL.AppendLine("SELECT   IsNull(Max(ItemNotaEntrada.No_Item),0) As No_ItemMaximo,")
        SQL.AppendLine("         Count(ItemNotaEntrada.No_Item) As Qt_Item")
        ' The inner join on NotaEntrada means items whose entry header is missing are not counted.
        SQL.AppendLine("FROM     NotaEntrada")
        SQL.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        SQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And ItemNotaEntrada.No_Entrada = @NoEntrada")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a query listing each item number of the entry next to the number it would have in a
    ''' gap-free 1..n sequence, together with its product code. Rows where No_Item and No_ItemNovo
    ''' differ are the ones to renumber with _corrigirNumeroDoItemSQL.
    ''' </summary>
    Friend Shared Function _consultarNotaComItemForaDaSequenciaSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT   ItemNotaEntrada.No_Item,")
        ' ROW_NUMBER orders by the current item number, so relative order is kept: items 1, 2, 4
        ' and 7 become 1, 2, 3 and 4. Since each new number is less than or equal to the old one,
        ' applying the changes in ascending No_Item order never targets a number another item
        ' still holds.
        SQL.AppendLine("         ROW_NUMBER() OVER(ORDER BY ItemNotaEntrada.No_Item) As No_ItemNovo,")
        SQL.AppendLine("         ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("FROM     NotaEntrada")
        SQL.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        SQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
        SQL.AppendLine("ORDER BY ItemNotaEntrada.No_Item")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    Friend Shared Function _corrigirNumeroDoItemSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        ' Only No_Item changes; a stored No_CheckSumPAF does not include No_Item, so this rename
        ' alone leaves the per-row checksum valid.
        SQL.AppendLine("Update ItemNotaEntrada")
        SQL.AppendLine("Set    No_Item = @NoItemNovo")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @NoEntrada")
        SQL.AppendLine("       And No_Item = @NoItem")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds a query for the largest and smallest Cd_CfopItem among the entry's items. Equal
    ''' values mean every counted item shares one value; when no item qualifies, both columns are
    ''' NULL.
    ''' </summary>
    Friend Shared Function _maximoCfopSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT Max(Cd_CfopItem) As Cd_MaximoCfop,")
        SQL.AppendLine("       Min(Cd_CfopItem) As Cd_MinimoCfop")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        ' ISNUMERIC excludes values that SQL Server does not consider numeric, so those items take
        ' no part in the maximum and minimum.
        SQL.AppendLine("       And ISNUMERIC(Cd_CfopItem) <> 0")

        Return SQL.ToString

    End Function

End Class
