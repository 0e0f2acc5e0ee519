' Loads every item of one inbound invoice entry for one user code and turns each database row into
' an item object. _consultarItemNotaEntrada rejects a zero key, asks the data-access factory for
' an item DAL, and runs its query through the class's shared BDados connection. It walks the
' reader row by row, copies each column onto a new item, and substitutes a typed default when a
' column is DBNull. The reader is closed in every case, and any error goes back to the caller
' instead of returning a partial list.
Partial Public Class NotaEntradaBP

#Region "Métodos internos"

    ''' <summary>
    ''' Both parameters have no declared type, so the zero checks and the DAL call work on whatever
    ''' value the caller supplies.
    ''' </summary>
    Friend Function _consultarItemNotaEntrada(ByVal CdPessoaUsuaria, ByVal NoEntrada) As List(Of ItemNotaEntradaBO)
        ' Both key guards run before any DAL is created or query opened, so a zero key never
        ' reaches the database.
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
        If NoEntrada = 0 Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código NoEntrada para pesquisa")
        ' Pegando uma referência do DAO
        Dim _Itemnota As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever opened.
        Dim oDR As System.Data.Common.DbDataReader = Nothing
        ' Stays empty and is still returned when the query yields no rows.
        Dim oLista As New List(Of ItemNotaEntradaBO)
        Try
            ' Passes the user code and entry number with 0 in the two other key positions, using
            ' the same BDados handle that each item receives below.
            oDR = _Itemnota._consultar(BDados, CdPessoaUsuaria, 0, NoEntrada, 0)
            ' Each row read becomes exactly one item, and items are added in the order the reader
            ' returns them.
            While oDR.Read()
                ' The item gets the same BDados handle as the query, so later operations on it use
                ' that connection.
                Dim oItem As New ItemNotaEntradaBO(BDados)
                With oItem
                    ' Every column follows the same rule: copy the reader value when not DBNull,
                    ' otherwise use a default that fits the property type. Numbers default to 0,
                    ' text to String.Empty and flags to False.
                    If Not oDR("Cd_Cfop") Is System.DBNull.Value Then .CdCfop = oDR("Cd_Cfop") Else .CdCfop = 0
                    ' Unlike Cd_Cfop above, this code is treated as text, so a null becomes
                    ' String.Empty rather than 0.
                    If Not oDR("Cd_CfopItem") Is System.DBNull.Value Then .CdCfopItem = oDR("Cd_CfopItem") Else .CdCfopItem = String.Empty
                    If Not oDR("Cd_Kardex") Is System.DBNull.Value Then .CdKardex = oDR("Cd_Kardex") Else .CdKardex = 0
                    If Not oDR("Cd_Operacao") Is System.DBNull.Value Then .CdOperacao = oDR("Cd_Operacao") Else .CdOperacao = 0
                    If Not oDR("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = oDR("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not oDR("Cd_ProdutoItem") Is System.DBNull.Value Then .CdProdutoItem = oDR("Cd_ProdutoItem") Else .CdProdutoItem = 0
                    ' The only Boolean column, so its null default is False.
                    If Not oDR("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = oDR("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not oDR("No_CstPisCofins") Is System.DBNull.Value Then .NoCstPisCofins = oDR("No_CstPisCofins") Else .NoCstPisCofins = 0
                    If Not oDR("No_Entrada") Is System.DBNull.Value Then .NoEntrada = oDR("No_Entrada") Else .NoEntrada = 0
                    If Not oDR("No_Item") Is System.DBNull.Value Then .NoItem = oDR("No_Item") Else .NoItem = 0
                    If Not oDR("No_NaturezaReceita") Is System.DBNull.Value Then .NoNaturezaReceita = oDR("No_NaturezaReceita") Else .NoNaturezaReceita = 0
                    ' The tax-situation number is handled as text and defaults to String.Empty,
                    ' while No_CstPisCofins above defaults to 0.
                    If Not oDR("No_SitTributaria") Is System.DBNull.Value Then .NoSitTributaria = oDR("No_SitTributaria") Else .NoSitTributaria = String.Empty
                    ' 0.0R and 0.0 are both Double literals, so these defaults are identical.
                    If Not oDR("Qt_UnidadeItem") Is System.DBNull.Value Then .QtUnidadeItem = oDR("Qt_UnidadeItem") Else .QtUnidadeItem = 0.0R
                    If Not oDR("Tx_DescontoItem") Is System.DBNull.Value Then .TxDescontoItem = oDR("Tx_DescontoItem") Else .TxDescontoItem = 0.0
                    If Not oDR("Tx_Icms") Is System.DBNull.Value Then .TxIcms = oDR("Tx_Icms") Else .TxIcms = 0.0
                    If Not oDR("Tx_IcmsRegistroEntrada") Is System.DBNull.Value Then .TxIcmsRegistroEntrada = oDR("Tx_IcmsRegistroEntrada") Else .TxIcmsRegistroEntrada = 0.0
                    If Not oDR("Tx_IPI") Is System.DBNull.Value Then .TxIPI = oDR("Tx_IPI") Else .TxIPI = 0.0
                    If Not oDR("Vl_BaseCalculoIcms") Is System.DBNull.Value Then .VlBaseCalculoIcms = oDR("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = 0.0
                    If Not oDR("Vl_BaseCalculoICMSRegistroEntrada") Is System.DBNull.Value Then .VlBaseCalculoICMSRegistroEntrada = oDR("Vl_BaseCalculoICMSRegistroEntrada") Else .VlBaseCalculoICMSRegistroEntrada = 0.0
                    If Not oDR("Vl_BaseCalculoIcmsSt") Is System.DBNull.Value Then .VlBaseCalculoIcmsSt = oDR("Vl_BaseCalculoIcmsSt") Else .VlBaseCalculoIcmsSt = 0.0
                    If Not oDR("Vl_BaseCalculoIcmsStAnterior") Is System.DBNull.Value Then .VlBaseCalculoIcmsStAnterior = oDR("Vl_BaseCalculoIcmsStAnterior") Else .VlBaseCalculoIcmsStAnterior = 0.0
                    If Not oDR("Vl_BCCofins") Is System.DBNull.Value Then .VlBCCofins = oDR("Vl_BCCofins") Else .VlBCCofins = 0.0
                    If Not oDR("Vl_BCPis") Is System.DBNull.Value Then .VlBCPis = oDR("Vl_BCPis") Else .VlBCPis = 0.0
                    ' The ICMS credit value uses the same Double zero default as the other
                    ' monetary columns.
                    If Not oDR("Vl_CredIcms") Is System.DBNull.Value Then .VlCredIcms = oDR("Vl_CredIcms") Else .VlCredIcms = 0.0R
                    If Not oDR("Vl_DescontoItem") Is System.DBNull.Value Then .VlDescontoItem = oDR("Vl_DescontoItem") Else .VlDescontoItem = 0.0
                    If Not oDR("Vl_Despesas") Is System.DBNull.Value Then .VlDespesas = oDR("Vl_Despesas") Else .VlDespesas = 0.0
                    If Not oDR("Vl_DespesaTotal") Is System.DBNull.Value Then .VlDespesaTotal = oDR("Vl_DespesaTotal") Else .VlDespesaTotal = 0.0
                    If Not oDR("Vl_Frete") Is System.DBNull.Value Then .VlFrete = oDR("Vl_Frete") Else .VlFrete = 0.0
                    If Not oDR("Vl_IcmsStAnterior") Is System.DBNull.Value Then .VlIcmsStAnterior = oDR("Vl_IcmsStAnterior") Else .VlIcmsStAnterior = 0.0
                    If Not oDR("Vl_IcmsSTItem") Is System.DBNull.Value Then .VlIcmsSTItem = oDR("Vl_IcmsSTItem") Else .VlIcmsSTItem = 0.0
                    If Not oDR("Vl_IpiItem") Is System.DBNull.Value Then .VlIpiItem = oDR("Vl_IpiItem") Else .VlIpiItem = 0.0
                    If Not oDR("Vl_IsentasOuNaoTributadaRegistroEntrada") Is System.DBNull.Value Then .VlIsentasOuNaoTributadaRegistroEntrada = oDR("Vl_IsentasOuNaoTributadaRegistroEntrada") Else .VlIsentasOuNaoTributadaRegistroEntrada = 0.0
                    If Not oDR("Vl_OutrasRegistroEntrada") Is System.DBNull.Value Then .VlOutrasRegistroEntrada = oDR("Vl_OutrasRegistroEntrada") Else .VlOutrasRegistroEntrada = 0.0
                    If Not oDR("Vl_RateioAcrescimoGeral") Is System.DBNull.Value Then .VlRateioAcrescimoGeral = oDR("Vl_RateioAcrescimoGeral") Else .VlRateioAcrescimoGeral = 0.0
                    If Not oDR("Vl_RateioDescontoGeral") Is System.DBNull.Value Then .VlRateioDescontoGeral = oDR("Vl_RateioDescontoGeral") Else .VlRateioDescontoGeral = 0.0
                    If Not oDR("Vl_TotalItem") Is System.DBNull.Value Then .VlTotalItem = oDR("Vl_TotalItem") Else .VlTotalItem = 0.0
                    If Not oDR("Vl_UnitFinal") Is System.DBNull.Value Then .VlUnitFinal = oDR("Vl_UnitFinal") Else .VlUnitFinal = 0.0
                    If Not oDR("Vl_UnitNota") Is System.DBNull.Value Then .VlUnitNota = oDR("Vl_UnitNota") Else .VlUnitNota = 0.0
                    If Not oDR("Ds_Operacao") Is System.DBNull.Value Then .DsOperacao = oDR("Ds_Operacao") Else .DsOperacao = String.Empty
                    If Not oDR("Nm_ProdutoItem") Is System.DBNull.Value Then .NmProdutoItem = oDR("Nm_ProdutoItem") Else .NmProdutoItem = String.Empty
                    ' Text flag column: a null becomes String.Empty, not False.
                    If Not oDR("Fl_VendBomba") Is System.DBNull.Value Then .FlVendBomba = oDR("Fl_VendBomba") Else .FlVendBomba = String.Empty
                    If Not oDR("Ds_ClassificacaoFiscal") Is System.DBNull.Value Then .DsClassificacaoFiscal = oDR("Ds_ClassificacaoFiscal") Else .DsClassificacaoFiscal = String.Empty
                    If Not oDR("Cd_Unidade") Is System.DBNull.Value Then .CdUnidade = oDR("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not oDR("No_CstSaida") Is System.DBNull.Value Then .NoCstSaida = oDR("No_CstSaida") Else .NoCstSaida = String.Empty
                    'Objetos adicionados
                    If Not oDR("Vl_BaseCalculoCofins") Is System.DBNull.Value Then .VlBaseCalculoCofins = oDR("Vl_BaseCalculoCofins") Else .VlBaseCalculoCofins = 0
                    ' These PIS/COFINS columns use the Integer literal 0, which converts to the
                    ' property's numeric type on assignment.
                    If Not oDR("Tx_AliquotaCofins") Is System.DBNull.Value Then .TxAliquotaCofins = oDR("Tx_AliquotaCofins") Else .TxAliquotaCofins = 0
                    If Not oDR("Vl_Cofins") Is System.DBNull.Value Then .VlCofins = oDR("Vl_Cofins") Else .VlCofins = 0
                    If Not oDR("Vl_BaseCalculoPIS") Is System.DBNull.Value Then .VlBaseCalculoPIS = oDR("Vl_BaseCalculoPIS") Else .VlBaseCalculoPIS = 0
                    If Not oDR("Tx_AliquotaPIS") Is System.DBNull.Value Then .TxAliquotaPIS = oDR("Tx_AliquotaPIS") Else .TxAliquotaPIS = 0
                    If Not oDR("Vl_PIS") Is System.DBNull.Value Then .VlPIS = oDR("Vl_PIS") Else .VlPIS = 0

                    ' FCP ST base, rate and value are read as a group, each defaulting to 0.0 when
                    ' null.
                    If Not oDR("Vl_BCFCPSTItem") Is System.DBNull.Value Then .VlBCFCPSTItem = oDR("Vl_BCFCPSTItem") Else .VlBCFCPSTItem = 0.0
                    If Not oDR("Tx_FCPSTItem") Is System.DBNull.Value Then .TxFCPSTItem = oDR("Tx_FCPSTItem") Else .TxFCPSTItem = 0.0
                    If Not oDR("Vl_FCPSTItem") Is System.DBNull.Value Then .VlFCPSTItem = oDR("Vl_FCPSTItem") Else .VlFCPSTItem = 0.0

                    ' Rate-difference ICMS columns, also 0.0 when null.
                    If Not oDR("Tx_DiferencaAliquotaIcms") Is System.DBNull.Value Then .TxDiferencaAliquotaIcms = oDR("Tx_DiferencaAliquotaIcms") Else .TxDiferencaAliquotaIcms = 0.0
                    If Not oDR("Vl_OutrasDiferencaAliquota") Is System.DBNull.Value Then .VlOutrasDiferencaAliquota = oDR("Vl_OutrasDiferencaAliquota") Else .VlOutrasDiferencaAliquota = 0.0
                    If Not oDR("Vl_BaseCalculoDiferencaAliquotaICMS") Is System.DBNull.Value Then .VlBaseCalculoDiferencaAliquotaICMS = oDR("Vl_BaseCalculoDiferencaAliquotaICMS") Else .VlBaseCalculoDiferencaAliquotaICMS = 0.0

                    ' The checksum column is read like the other numeric fields, with 0 when null.
                    If Not oDR("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = oDR("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' The item is added only after every column is read. A missing column name or
                ' failed conversion on any row throws before this line and abandons the whole
                ' list.
                oLista.Add(oItem)
            End While
        Catch ex As Exception
            ' Any failure from the DAL, the reader or a property assignment is rethrown, so the
            ' caller never receives a partly filled list.
            Throw ex
        Finally
            ' Needed because _consultar can fail before oDR is assigned, leaving it Nothing.
            If oDR IsNot Nothing Then
                ' Closing here releases the reader whether the loop finished or threw.
                oDR.Close()
            End If
        End Try
        ' Holds one item per row read, or none when the entry has no items.
        Return oLista
    End Function

#End Region

End Class
