' Produces T-SQL command text for ItemNotaSaida and the tables joined to it: item lists with tax
' values computed in the query, inserts, updates and deletes of single items, batches that act on
' a whole note, and PAF checksum upkeep. Each Shared function fills a new StringBuilder with
' AppendLine and returns its text, and nothing is kept between calls. Some texts depend on each
' other. The record and table checksum updates have to run after item changes for the validation
' selects to return zero. The next-number select gives a value the insert can bind as @No_Item.
' The renumbering batch closes the gaps that the deletes leave.
Imports System.Text

''' <summary>
''' Builds SQL text for ItemNotaSaida and its related tables. It only returns strings and runs
''' nothing. The caller binds values under the parameter names written in each text; only
''' _obterItensDeNfceSQL writes caller-supplied values into the text itself.
''' </summary>
Class ItemNotaSaidaDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim ComandoSQL As New StringBuilder()

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Returns items joined with their note, company and product. The inner joins drop any item whose
  ''' NotaSaida, EmpresaUsuaria or Produto row is missing.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                             Optional ByVal CdTipoNF As Byte = 0, _
                                             Optional ByVal NoItem As Int32 = 0, _
                                             Optional ByVal NoNota As Int32 = 0, _
                                             Optional ByVal CdProduto As Int32 = 0, _
                                             Optional ByVal CdAbastecimento As Int32 = 0) As String


    ' The select list has four parts: the item's own columns, the note's columns, the product's
    ' columns, and the values computed in SQL from the item, company and tax-group rows.
    ' No_CheckSum comes last. A caller that reads by position has to follow this order, which
    ' differs from _obterSQLSelect and _existeSQLSelect.
    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Item,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CfopItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CompCFOP,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Kardex,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ic_Sincronizado,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_ChecksumPAF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_CstPisCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NaturezaReceita,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_AcrescimoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCPis,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_DescontoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_OutrasDespesasItem,")
    ' Unit prices come back with four decimals. A value of one million or more overflows
    ' Decimal(10,4) and fails the query.
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitTabela) As Vl_UnitTabela,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitVenda) As Vl_UnitVenda,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaFederal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaEstadual,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaMunicipal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ds_Observacao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_Comissao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNFFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NotaFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_FederalSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_EstadualSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_FonteIncidenciaImposto,")
    ' Decimal(10,2) rounds to cents and holds at most 99,999,999.99. A larger product of quantity
    ' and price makes the whole query fail with an arithmetic overflow.
    ComandoSQL.AppendLine("       Convert(Decimal(10,2),ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda) As Vl_TotalItem,")
    ' These note columns come through the inner join on the full note key below, so every item row
    ' repeats its note's issue date, delivery flags, freight and call code. Items of one note all
    ' carry the same values here.
    ComandoSQL.AppendLine("       NotaSaida.Ic_FazerEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_ParaViagem,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Vencimento,")
    ComandoSQL.AppendLine("       NotaSaida.Hr_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Frete,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Entrega,")
    ComandoSQL.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
    ' Product columns are repeated on each item. Because Produto is inner joined, Nm_Produto and
    ' Cd_Unidade are never null because of a missing product row; such items are left out of the
    ' result instead.
    ComandoSQL.AppendLine("       Produto.Nm_Produto,")
    ComandoSQL.AppendLine("       Produto.Cd_Unidade,")
    ComandoSQL.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
    ComandoSQL.AppendLine("       Produto.No_Tipo,")
    ComandoSQL.AppendLine("       Produto.Cd_GrupoProdutoTef,")
    ' No_CstSaida is returned raw, so a caller can tell a product with no tax group (null here)
    ' from one whose CST is outside 1, 2 and 3 (a value here). Both cases give zero in the PIS and
    ' COFINS columns that follow.
    ComandoSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
    ' PIS and COFINS are computed only for output CST 1, 2 or 3. A product with no
    ' GrupoTributacaoPIS row gets a null CST from the LEFT JOIN and falls to 0. The base is
    ' rounded to cents first and the tax is rounded again. Example: 2.5 × 3.999 = 9.9975 gives a
    ' base of 10.00, and at a rate of 1.65, 10.00 × 0.0165 = 0.165 gives 0.17.
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoPIS,")
    ' The rate comes from EmpresaUsuaria, not from the product or its tax group. Every product of
    ' one company whose CST is 1, 2 or 3 gets the same Tx_Pis percentage, and every other product
    ' gets 0.
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  EmpresaUsuaria.Tx_Pis Else 0 End As Tx_AliquotaPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Pis / 100),2) Else 0 End As Vl_PIS,")
    ' The COFINS columns use the same CST test and the same rounded base expression as the PIS
    ' columns, so Vl_BaseCalculoPIS and Vl_BaseCalculoCofins are always equal in a row. Only the
    ' rate, and so the tax value, differs between the two.
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then EmpresaUsuaria.Tx_Cofins Else 0 End As Tx_AliquotaCofins,")
    ' COFINS follows the same two roundings as PIS. Example: the base of 10.00 from the PIS
    ' example at a Tx_Cofins of 7.6 gives 10.00 × 0.076 = 0.76. A change to either formula should
    ' be made in all four copies of these columns, in _consultarSQLSelect, both
    ' _consultaVendaPendenteSQL overloads and _obterSQLSelect.
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Cofins / 100),2) Else 0 End As Vl_Cofins,")
    ' NaturezaProduto is left joined, so Ic_DestacarIcmsST is null when the product's Cd_Natureza
    ' matches no row, including when Cd_Natureza itself is null.
    ComandoSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    ' BINARY_CHECKSUM(*) covers every column of every joined table. A change to the note, company,
    ' product, tax group or nature row therefore changes it, as well as a change to the item.
    ' _obterNoCheckSumSQLSelect and _obterSQLSelect use the same joins. Their values stay
    ' comparable only while the three join lists are kept alike.
    ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ' The note is matched on all three key columns, so items that share a note number under
    ' another Cd_TipoNF or another company are never joined to this note.
    ComandoSQL.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine(" 		                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("							And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    ' EmpresaUsuaria is matched by Cd_PessoaUsuaria alone and supplies Tx_Pis and Tx_Cofins for
    ' the computed columns above. A second company row with the same code would repeat each item.
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ' Product codes are scoped by company: the join uses Cd_PessoaUsuaria as well as Cd_Produto,
    ' so the same Cd_Produto under two companies names two different products.
    ComandoSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ' GrupoTributacaoPIS is joined by its own code only, without Cd_PessoaUsuaria, so tax groups
    ' are shared by every company. A group code on a product that has no GrupoTributacaoPIS row
    ' gives a null CST, as if the product had no group.
    ComandoSQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    ' NaturezaProduto is also joined by its code alone, so natures are shared across companies in
    ' the same way as the tax groups.
    ComandoSQL.AppendLine("       LEFT JOIN NaturezaProduto On Produto.Cd_Natureza = NaturezaProduto.Cd_Natureza")

    ' Each filter is added only when its argument is not zero (Nothing for Int32 and Byte), so
    ' zero cannot be searched for. With every argument zero, no WHERE is written and rows of every
    ' Cd_PessoaUsuaria are returned. The caller binds parameters under the names written here,
    ' without underscores, unlike the insert, update and delete texts.
    Dim JaTemWhere As Boolean

    ' Comparing an Int32 with Nothing compares it with 0, so this test reads as CdPessoaUsuaria <>
    ' 0. A negative code is still written into the filter.
    If (Not CdPessoaUsuaria = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    ' CdTipoNF is a Byte, so a filtered note type lies in 1..255. A caller holding a wider value
    ' has to convert it before the call.
    If (Not CdTipoNF = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_TipoNF=@CdTipoNF")
    End If


    ' NoItem without NoNota matches that item number in every note that passes the other filters.
    ' Example: NoItem 2 with only CdPessoaUsuaria set returns the second item of each of the
    ' company's notes.
    If (Not NoItem = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Item=@NoItem")
    End If


    ' NoNota without CdTipoNF matches notes of that number under every note type, because the note
    ' key includes Cd_TipoNF.
    If (Not NoNota = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Nota=@NoNota")
    End If


    ' A product can appear on several items of one note, so a product filter combined with a note
    ' can return more than one row.
    If (Not CdProduto = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_Produto =@CdProduto")
    End If


    ' Finds the items that point to one Cd_Abastecimento. Items with a null Cd_Abastecimento are
    ' never returned by this filter, because the equality is unknown for null.
    If (Not CdAbastecimento = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_Abastecimento =@CdAbastecimento")
    End If


    ' No ORDER BY is written, so rows come back in whatever order the server chooses. A caller
    ' that needs items in No_Item order has to sort them itself.
    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Lists the items of this computer's open sales. Only notes of the bound company, type, computer
  ''' serial and computer name are read. A note with no items does not appear, because ItemNotaSaida
  ''' is inner joined; _consultaVendaPendenteSemItemSQL returns those. The optional arguments
  ''' default to Nothing, which is 0 for Int32, and each one only narrows the list.
  ''' </summary>
  Friend Shared Function _consultaVendaPendenteSQL(Optional ByVal CdCaixa As Int32 = Nothing, _
                                                   Optional ByVal NoItem As Int32 = Nothing, _
                                                   Optional ByVal NoNota As Int32 = Nothing) As String

    Dim ComandoSQL As New StringBuilder()

    ' The select list starts with note columns and adds Cd_Pessoa, Cd_Veiculo, No_Km,
    ' Cd_TipoVenda, No_AndamentoVenda, Cd_Caixa and Id_Empenho, which the item selects keyed on
    ' ItemNotaSaida do not return. The item, product and computed tax columns then follow as in
    ' _consultarSQLSelect.
    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Pessoa,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Veiculo,")
    ComandoSQL.AppendLine("       NotaSaida.No_Km,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_TipoVenda,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoVenda,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Caixa,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Vencimento,")
    ComandoSQL.AppendLine("       NotaSaida.Hr_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_FazerEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_ParaViagem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Item,")
    ComandoSQL.AppendLine("       NotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Frete,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Entrega,")
    ComandoSQL.AppendLine("       NotaSaida.Id_Empenho,")
    ComandoSQL.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CfopItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CompCFOP,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Kardex,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ic_Sincronizado,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_ChecksumPAF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_CstPisCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NaturezaReceita,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_AcrescimoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCPis,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_DescontoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_OutrasDespesasItem,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitTabela) As Vl_UnitTabela,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitVenda) As Vl_UnitVenda,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaFederal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaEstadual,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaMunicipal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ds_Observacao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_Comissao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNFFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NotaFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_FederalSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_EstadualSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_FonteIncidenciaImposto,")
    ' The line total is computed from the stored quantity and price, not from the four-decimal
    ' price returned above, so it can differ from Qt_Unidade × Vl_UnitVenda worked out by the
    ' caller on the returned values.
    ComandoSQL.AppendLine("       Convert(Decimal(10,2),ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda) As Vl_TotalItem,")
    ComandoSQL.AppendLine("       Produto.Nm_Produto,")
    ComandoSQL.AppendLine("       Produto.Cd_Unidade,")
    ComandoSQL.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
    ComandoSQL.AppendLine("       Produto.No_Tipo,")
    ComandoSQL.AppendLine("       Produto.Cd_GrupoProdutoTef,")
    ComandoSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  EmpresaUsuaria.Tx_Pis Else 0 End As Tx_AliquotaPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Pis / 100),2) Else 0 End As Vl_PIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then EmpresaUsuaria.Tx_Cofins Else 0 End As Tx_AliquotaCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Cofins / 100),2) Else 0 End As Vl_Cofins,")
    ComandoSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ' NotaSaida drives this query and the items are inner joined, so each row is one item of one
    ' open note, and a note with three items gives three rows that repeat the note's columns.
    ComandoSQL.AppendLine("FROM   NotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ComandoSQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    ComandoSQL.AppendLine("       LEFT JOIN NaturezaProduto On Produto.Cd_Natureza = NaturezaProduto.Cd_Natureza")
    ' These four parameters appear in the text whatever optional arguments are passed, so the
    ' caller always has to bind @CdPessoaUsuaria, @CdTipoNF, @DsSerieComputador and @NmComputador.
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF =@CdTipoNF")
    ComandoSQL.AppendLine("       And NotaSaida.Ds_SerieComputador =@DsSerieComputador")
    ComandoSQL.AppendLine("       And NotaSaida.Nm_Computador =@NmComputador")
    ' AppendLine ends the line after '=', and Append then writes the literal at the start of the
    ' next line. The following fragment is glued onto that literal, so each fragment must keep its
    ' leading spaces.
    ComandoSQL.AppendLine("       And (NotaSaida.No_AndamentoVenda =").Append(0)
    ComandoSQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(1)
    ComandoSQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(2).Append(")")
    ' Only notes with No_StatusNFe 0 are listed here. The overload that takes only NoNota selects
    ' No_StatusNFe 4 and No_AndamentoVenda 1 instead.
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe = ").Append(0)
    ' Ds_XML is written without a table name. It resolves to whichever joined table has that
    ' column, and the query fails as ambiguous if two of them do.
    ComandoSQL.AppendLine("       And Ds_XML Is NULL")

    ' Starts as True because the fixed WHERE above is always present, so the optional filters are
    ' only ever appended with And.
    Dim JaTemWhere As Boolean = True


    ' NoNota 0, or an omitted NoNota, lists every open note of the computer. A nonzero value adds
    ' the @NoNota filter, which the caller then has to bind.
    If (Not NoNota = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Nota=@NoNota")
    End If


    If (Not NoItem = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Item=@NoItem")
    End If

    ' CdCaixa restricts the list to notes of one cash register. With 0 the notes of every register
    ' on this computer are returned.
    If (Not CdCaixa = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("NotaSaida.Cd_Caixa=@CdCaixa")
    End If

    ' Ordering by note keeps the items of each note together, but within a note the rows are not
    ' ordered by No_Item.
    ComandoSQL.AppendLine("Order By NotaSaida.No_Nota")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Uses the same note criteria as _consultaVendaPendenteSQL but reads NotaSaida alone. Open notes
  ''' that have no items yet are returned too.
  ''' </summary>
  Friend Shared Function _consultaVendaPendenteSemItemSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' Returns note columns only: no item, product or computed tax columns and no checksum. Each
    ' open note gives exactly one row, whether or not it has items.
    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       NotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Pessoa,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Veiculo,")
    ComandoSQL.AppendLine("       NotaSaida.No_Km,")
    ComandoSQL.AppendLine("       NotaSaida.Id_Empenho,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_TipoVenda,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Caixa,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_FazerEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_ParaViagem,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoVenda")
    ComandoSQL.AppendLine("FROM   NotaSaida")
    ' The caller binds the same four parameters as for the item version of the open-sale list.
    ' There are no optional filters here.
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF =@CdTipoNF")
    ComandoSQL.AppendLine("       And NotaSaida.Ds_SerieComputador =@DsSerieComputador")
    ComandoSQL.AppendLine("       And NotaSaida.Nm_Computador =@NmComputador")
    ComandoSQL.AppendLine("       And (NotaSaida.No_AndamentoVenda =").Append(0)
    ComandoSQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(1)
    ComandoSQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(2).Append(")")
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe = ").Append(0)
    ComandoSQL.AppendLine("       And Ds_XML Is NULL")
    ' No_Nota is unqualified, but NotaSaida is the only table in FROM, so it cannot be ambiguous.
    ComandoSQL.AppendLine("Order  By No_Nota")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Selects this computer's notes with No_AndamentoVenda 1, No_StatusNFe 4 and a stored XML. The
  ''' open-sale lists instead require Ds_XML to be null.
  ''' </summary>
  Friend Shared Function _consultaVendaPendenteSQL(ByVal NoNota As Int32) As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Pessoa,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Veiculo,")
    ComandoSQL.AppendLine("       NotaSaida.No_Km,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_TipoVenda,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoVenda,")
    ComandoSQL.AppendLine("       NotaSaida.Cd_Caixa,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Vencimento,")
    ComandoSQL.AppendLine("       NotaSaida.Hr_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_FazerEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_ParaViagem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Item,")
    ComandoSQL.AppendLine("       NotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Frete,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Entrega,")
    ComandoSQL.AppendLine("       NotaSaida.Id_Empenho,")
    ComandoSQL.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CfopItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CompCFOP,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Kardex,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ic_Sincronizado,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_ChecksumPAF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_CstPisCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NaturezaReceita,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_AcrescimoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCPis,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_DescontoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_OutrasDespesasItem,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitTabela) As Vl_UnitTabela,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitVenda) As Vl_UnitVenda,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaFederal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaEstadual,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaMunicipal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ds_Observacao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_Comissao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNFFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NotaFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_FederalSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_EstadualSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_FonteIncidenciaImposto,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,2),ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda) As Vl_TotalItem,")
    ComandoSQL.AppendLine("       Produto.Nm_Produto,")
    ComandoSQL.AppendLine("       Produto.Cd_Unidade,")
    ComandoSQL.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
    ComandoSQL.AppendLine("       Produto.No_Tipo,")
    ComandoSQL.AppendLine("       Produto.Cd_GrupoProdutoTef,")
    ComandoSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  EmpresaUsuaria.Tx_Pis Else 0 End As Tx_AliquotaPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Pis / 100),2) Else 0 End As Vl_PIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then EmpresaUsuaria.Tx_Cofins Else 0 End As Tx_AliquotaCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Cofins / 100),2) Else 0 End As Vl_Cofins,")
    ComandoSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ' The joins and computed columns are the same as in the open-sale item list; only the note
    ' criteria in the WHERE differ. Notes without items are not returned.
    ComandoSQL.AppendLine("FROM   NotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ComandoSQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    ComandoSQL.AppendLine("       LEFT JOIN NaturezaProduto On Produto.Cd_Natureza = NaturezaProduto.Cd_Natureza")
    ' The caller binds @CdPessoaUsuaria, @CdTipoNF, @DsSerieComputador and @NmComputador in every
    ' case, and @NoNota only when NoNota is greater than zero.
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF =@CdTipoNF")
    ' A zero or negative number leaves out the note filter and returns every such note of the
    ' computer.
    If (NoNota > 0) Then
      ComandoSQL.AppendLine("       And NotaSaida.No_Nota =@NoNota")
    End If
    ComandoSQL.AppendLine("       And NotaSaida.Ds_SerieComputador =@DsSerieComputador")
    ComandoSQL.AppendLine("       And NotaSaida.Nm_Computador =@NmComputador")
    ComandoSQL.AppendLine("       And NotaSaida.No_AndamentoVenda =").Append(1)
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe = ").Append(4)
    ComandoSQL.AppendLine("       And Ds_XML Is Not NULL")

    ' No ORDER BY is written, so the order of notes and items is left to the server.
    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Uses the same joins as _consultarSQLSelect, but converts unit prices to three decimals instead
  ''' of four, so 3.9995 comes back here as 4.000. Zero arguments are left out of the WHERE, and the
  ''' ByRef arguments are only read.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As String

    ' The select list has the same columns as _consultarSQLSelect with the note columns placed
    ' after Vl_TotalItem, so a caller that reads by position has to follow this order instead.
    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Item,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CfopItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CompCFOP,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Kardex,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ic_Sincronizado,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_ChecksumPAF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_CstPisCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NaturezaReceita,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_AcrescimoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCPis,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_DescontoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_OutrasDespesasItem,")
    ' Decimal(10,3) leaves seven integer digits, so prices up to 9,999,999.999 fit. A larger
    ' stored price overflows the conversion and fails the whole query.
    ComandoSQL.AppendLine("       Convert(Decimal(10,3),ItemNotaSaida.Vl_UnitTabela) As Vl_UnitTabela,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,3),ItemNotaSaida.Vl_UnitVenda) As Vl_UnitVenda,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaFederal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaEstadual,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaMunicipal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ds_Observacao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_Comissao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNFFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NotaFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_FederalSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_EstadualSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_FonteIncidenciaImposto,")
    ' The total still uses the stored price, not the three-decimal price returned above. Example:
    ' 100 × 0.0004 gives a total of 0.04, while the returned Vl_UnitVenda is 0.000, so multiplying
    ' the returned values gives 0.
    ComandoSQL.AppendLine("       Convert(Decimal(10,2),ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda) As Vl_TotalItem,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Dt_Vencimento,")
    ComandoSQL.AppendLine("       NotaSaida.Hr_Emissao,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_FazerEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.Ic_ParaViagem,")
    ComandoSQL.AppendLine("       NotaSaida.No_AndamentoEntrega,")
    ComandoSQL.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Frete,")
    ComandoSQL.AppendLine("       NotaSaida.Vl_Entrega,")
    ComandoSQL.AppendLine("       Produto.Nm_Produto,")
    ComandoSQL.AppendLine("       Produto.Cd_Unidade,")
    ComandoSQL.AppendLine("       Produto.Ds_ClassificacaoFiscal,")
    ComandoSQL.AppendLine("       Produto.No_Tipo,")
    ComandoSQL.AppendLine("       Produto.Cd_GrupoProdutoTef,")
    ComandoSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then  EmpresaUsuaria.Tx_Pis Else 0 End As Tx_AliquotaPIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPIS.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Pis / 100),2) Else 0 End As Vl_PIS,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then  Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) Else 0 End As Vl_BaseCalculoCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then EmpresaUsuaria.Tx_Cofins Else 0 End As Tx_AliquotaCofins,")
    ComandoSQL.AppendLine("       Case When GrupoTributacaoPis.No_CstSaida IN (1,2,3) Then Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (EmpresaUsuaria.Tx_Cofins / 100),2) Else 0 End As Vl_Cofins,")
    ComandoSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine(" 		                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("							And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ComandoSQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    ComandoSQL.AppendLine("       LEFT JOIN NaturezaProduto On Produto.Cd_Natureza = NaturezaProduto.Cd_Natureza")

    Dim JaTemWhere As Boolean

    If (Not CdPessoaUsuaria = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    If (Not CdTipoNF = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_TipoNF=@CdTipoNF")
    End If


    If (Not NoItem = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Item=@NoItem")
    End If


    ' To address one item, pass all four keys. With NoItem 0 the text returns every item of the
    ' note, and with NoNota 0 as well it returns items from every note of that type.
    If (Not NoNota = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Nota=@NoNota")
    End If


    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Reads ItemNotaSaida alone. Unlike _obterSQLSelect, it finds an item even when its note or
  ''' product row is missing, and it returns prices unconverted.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As String

    ' The column list is in a different order from the join selects and ends with
    ' Cd_FonteIncidenciaImposto, so code that reads by position has to follow this list.
    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CfopItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CompCFOP,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Kardex,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ic_Sincronizado,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_ChecksumPAF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_CstPisCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Item,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NaturezaReceita,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaEstadual,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaFederal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaMunicipal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_AcrescimoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCPis,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_DescontoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_OutrasDespesasItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_UnitTabela,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_UnitVenda,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ds_Observacao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_Comissao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNFFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NotaFaturamento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_FederalSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_EstadualSeProdutoNacional,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_FonteIncidenciaImposto")
    ' FROM names ItemNotaSaida alone. With all four arguments zero no WHERE is written and the
    ' text returns every item of every company.
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")

    Dim JaTemWhere As Boolean

    If (Not CdPessoaUsuaria = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    If (Not CdTipoNF = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_TipoNF=@CdTipoNF")
    End If


    If (Not NoItem = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Item=@NoItem")
    End If


    If (Not NoNota = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Nota=@NoNota")
    End If


    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Returns no row when the item or any inner-joined row is missing.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("SELECT ")
    ' A caller can compare this value with the No_CheckSum read earlier through _obterSQLSelect. A
    ' different value means some column of one of the joined rows changed between the two reads.
    ' An equal value does not prove that nothing changed, since different rows can give the same
    ' checksum.
    ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine(" 		                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("							And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ComandoSQL.AppendLine("       LEFT JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    ComandoSQL.AppendLine("       LEFT JOIN NaturezaProduto On Produto.Cd_Natureza = NaturezaProduto.Cd_Natureza")

    ' Zero arguments are skipped as in the other selects, so with NoItem 0 one checksum row comes
    ' back for each item of the note, not a single value.
    Dim JaTemWhere As Boolean

    If (Not CdPessoaUsuaria = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    If (Not CdTipoNF = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.Cd_TipoNF=@CdTipoNF")
    End If


    If (Not NoItem = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Item=@NoItem")
    End If


    If (Not NoNota = Nothing) Then
      If (Not JaTemWhere) Then
        ComandoSQL.AppendLine("WHERE    ")
        JaTemWhere = True
      Else
        ComandoSQL.AppendLine("         And ")
      End If
      ComandoSQL.AppendLine("ItemNotaSaida.No_Nota=@NoNota")
    End If


    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' The column list and the VALUES list must stay in the same order, and the parameters use the
  ''' underscore names. Adding a row changes the table count that
  ''' _selectUpDateCheckSumDeTabelaPAFSQL keeps.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    ' Nothing is computed here. No_Item has to be chosen before the insert, for example with
    ' _obterNoItemNotaSaidaSQl, and No_ChecksumPAF comes from the caller's parameter;
    ' _selectUpDateCheckSumDeRegistroPAFSQL can stamp it once the row exists.
    Dim ComandoSQL As New StringBuilder()

    ' The text lists 43 columns and 43 parameters. Each parameter is the column name with @ in
    ' front, so every one of the 43 has to be bound or the command fails.
    ComandoSQL.AppendLine("INSERT INTO ItemNotaSaida")
    ComandoSQL.AppendLine("           (Cd_Abastecimento")
    ComandoSQL.AppendLine("           ,Cd_CfopItem")
    ComandoSQL.AppendLine("           ,Cd_CompCFOP")
    ComandoSQL.AppendLine("           ,Cd_Kardex")
    ComandoSQL.AppendLine("           ,Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("           ,Cd_Produto")
    ComandoSQL.AppendLine("           ,Cd_TipoNF")
    ComandoSQL.AppendLine("           ,Ic_Sincronizado")
    ComandoSQL.AppendLine("           ,No_ChecksumPAF")
    ComandoSQL.AppendLine("           ,No_CstPisCofins")
    ComandoSQL.AppendLine("           ,No_Item")
    ComandoSQL.AppendLine("           ,No_NaturezaReceita")
    ComandoSQL.AppendLine("           ,No_Nota")
    ComandoSQL.AppendLine("           ,No_SitTributaria")
    ComandoSQL.AppendLine("           ,No_TribIcms")
    ComandoSQL.AppendLine("           ,Qt_Unidade")
    ComandoSQL.AppendLine("           ,Tx_AliquotaEstadual")
    ComandoSQL.AppendLine("           ,Tx_AliquotaFederal")
    ComandoSQL.AppendLine("           ,Tx_AliquotaMunicipal")
    ComandoSQL.AppendLine("           ,Tx_BaseCalculo")
    ComandoSQL.AppendLine("           ,Tx_Icms")
    ComandoSQL.AppendLine("           ,Tx_IPIItem")
    ComandoSQL.AppendLine("           ,Vl_AcrescimoItem")
    ComandoSQL.AppendLine("           ,Vl_BaseCalculoIcmsStAnterior")
    ComandoSQL.AppendLine("           ,Vl_BCCofins")
    ComandoSQL.AppendLine("           ,Vl_BCIcmsItem")
    ComandoSQL.AppendLine("           ,Vl_BCIcmsSTItem")
    ComandoSQL.AppendLine("           ,Vl_BCPis")
    ComandoSQL.AppendLine("           ,Vl_DescontoItem")
    ComandoSQL.AppendLine("           ,Vl_IcmsItem")
    ComandoSQL.AppendLine("           ,Vl_IcmsStAnterior")
    ComandoSQL.AppendLine("           ,Vl_IcmsSTItem")
    ComandoSQL.AppendLine("           ,Vl_IPIItem")
    ComandoSQL.AppendLine("           ,Vl_OutrasDespesasItem")
    ComandoSQL.AppendLine("           ,Vl_UnitTabela")
    ComandoSQL.AppendLine("           ,Vl_UnitVenda")
    ComandoSQL.AppendLine("           ,Ds_Observacao")
    ComandoSQL.AppendLine("           ,Vl_Comissao")
    ComandoSQL.AppendLine("           ,Cd_TipoNFFaturamento")
    ComandoSQL.AppendLine("           ,No_NotaFaturamento")
    ComandoSQL.AppendLine("           ,Vl_FederalSeProdutoNacional")
    ComandoSQL.AppendLine("           ,Vl_EstadualSeProdutoNacional")
    ComandoSQL.AppendLine("           ,Cd_FonteIncidenciaImposto)")
    ComandoSQL.AppendLine("VALUES")
    ComandoSQL.AppendLine("           (@Cd_Abastecimento")
    ComandoSQL.AppendLine("           ,@Cd_CfopItem")
    ComandoSQL.AppendLine("           ,@Cd_CompCFOP")
    ComandoSQL.AppendLine("           ,@Cd_Kardex")
    ComandoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("           ,@Cd_Produto")
    ComandoSQL.AppendLine("           ,@Cd_TipoNF")
    ComandoSQL.AppendLine("           ,@Ic_Sincronizado")
    ComandoSQL.AppendLine("           ,@No_ChecksumPAF")
    ComandoSQL.AppendLine("           ,@No_CstPisCofins")
    ComandoSQL.AppendLine("           ,@No_Item")
    ComandoSQL.AppendLine("           ,@No_NaturezaReceita")
    ComandoSQL.AppendLine("           ,@No_Nota")
    ComandoSQL.AppendLine("           ,@No_SitTributaria")
    ComandoSQL.AppendLine("           ,@No_TribIcms")
    ComandoSQL.AppendLine("           ,@Qt_Unidade")
    ComandoSQL.AppendLine("           ,@Tx_AliquotaEstadual")
    ComandoSQL.AppendLine("           ,@Tx_AliquotaFederal")
    ComandoSQL.AppendLine("           ,@Tx_AliquotaMunicipal")
    ComandoSQL.AppendLine("           ,@Tx_BaseCalculo")
    ComandoSQL.AppendLine("           ,@Tx_Icms")
    ComandoSQL.AppendLine("           ,@Tx_IPIItem")
    ComandoSQL.AppendLine("           ,@Vl_AcrescimoItem")
    ComandoSQL.AppendLine("           ,@Vl_BaseCalculoIcmsStAnterior")
    ComandoSQL.AppendLine("           ,@Vl_BCCofins")
    ComandoSQL.AppendLine("           ,@Vl_BCIcmsItem")
    ComandoSQL.AppendLine("           ,@Vl_BCIcmsSTItem")
    ComandoSQL.AppendLine("           ,@Vl_BCPis")
    ComandoSQL.AppendLine("           ,@Vl_DescontoItem")
    ComandoSQL.AppendLine("           ,@Vl_IcmsItem")
    ComandoSQL.AppendLine("           ,@Vl_IcmsStAnterior")
    ComandoSQL.AppendLine("           ,@Vl_IcmsSTItem")
    ComandoSQL.AppendLine("           ,@Vl_IPIItem")
    ComandoSQL.AppendLine("           ,@Vl_OutrasDespesasItem")
    ComandoSQL.AppendLine("           ,@Vl_UnitTabela")
    ComandoSQL.AppendLine("           ,@Vl_UnitVenda")
    ComandoSQL.AppendLine("           ,@Ds_Observacao")
    ComandoSQL.AppendLine("           ,@Vl_Comissao")
    ComandoSQL.AppendLine("           ,@Cd_TipoNFFaturamento")
    ComandoSQL.AppendLine("           ,@No_NotaFaturamento")
    ComandoSQL.AppendLine("           ,@Vl_FederalSeProdutoNacional")
    ComandoSQL.AppendLine("           ,@Vl_EstadualSeProdutoNacional")
    ComandoSQL.AppendLine("           ,@Cd_FonteIncidenciaImposto)")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Keyed on all four key columns, which are not in SET, so this text cannot move an item to
  ''' another note or number. No_ChecksumPAF is written from the caller's parameter, not recomputed
  ''' here.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    ' Every non-key column is overwritten, 39 in all. The caller therefore binds current values
    ' for all of them, not only the changed ones, and a field sent as null is stored as null.
    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("Update ItemNotaSaida")
    ComandoSQL.AppendLine("SET    Cd_Abastecimento = @Cd_Abastecimento")
    ComandoSQL.AppendLine("      ,Cd_CfopItem = @Cd_CfopItem")
    ComandoSQL.AppendLine("      ,Cd_CompCFOP = @Cd_CompCFOP")
    ComandoSQL.AppendLine("      ,Cd_Kardex = @Cd_Kardex")
    ComandoSQL.AppendLine("      ,Cd_Produto = @Cd_Produto")
    ComandoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    ComandoSQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
    ComandoSQL.AppendLine("      ,No_CstPisCofins = @No_CstPisCofins")
    ComandoSQL.AppendLine("      ,No_NaturezaReceita = @No_NaturezaReceita")
    ComandoSQL.AppendLine("      ,No_SitTributaria = @No_SitTributaria")
    ComandoSQL.AppendLine("      ,No_TribIcms = @No_TribIcms")
    ComandoSQL.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
    ComandoSQL.AppendLine("      ,Tx_AliquotaEstadual = @Tx_AliquotaEstadual")
    ComandoSQL.AppendLine("      ,Tx_AliquotaFederal = @Tx_AliquotaFederal")
    ComandoSQL.AppendLine("      ,Tx_AliquotaMunicipal = @Tx_AliquotaMunicipal")
    ComandoSQL.AppendLine("      ,Tx_BaseCalculo = @Tx_BaseCalculo")
    ComandoSQL.AppendLine("      ,Tx_Icms = @Tx_Icms")
    ComandoSQL.AppendLine("      ,Tx_IPIItem = @Tx_IPIItem")
    ComandoSQL.AppendLine("      ,Vl_AcrescimoItem = @Vl_AcrescimoItem")
    ComandoSQL.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior = @Vl_BaseCalculoIcmsStAnterior")
    ComandoSQL.AppendLine("      ,Vl_BCCofins = @Vl_BCCofins")
    ComandoSQL.AppendLine("      ,Vl_BCIcmsItem = @Vl_BCIcmsItem")
    ComandoSQL.AppendLine("      ,Vl_BCIcmsSTItem = @Vl_BCIcmsSTItem")
    ComandoSQL.AppendLine("      ,Vl_BCPis = @Vl_BCPis")
    ComandoSQL.AppendLine("      ,Vl_DescontoItem = @Vl_DescontoItem")
    ComandoSQL.AppendLine("      ,Vl_IcmsItem = @Vl_IcmsItem")
    ComandoSQL.AppendLine("      ,Vl_IcmsStAnterior = @Vl_IcmsStAnterior")
    ComandoSQL.AppendLine("      ,Vl_IcmsSTItem = @Vl_IcmsSTItem")
    ComandoSQL.AppendLine("      ,Vl_IPIItem = @Vl_IPIItem")
    ComandoSQL.AppendLine("      ,Vl_OutrasDespesasItem = @Vl_OutrasDespesasItem")
    ComandoSQL.AppendLine("      ,Vl_UnitTabela = @Vl_UnitTabela")
    ComandoSQL.AppendLine("      ,Vl_UnitVenda = @Vl_UnitVenda")
    ComandoSQL.AppendLine("      ,Ds_Observacao = @Ds_Observacao")
    ComandoSQL.AppendLine("      ,Vl_Comissao =@Vl_Comissao")
    ComandoSQL.AppendLine("      ,Cd_TipoNFFaturamento =@Cd_TipoNFFaturamento")
    ComandoSQL.AppendLine("      ,No_NotaFaturamento =@No_NotaFaturamento")
    ComandoSQL.AppendLine("      ,Vl_FederalSeProdutoNacional =@Vl_FederalSeProdutoNacional")
    ComandoSQL.AppendLine("      ,Vl_EstadualSeProdutoNacional =@Vl_EstadualSeProdutoNacional")
    ComandoSQL.AppendLine("      ,Cd_FonteIncidenciaImposto =@Cd_FonteIncidenciaImposto")
    ' If no row has this key, the statement updates nothing and raises no error; the caller sees
    ' zero rows affected.
    ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
    ComandoSQL.AppendLine("       And No_Item = @No_Item")
    ComandoSQL.AppendLine("       And No_Nota = @No_Nota")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Runs two statements. The item is deleted, then the whole note goes back to No_AndamentoVenda
  ''' 0, even if other items remain. The update runs even when no item matched. The remaining items
  ''' keep their numbers, with a gap where this one was.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim ComandoSQL As New StringBuilder()

    ' Both statements share the same four parameters, bound under the underscore names, so one set
    ' of bindings serves the delete and the note update.
    ComandoSQL.AppendLine("DELETE ")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
    ComandoSQL.AppendLine("       And No_Item = @No_Item")
    ComandoSQL.AppendLine("       And No_Nota = @No_Nota")
    ' The empty line only separates the two statements. They run in order as one batch when the
    ' text is executed as a single command.
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("UpDate NotaSaida")
    ComandoSQL.AppendLine("Set    No_AndamentoVenda = 0")
    ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
    ComandoSQL.AppendLine("       And No_Nota = @No_Nota")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Removes every item of the product in the note, not a single line, and leaves NotaSaida
  ''' unchanged, unlike _consultarSQLDelete. The resulting gaps in No_Item can be closed with
  ''' _ordernarItensDaItemNotaSaidaSQL.
  ''' </summary>
  Friend Shared Function _consultarDelete05SQL(ByVal CdPessoaUsuaria As Int32, _
                                                 ByVal CdTipoNF As Int32, _
                                                 ByVal NoNota As Int32, _
                                                 ByVal CdProduto As Int32) As String
    ' The parameters are named without underscores, unlike _consultarSQLDelete, so bindings made
    ' for one of the two delete texts do not fit the other.
    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("DELETE ")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("       And No_Nota = @NoNota")
    ComandoSQL.AppendLine("       And Cd_Produto = @CdProduto")
    ComandoSQL.AppendLine("")


    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Stores a per-row checksum over a literal plus the listed columns. The literal and the column
  ''' list must stay identical to those in _selectValidarCheckSumDeRegistroPAFSQL, or every row
  ''' reports a difference. Any statement that changes one of these columns, such as
  ''' _alterarPrecoDeVendaDoItemNotaSQL, leaves the stored value stale until this runs again for
  ''' that item.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    ' Columns left out of the checksum list, such as Vl_DescontoItem, Vl_UnitTabela, Ds_Observacao
    ' and Vl_Comissao, can change without making the stored value differ from a fresh one.
    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("Update ItemNotaSaida")
    ' The checksum is computed by SQL Server over the row's values at the moment this update runs.
    ' It has to run after the insert or update that sets those values, not before.
    ComandoSQL.AppendLine("SET    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Abastecimento,Cd_CfopItem,Cd_Kardex,Cd_PessoaUsuaria,Cd_Produto,")
    ComandoSQL.AppendLine("                                 Cd_TipoNF,No_Item,No_Nota,No_SitTributaria,No_TribIcms,Qt_Unidade,Tx_BaseCalculo,")
    ComandoSQL.AppendLine("                                 Tx_Icms,Vl_UnitVenda)")
    ' The parameters use the underscore names, as in the insert and update texts. When no item has
    ' this key, no row is stamped and no error is raised.
    ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
    ComandoSQL.AppendLine("       And No_Nota = @No_Nota")
    ComandoSQL.AppendLine("       And No_Item = @No_Item")

    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Stores the row count of the whole ItemNotaSaida table, across every Cd_PessoaUsuaria, not a
  ''' checksum of the contents. It has to run after every insert or delete of items, or
  ''' _selectValidarCheckSumDeTabelaPAFSQL reports the difference. It changes nothing if
  ''' CheckSumTabela has no row named 'ItemNotaSaida'.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' Count(No_Nota) counts only rows whose No_Nota is not null. The validation select counts the
    ' same way, so the two sides agree on which rows count.
    ComandoSQL.AppendLine("UPDATE CheckSumTabela")
    ComandoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_Nota),0) FROM ItemNotaSaida)")
    ComandoSQL.AppendLine("WHERE  Nm_Tabela = 'ItemNotaSaida'")

    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns the current row count minus the stored count. Example: 120 rows against 118 stored
  ''' gives 2. A missing CheckSumTabela row counts as 0, so the result is then the full row count.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' The subquery has to return at most one row. Two CheckSumTabela rows named 'ItemNotaSaida'
    ' make it fail with an error. ABS is applied to both sides, so a stored -118 against 118 rows
    ' gives 0.
    ComandoSQL.AppendLine("SELECT ABS(IsNull(Count(No_Nota),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
    ComandoSQL.AppendLine("                                                   FROM   CheckSumTabela")
    ComandoSQL.AppendLine("                                                   WHERE  CheckSumTabela.Nm_Tabela = 'ItemNotaSaida'),0)) As Qt_DiferencaCheckSum")
    ComandoSQL.AppendLine("FROM ItemNotaSaida")

    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns zero while the stored No_ChecksumPAF still matches a fresh checksum of the same
  ''' literal and columns. A null stored value counts as zero, so an item that was never stamped
  ''' returns a nonzero difference. Returns no row when the item does not exist.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' ABS is applied to both sides, so a stored value that differs from the fresh checksum only in
    ' sign also gives 0. Example: stored -500 against a fresh 500 returns 0. Any other difference
    ' returns a nonzero value, positive or negative.
    ComandoSQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Abastecimento,Cd_CfopItem,Cd_Kardex,Cd_PessoaUsuaria,Cd_Produto,")
    ComandoSQL.AppendLine("                                                    Cd_TipoNF,No_Item,No_Nota,No_SitTributaria,No_TribIcms,Qt_Unidade,Tx_BaseCalculo,")
    ComandoSQL.AppendLine("                                                    Tx_Icms,Vl_UnitVenda)) As Qt_DiferencaCheckSum")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
    ComandoSQL.AppendLine("       And No_Nota = @No_Nota")
    ComandoSQL.AppendLine("       And No_Item = @No_Item")

    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Releases the fuel dispensings and stock entries linked to a note's items, then deletes those
  ''' Kardex rows. The order matters: each link is read before the statement that clears it.
  ''' </summary>
  Friend Shared Function _desvincularAbastecimentoEKardexDoItemNotaSaidaSQL(ByVal CdPessoaUsuaria As Int32, _
                                                                            ByVal NoNota As Int32, _
                                                                            ByVal CdTipoNF As Int32) As String

    ' Every statement in this batch uses the same three parameters, @CdPessoaUsuaria, @NoNota and
    ' @CdTipoNF, so the caller binds each of them once for the whole text.
    Dim ComandoSQL As New StringBuilder()

    ' Runs first because it finds the dispensings through ItemNotaSaida.Cd_Abastecimento. Once
    ' that column is null, this join matches nothing.
    ComandoSQL.AppendLine("UpDate Abastecimento")
    ' Ic_Baixado goes back to 0 and Nm_ComputadorMarcou to null on every dispensing that an item
    ' of this note points to.
    ComandoSQL.AppendLine("Set    Abastecimento.Ic_Baixado = 0")
    ComandoSQL.AppendLine("      ,Abastecimento.Nm_ComputadorMarcou = NULL")
    ComandoSQL.AppendLine("From   Abastecimento")
    ComandoSQL.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria ")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento ")
    ComandoSQL.AppendLine("Where ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("      And ItemNotaSaida.No_Nota = @NoNota")
    ComandoSQL.AppendLine("      And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")
    ' Clears the dispensing link only on items whose Abastecimento row exists. A Cd_Abastecimento
    ' that points to no row stays as it is.
    ComandoSQL.AppendLine("UpDate ItemNotaSaida")
    ComandoSQL.AppendLine("Set    Cd_Abastecimento = NULL")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria ")
    ComandoSQL.AppendLine("                  And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento ")
    ComandoSQL.AppendLine("Where ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("      And ItemNotaSaida.No_Nota = @NoNota")
    ComandoSQL.AppendLine("      And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("UpDate ItemNotaSaida")
    ComandoSQL.AppendLine("Set    Cd_Abastecimento = NULL")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria ")
    ComandoSQL.AppendLine("                  And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento ")
    ComandoSQL.AppendLine("Where ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("      And ItemNotaSaida.No_Nota = @NoNota")
    ComandoSQL.AppendLine("      And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")

    ' Local temporary table names are stored in tempdb with a padded suffix, so the name is
    ' matched with LIKE.
    ComandoSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempItemNotaSaida%') DROP TABLE #TempItemNotaSaida")
    ComandoSQL.AppendLine("")
    ' Cd_Kardex is saved here before it is set to null on the items. The later Abastecimento
    ' update and Kardex delete find their rows only through this copy. Items with a null Cd_Kardex
    ' are copied too but match nothing, since IN ignores nulls.
    ComandoSQL.AppendLine("Select Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       No_Nota,")
    ComandoSQL.AppendLine("       Cd_Kardex")
    ComandoSQL.AppendLine("INTO   #TempItemNotaSaida")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("Where  ItemNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And ItemNotaSaida.No_Nota =@NoNota")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")
    ' Clears Cd_Kardex on every item of the note. The values survive only in #TempItemNotaSaida
    ' from here on.
    ComandoSQL.AppendLine("UpDate ItemNotaSaida")
    ComandoSQL.AppendLine("Set    Cd_Kardex = NULL")
    ComandoSQL.AppendLine("Where  ItemNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And ItemNotaSaida.No_Nota =@NoNota")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")
    ' Dispensings are matched by Cd_Kardex alone, with no company condition on Abastecimento. Any
    ' Abastecimento row that holds one of the saved Kardex codes loses it.
    ComandoSQL.AppendLine("UpDate Abastecimento")
    ComandoSQL.AppendLine("Set    Cd_Kardex = NULL")
    ComandoSQL.AppendLine("From   Abastecimento")
    ComandoSQL.AppendLine("Where  Cd_Kardex In(Select Cd_Kardex")
    ComandoSQL.AppendLine("                    From   #TempItemNotaSaida")
    ComandoSQL.AppendLine("                    Where  #TempItemNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("                           And #TempItemNotaSaida.No_Nota  =@NoNota)")
    ComandoSQL.AppendLine("")
    ' Clears the billing-note link on the items of this company and type whose note number is in
    ' the temp table. The temp table holds only this note's number, so only its items are touched,
    ' and an item that was already billed loses that link here.
    ComandoSQL.AppendLine("UpDate ItemNotaSaida")
    ComandoSQL.AppendLine("Set    Cd_TipoNFFaturamento = NULL")
    ComandoSQL.AppendLine("      ,No_NotaFaturamento = NULL")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("Where  No_Nota In(Select No_Nota")
    ComandoSQL.AppendLine("                  From   #TempItemNotaSaida)")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")
    ' Runs last, after the items and dispensings no longer point to these Kardex rows.
    ComandoSQL.AppendLine("Delete")
    ComandoSQL.AppendLine("From Kardex")
    ' Kardex rows are matched by Cd_Kardex alone, with no company condition on Kardex, in the same
    ' way as the Abastecimento update above.
    ComandoSQL.AppendLine("Where  Cd_Kardex In(Select Cd_Kardex")
    ComandoSQL.AppendLine("                    From   #TempItemNotaSaida")
    ComandoSQL.AppendLine("                    Where  #TempItemNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("                           And #TempItemNotaSaida.No_Nota  =@NoNota)")
    ComandoSQL.AppendLine("")
    ' Drops the temp table at the end. A second run in the same session can then create it again
    ' with SELECT INTO, which fails if the table already exists.
    ComandoSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempItemNotaSaida%') DROP TABLE #TempItemNotaSaida")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' The next item number is the highest plus one, so gaps are not reused: items 1, 2 and 5 give 6.
  ''' A note with no items gives 1.
  ''' </summary>
  Friend Shared Function _obterNoItemNotaSaidaSQl(ByVal CdPessoaUsuaria As Int32, ByVal NoNota As Int32, ByVal CdTipoNF As Int32) As String
    Dim ComandoSQL As New StringBuilder()
    ' The value is only read, not reserved. The insert that uses it has to come before another
    ' item is added to the same note, or two items get the same number.
    ComandoSQL.AppendLine("Select IsNull(Max(No_Item), 0) + 1")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And No_Nota =@NoNota")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
    Return ComandoSQL.ToString
  End Function


  Friend Shared Function _mudaVendaNotaSaidaDeCaixaSQL(ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal CdCaixaAtual As Int32, ByVal NoNota As Int32) As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("UpDate Abastecimento")
    ComandoSQL.AppendLine("Set    Ic_Baixado = 0")
    ComandoSQL.AppendLine("      ,Nm_ComputadorMarcou = NULL")
    ComandoSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' IN over the subquery skips items whose Cd_Abastecimento is null, so only dispensings
    ' actually linked to the note's items are reset.
    ComandoSQL.AppendLine("       And Cd_Abastecimento In (Select Cd_Abastecimento")
    ComandoSQL.AppendLine("                            From   ItemNotaSaida")
    ComandoSQL.AppendLine("                            Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("                                   And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("                                   And No_Nota = @NoNota)")
    ComandoSQL.AppendLine("")
    ' Removes every item of the note regardless of No_Item. The ItemNotaSaida row count stored in
    ' CheckSumTabela then differs until _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ComandoSQL.AppendLine("Delete From  ItemNotaSaida")
    ComandoSQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And No_Nota =@NoNota")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("UpDate NotaSaida")
    ComandoSQL.AppendLine("Set    Cd_Caixa = @CdCaixaAtual")
    ComandoSQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And No_Nota =@NoNota")
    ComandoSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' The client's name is found through Pessoa, whose key is matched by Cd_Cliente alone. No row
  ''' comes back when the client or its Pessoa row is missing.
  ''' </summary>
  Friend Shared Function _obterNmClienteDaNotaSaidaSQL(ByVal CdPessoaUsuaria As Int32, ByVal CdCliente As Int32) As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("Select Nm_Pessoa")
    ComandoSQL.AppendLine("From   Cliente")
    ComandoSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
    ComandoSQL.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And  Cliente.Cd_Cliente = @CdCliente")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' ListNota is a comma-separated list of note numbers. Only entries that parse as Long are
  ''' written into the SQL, as their own digits: "12, 15,x" becomes 12,15. A Nothing argument yields
  ''' an empty list. With no valid entry the text ends in IN (), which SQL Server rejects as a
  ''' syntax error, so callers must pass at least one number.
  ''' </summary>
  Friend Shared Function _obterItensDeNfceSQL(ByVal ListNota As String) As String

    Dim ComandoSQL As New StringBuilder()

    ' Each entry is parsed as Long and written back from the parsed number, not from the input
    ' text. Leading zeros and spaces are dropped, so "007" becomes 7. Duplicates are kept: "12,12"
    ' gives IN (12,12), which matches the same rows as IN (12).
    Dim NotasSeguras As New List(Of String)
    ' If(ListNota, "") replaces Nothing with an empty string before Split. The empty string splits
    ' into one empty entry, which fails TryParse and adds nothing.
    For Each Nota As String In If(ListNota, "").Split(","c)
      Dim NoNotaLista As Long
      If Long.TryParse(Nota.Trim(), NoNotaLista) Then NotasSeguras.Add(NoNotaLista.ToString())
    Next

    ComandoSQL.AppendLine("SELECT     ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("           Produto.Nm_Produto,")
    ComandoSQL.AppendLine("           ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("           ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("           ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("           ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("           Produto.No_Tipo,")
    ' Grouping includes Vl_UnitVenda, so the same product sold at two prices gives two rows. Each
    ' line is rounded to cents before summing: two lines of 1 × 0.333 sum to 0.66, not 0.67.
    ComandoSQL.AppendLine("           Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
    ComandoSQL.AppendLine("           Sum(Round(ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Qt_Unidade,2)) As Vl_SomaItem,")
    ComandoSQL.AppendLine("           ItemNotaSaida.Vl_UnitVenda,")
    ComandoSQL.AppendLine("           Sum(IsNull(ItemNotaSaida.Vl_DescontoItem,0)) As Vl_DescontoItem")
    ComandoSQL.AppendLine("FROM       ItemNotaSaida")
    ComandoSQL.AppendLine("           INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("           INNER JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
    ComandoSQL.AppendLine("                                 And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
    ' @CdPessoaUsuaria is the only parameter the caller binds here. The note numbers and the note
    ' type are written into the text.
    ComandoSQL.AppendLine("WHERE      ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' The note type is written as the literal 104 after AppendLine, so only notes of that type are
    ' grouped.
    ComandoSQL.AppendLine("           And ItemNotaSaida.Cd_TipoNF = ").Append(104)
    ' Only the parsed numbers reach the text, so the IN list holds nothing but integers.
    ComandoSQL.AppendLine("           And ItemNotaSaida.No_Nota IN (").Append(String.Join(",", NotasSeguras)).Append(")")
    ComandoSQL.AppendLine("           And NotaSaida.Cd_Operacao = 10")
    ComandoSQL.AppendLine("           And NotaSaida.No_StatusNFe IN(1,4)")
    ' Only items not yet tied to a billing note are returned.
    ComandoSQL.AppendLine("           And ItemNotaSaida.No_NotaFaturamento Is NULL")
    ' Every column of the select list that is not aggregated appears in GROUP BY. A column added
    ' to the select list has to be added here too, or SQL Server rejects the query.
    ComandoSQL.AppendLine("GROUP BY   ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("           ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("           Produto.Nm_Produto,")
    ComandoSQL.AppendLine("           ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("           ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("           ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("           Produto.No_Tipo,")
    ComandoSQL.AppendLine("           ItemNotaSaida.Vl_UnitVenda")
    Return ComandoSQL.ToString


  End Function


  ''' <summary>
  ''' Vl_UnitVenda is one of the columns in the PAF record checksum. After this update,
  ''' _selectValidarCheckSumDeRegistroPAFSQL reports a difference for the item until
  ''' _selectUpDateCheckSumDeRegistroPAFSQL runs.
  ''' </summary>
  Friend Shared Function _alterarPrecoDeVendaDoItemNotaSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("UpDate ItemNotaSaida")
    ' Only Vl_UnitVenda changes. Vl_UnitTabela and the stored tax and commission values stay as
    ' they are, so Vl_Comissao can differ from what _atualizarComissaoSQL would compute until it
    ' runs again over the note's date.
    ComandoSQL.AppendLine("Set    Vl_UnitVenda =@VlPrecoVenda")
    ComandoSQL.AppendLine("WHERE  ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("       And ItemNotaSaida.No_Nota =@NoNota")
    ComandoSQL.AppendLine("       And ItemNotaSaida.No_Item =@NoItem")
    Return ComandoSQL.ToString

  End Function


  Friend Shared Function _consultarQtVendaPendenteProdutoSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' Sum over no rows gives null, which IsNull turns into 0, so the text always returns one row
    ' with a number.
    ComandoSQL.AppendLine("Select IsNull(Sum(ItemNotaSaida.Qt_Unidade),0) As SomaDeQt_Unidade")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER Join NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                           And NotaSaida.Cd_TipoNF  = ItemNotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("                           And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    ComandoSQL.AppendLine("WHERE NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("      And NotaSaida.Cd_Pessoa = @CdCliente")
    ' Between includes both ends, so sale types 10 and 19 are both counted.
    ComandoSQL.AppendLine("      And NotaSaida.Cd_TipoVenda Between 10 And 19")
    ComandoSQL.AppendLine("      And NotaSaida.No_StatusNFe In(0,1,4)")
    ComandoSQL.AppendLine("      And ItemNotaSaida.Cd_Produto = @CdProduto")
    ComandoSQL.AppendLine("      And NotaSaida.Cd_ContaAReceber Is Null")
    ' A note whose Id_Empenho is null is never counted, since the equality is unknown for null. A
    ' null @IdEmpenho therefore gives 0.
    ComandoSQL.AppendLine("      And NotaSaida.Id_Empenho = @IdEmpenho")

    Return ComandoSQL.ToString

  End Function


  ''' <summary>
  ''' Returns one row per billing note used by the note's items, plus a 0 row when some items are
  ''' unbilled. A note with no items returns no row.
  ''' </summary>
  Friend Shared Function _consultarNotaDeFaturamentoSeExistirSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("Select Distinct")
    ' IsNull maps unbilled items to 0 before Distinct, so all unbilled items collapse into one 0
    ' row. Example: items billed to 55, 55 and null give two rows, 55 and 0.
    ComandoSQL.AppendLine("      IsNull(No_NotaFaturamento,0) As No_NotaFaturamento")
    ComandoSQL.AppendLine("From  ItemNotaSaida")
    ComandoSQL.AppendLine("Where ItemNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    ComandoSQL.AppendLine("      And ItemNotaSaida.Cd_TipoNF  =@CdTipoNF")
    ComandoSQL.AppendLine("      And ItemNotaSaida.No_Nota  =@NoNota")

    Return ComandoSQL.ToString

  End Function


  Friend Shared Function _ordernarItensDaItemNotaSaidaSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' The lines starting with -- are SQL comments inside the text. They are sent with the batch
    ' and ignored by the server.
    ComandoSQL.AppendLine("--1) Apaga tabelas temporárias")
    ' object_id with a tempdb.. name finds this session's #Renumeracao. Leftovers from an earlier
    ' run on the same connection are dropped, so the SELECT INTO below can create the table again.
    ComandoSQL.AppendLine("if object_id('tempdb..#Renumeracao') is not null")
    ComandoSQL.AppendLine("       drop table #Renumeracao")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("if object_id('tempdb..#ItemExcluir') is not null")
    ComandoSQL.AppendLine("       drop table #ItemExcluir")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("--2) Guarda a quantidade de intes em variável")
    ComandoSQL.AppendLine("DECLARE  @QtItens as Integer")
    ComandoSQL.AppendLine("")
    ' This count must be taken before any renumbering. Steps 3 and 7 both compare against it, and
    ' after step 5 every item of the note lies in 1..@QtItens.
    ComandoSQL.AppendLine("SELECT   @QtItens = Count(1)")
    ComandoSQL.AppendLine("FROM     ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("         And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("	     And No_Nota = @NoNota")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("--3) Guarda em tabela temporárias os itens que deverão ser excluído, são itens em que o No_Item é Maior quq a quantidade de itens")
    ' SELECT * INTO copies the table's column order. Step 6 relies on that when it inserts back
    ' with SELECT * and no column list.
    ComandoSQL.AppendLine("SELECT   *")
    ComandoSQL.AppendLine("INTO     #ItemExcluir")
    ComandoSQL.AppendLine("FROM     ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("         And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("	     And No_Nota = @NoNota")
    ComandoSQL.AppendLine("		 And No_item > @QtItens")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("--4) Salve em tabela temporário o novo número do itens")
    ComandoSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("         Cd_TipoNF,")
    ComandoSQL.AppendLine("	     No_Nota,")
    ComandoSQL.AppendLine("	     No_Item,")
    ' ROW_NUMBER has no PARTITION BY. The numbering is per note only because the WHERE limits the
    ' rows to a single note.
    ComandoSQL.AppendLine("		 ROW_NUMBER() Over(Order by No_item) As No_NovoItem")
    ComandoSQL.AppendLine("INTO     #Renumeracao")
    ComandoSQL.AppendLine("FROM     ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("         And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("	     And No_Nota = @NoNota")
    ' ORDER BY on SELECT INTO does not fix the stored row order. The new numbers come only from
    ' the ORDER BY inside ROW_NUMBER.
    ComandoSQL.AppendLine("ORDER BY No_Item")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("--5) Atualizar o numero dos intes para ficar sequencial")
    ' The join uses the old No_Item kept in #Renumeracao, so the whole renumbering happens in one
    ' UPDATE and each row is matched by its full old key.
    ComandoSQL.AppendLine("UPDATE   ItemNotaSaida")
    ' Every item of the note is updated, including those already in place, which get their own
    ' number back. With items 1, 2 and 5, item 1 stays 1, item 2 stays 2 and item 5 becomes 3.
    ComandoSQL.AppendLine("SET      No_Item = No_NovoItem")
    ComandoSQL.AppendLine("FROM     #Renumeracao")
    ComandoSQL.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = #Renumeracao.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = #Renumeracao.Cd_TipoNF")
    ComandoSQL.AppendLine("	                And ItemNotaSaida.No_Nota = #Renumeracao.No_Nota")
    ComandoSQL.AppendLine("	                And ItemNotaSaida.No_Item = #Renumeracao.No_Item")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("-- 6) Insere, para excluir em seguida, os itens em que No_Item > Quantidade de itens")
    ' The re-inserted rows cannot clash with renumbered ones. Step 5 left no item above @QtItens,
    ' and these rows all lie above it.
    ComandoSQL.AppendLine("INSERT INTO ItemNotaSaida")
    ComandoSQL.AppendLine("SELECT   *")
    ComandoSQL.AppendLine("FROM     #ItemExcluir")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("-- 7) Exclui os itens em que No_Item > Quantidade de itens")
    ' Removes exactly the rows put back in step 6. When the note had no gaps, #ItemExcluir is
    ' empty and steps 6 and 7 change nothing.
    ComandoSQL.AppendLine("DELETE")
    ComandoSQL.AppendLine("FROM     ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("         And Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("	     And No_Nota = @NoNota")
    ComandoSQL.AppendLine("		 And No_item > @QtItens")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("-- 8) Apaga as tabelas remporárias")
    ' Drops both temp tables at the end, so the next run in the session starts without them.
    ComandoSQL.AppendLine("if object_id('tempdb..#Renumeracao') is not null")
    ComandoSQL.AppendLine("drop table #Renumeracao")
    ComandoSQL.AppendLine("")
    ComandoSQL.AppendLine("if object_id('tempdb..#ItemExcluir') is not null")
    ComandoSQL.AppendLine("       drop table #ItemExcluir")
    ComandoSQL.AppendLine("")

    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns the stored value as is, without the Decimal(10,4) conversion that the item selects
  ''' apply.
  ''' </summary>
  Friend Shared Function _obterVlUnitTabelaNoItemDaNotaSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' No row comes back when no item has these four values. The caller binds the four parameters
    ' without underscores.
    ComandoSQL.AppendLine("Select Vl_UnitTabela")
    ComandoSQL.AppendLine("From   ItemNotaSaida")
    ComandoSQL.AppendLine("WHERE  ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
    ComandoSQL.AppendLine("       And ItemNotaSaida.No_Nota = @NoNota")
    ComandoSQL.AppendLine("       And ItemNotaSaida.No_Item = @NoItem")

    Return ComandoSQL.ToString


  End Function


  Friend Shared Function _atualizarComissaoSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("UPDATE ItemNotaSaida")
    ' Commission is the line total rounded to cents, times rate/100, rounded again. Example: 3 ×
    ' 4.99 = 14.97, and at a rate of 2.5 that is 0.37425, so 0.37. The rate comes from the
    ' GradeComissao row for the client's group (the company's default group when there is no
    ' client), the product's group and the seller's function. Without such a row,
    ' EmpresaUsuaria.Tx_ComissaoPadrao is used.
    ComandoSQL.AppendLine("SET    Vl_Comissao = Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (IsNull(GradeComissao.Tx_Comissao,EmpresaUsuaria.Tx_ComissaoPadrao) / 100),2)")
    ' UPDATE ItemNotaSaida with FROM NotaSaida ... INNER JOIN ItemNotaSaida updates the
    ' ItemNotaSaida instance in the FROM list. Only items reached through every inner join are
    ' changed.
    ComandoSQL.AppendLine("FROM   NotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ' Inner join on the seller: the first two statements skip notes whose Cd_Vendedor has no
    ' Funcionario row.
    ComandoSQL.AppendLine("       INNER JOIN Funcionario ON Funcionario.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And Funcionario.Cd_Funcionario = NotaSaida.Cd_Vendedor")
    ComandoSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("       LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And Cliente.Cd_Cliente = NotaSaida.Cd_Pessoa")
    ' Produto is inner joined, so an item whose product row is missing is skipped by this
    ' statement and keeps its commission.
    ComandoSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ' If several GradeComissao rows match one item, UPDATE ... FROM applies one of them with no
    ' defined choice.
    ComandoSQL.AppendLine("       LEFT JOIN  GradeComissao ON GradeComissao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And GradeComissao.Cd_GrupoCliente = IsNull(Cliente.Cd_GrupoCliente,EmpresaUsuaria.Cd_GrupoClientePadrao)")
    ComandoSQL.AppendLine("                  And GradeComissao.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
    ComandoSQL.AppendLine("                  And GradeComissao.Cd_Funcao = Funcionario.Cd_Funcao")
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Convert(Date, ...) drops the time of day, so both bounds are whole days. A note issued at
    ' 23:59 on @DtFinal is included.
    ComandoSQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
    ' IsNull treats a null Ic_EmpresaPagaComissao as 0, so such a company is handled by the third
    ' statement, not this one.
    ComandoSQL.AppendLine("       And IsNull(EmpresaUsuaria.Ic_EmpresaPagaComissao,0) <> 0")
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe IN (0,1,4)")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF In (104,105)")
    ' Only rows whose value changes are written. If the computed value is null, the comparison is
    ' unknown and the row is left as it is.
    ComandoSQL.AppendLine("       And IsNull(Vl_Comissao,0) <> Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (IsNull(GradeComissao.Tx_Comissao,EmpresaUsuaria.Tx_ComissaoPadrao) / 100),2)")
    ComandoSQL.AppendLine("")
    ' Zeroes the commission on notes whose status is outside 0, 1 and 4, while the company pays
    ' commission.
    ComandoSQL.AppendLine("UPDATE ItemNotaSaida")
    ComandoSQL.AppendLine("SET    Vl_Comissao = 0")
    ComandoSQL.AppendLine("FROM   NotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       INNER JOIN Funcionario ON Funcionario.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And Funcionario.Cd_Funcionario = NotaSaida.Cd_Vendedor")
    ComandoSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
    ComandoSQL.AppendLine("       And IsNull(EmpresaUsuaria.Ic_EmpresaPagaComissao,0) <> 0")
    ' This statement has no GradeComissao join and no check on the old value, so matching items
    ' are written as 0 even when they already hold 0.
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe NOT IN (0,1,4)")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF In (104,105)")
    ComandoSQL.AppendLine("")
    ' Zeroes the commission on every note of a company that does not pay it. This statement does
    ' not need a seller row.
    ComandoSQL.AppendLine("UPDATE ItemNotaSaida")
    ComandoSQL.AppendLine("SET    Vl_Comissao = 0")
    ComandoSQL.AppendLine("FROM   NotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ComandoSQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
    ComandoSQL.AppendLine("       And IsNull(EmpresaUsuaria.Ic_EmpresaPagaComissao,0) = 0")
    ' Only nonzero commissions are rewritten. Null and 0 are left as they are.
    ComandoSQL.AppendLine("       And IsNull(Vl_Comissao,0) <> 0")
    ' A company that does not pay commission keeps the stored values on its notes with a status
    ' outside 0, 1 and 4, since none of the three statements selects them.
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe IN (0,1,4)")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF In (104,105)")
    ComandoSQL.AppendLine("")

    Return ComandoSQL.ToString

  End Function


  Friend Shared Function _itemNotaSaidaSemKardexSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' NotaSaida.*, ItemNotaSaida.* and Produto.* return several columns with the same name, such
    ' as Cd_PessoaUsuaria and Cd_Produto. Reading by name is ambiguous, and reading by position
    ' depends on each table's column order.
    ComandoSQL.AppendLine("SELECT NotaSaida.*,")
    ComandoSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
    ComandoSQL.AppendLine("       ItemNotaSaida.*,")
    ComandoSQL.AppendLine("       Produto.*")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("                            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    ComandoSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ' GrupoTributacaoPIS is inner joined here, unlike in the item selects, so products with no tax
    ' group are left out of this list.
    ComandoSQL.AppendLine("       INNER Join GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' The upper bound is yesterday's date from the server clock, so today's notes are never
    ' returned. With @DtFechamento later than yesterday the range is empty.
    ComandoSQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtFechamento And DateAdd(Day,-1,Convert(Date,Getdate()))")
    ComandoSQL.AppendLine("       And (NotaSaida.Cd_Operacao = 10 or NotaSaida.Cd_Operacao = 12 or (NotaSaida.Cd_Operacao = 30 And Produto.Fl_VendBomba = 0))")
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe NOT IN (2,3,5)")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF In (104,105)")
    ComandoSQL.AppendLine("       And ItemNotaSaida.Cd_Kardex Is Null")
    ' These three flags are written without a table name. They resolve to whichever joined table
    ' has them, and the query fails as ambiguous if two tables do.
    ComandoSQL.AppendLine("       And Fl_NfServicosDeCupom = 0")
    ComandoSQL.AppendLine("       And Fl_FatVariosCupons = 0")
    ComandoSQL.AppendLine("       And Fl_FatUnicoCupom = 0")

    Return ComandoSQL.ToString


  End Function


  ''' <summary>
  ''' Lists the items of one issue date whose product has a nonzero Fl_VendBomba and that either
  ''' have no Cd_Abastecimento or point to a code with no Abastecimento row. Only notes of type 104
  ''' or 105 with No_StatusNFe 0, 1 or 4 are read.
  ''' </summary>
  Friend Shared Function _itemNotaSaidaCombustivelSemAbastecimentoCorrespondenteSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ComandoSQL.AppendLine("SELECT ")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_PessoaUsuaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Item,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_Nota,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CfopItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_CompCFOP,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Kardex,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_Produto,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ic_Sincronizado,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_ChecksumPAF,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_CstPisCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NaturezaReceita,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_SitTributaria,")
    ComandoSQL.AppendLine("       ItemNotaSaida.No_TribIcms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_BaseCalculo,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_Icms,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_AcrescimoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCCofins,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCIcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_BCPis,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_DescontoItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsStAnterior,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IcmsSTItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_IPIItem,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_OutrasDespesasItem,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitTabela) As Vl_UnitTabela,")
    ComandoSQL.AppendLine("       Convert(Decimal(10,4),ItemNotaSaida.Vl_UnitVenda) As Vl_UnitVenda,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaFederal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaEstadual,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Tx_AliquotaMunicipal,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Ds_Observacao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Vl_Comissao,")
    ComandoSQL.AppendLine("       ItemNotaSaida.Cd_TipoNFFaturamento,")
    ' Fewer columns than the other item selects: no note, product or computed tax columns, and no
    ' checksum.
    ComandoSQL.AppendLine("       ItemNotaSaida.No_NotaFaturamento")
    ComandoSQL.AppendLine("FROM   ItemNotaSaida")
    ComandoSQL.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                           AND NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("						   AND NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    ComandoSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                         AND Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    ' The LEFT JOIN keeps the item when the dispensing row is missing. Its null
    ' Abastecimento.Cd_Abastecimento in the WHERE then marks the item for the list.
    ComandoSQL.AppendLine("       LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                              AND Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
    ComandoSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Compares whole dates, so this text covers exactly one day, the one bound as @DtFechamento.
    ComandoSQL.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) = @DtFechamento")
    ComandoSQL.AppendLine("       And Produto.Fl_VendBomba <> 0")
    ComandoSQL.AppendLine("       And (ItemNotaSaida.Cd_Abastecimento Is Null")
    ComandoSQL.AppendLine("       Or Abastecimento.Cd_Abastecimento Is Null)")
    ComandoSQL.AppendLine("       And NotaSaida.No_StatusNFe IN (0,1,4)")
    ComandoSQL.AppendLine("       And NotaSaida.Cd_TipoNF In (104,105)")
    ComandoSQL.AppendLine("")

    Return ComandoSQL.ToString

  End Function

  ''' <summary>
  ''' Lists items whose quantity exceeds the dispensing's litres by more than 1. Example: 41.5
  ''' against 40.0 is returned, 40.8 against 40.0 is not, and a quantity below the litres never is.
  ''' </summary>
  Friend Shared Function _quantidadeBaixaEAbastecimentoSQL() As String

    Dim ComandoSQL As New StringBuilder()

    ' Only the dispensing code and the two quantities are returned, without the item or note keys.
    ' A caller that needs to locate the item has to look it up again by Cd_Abastecimento.
    ComandoSQL.AppendLine("SELECT   ItemNotaSaida.Cd_Abastecimento,")
    ComandoSQL.AppendLine("         ItemNotaSaida.Qt_Unidade,")
    ComandoSQL.AppendLine("         Abastecimento.Qt_Litros")
    ComandoSQL.AppendLine("FROM     ItemNotaSaida")
    ComandoSQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                             AND NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    ComandoSQL.AppendLine("							 AND NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    ComandoSQL.AppendLine("         LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    ComandoSQL.AppendLine("                   And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
    ComandoSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Compares whole dates, so only notes issued on the single day bound as @DtFechamento are
    ' checked.
    ComandoSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) = @DtFechamento")
    ' With no matching dispensing, Qt_Litros is null, the difference is null and the row is
    ' dropped, so the LEFT JOIN acts as an inner join here.
    ComandoSQL.AppendLine("         And ItemNotaSaida.Qt_Unidade - Abastecimento.Qt_Litros > 1")
    ComandoSQL.AppendLine("         And NotaSaida.No_StatusNFe IN (0,1,4)")
    ComandoSQL.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
    ComandoSQL.AppendLine("")

    Return ComandoSQL.ToString

  End Function


End Class
